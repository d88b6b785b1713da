' Reconfigures a Windows service through the Service Control Manager: it changes the account the
' service logs on as, reads the account it currently uses, and changes its start type.
' ChangeServiceAccount calls GrantLogonRight first. That call looks up the account's SID through
' the LSA, grants it a named right, and saves the resolved domain in _domainName.
' ChangeServiceAccount then reads _domainName to qualify a bare account name before writing the
' new configuration, so the grant must come before the domain check. When a change fails,
' GetServiceAccount or GetCurrentStartupType supplies the value still in force so the form's
' controls can show it again. Failures are reported in message boxes rather than through return
' values.
Imports Zalbevio.Remark.Transport
Imports System.Security.Cryptography
Imports System.Text
Imports System.Runtime.InteropServices

Partial Friend NotInheritable Class FtpSiteConfigForm
    Inherits DevComponents.DotNetBar.Office2007Form

    ''' <summary>
    ''' Domain that the last successful LookupAccountName in GrantLogonRight resolved.
    ''' ChangeServiceAccount reads it right after the grant. A failed lookup does not reset it, so
    ''' the value from an earlier call remains.
    ''' </summary>
    Private _domainName As String

#Region "Service Related Functions and Subs"

    ''' <summary>
    ''' Opens the manager with full access, locks its database, opens the service by its fixed name,
    ''' and writes the new logon account and password. Each stage that fails shows its own message
    ''' naming which handle could not be obtained, and the later stages are then skipped. The
    ''' Finally block releases whichever handles were obtained.
    ''' </summary>
    Private Sub ChangeServiceAccount(ByVal accountName As String, ByVal password As String)
        Dim scmHandle As IntPtr
        Dim lockHandle As IntPtr
        Dim serviceHandle As IntPtr
        Try
            ' Passing Nothing for both the machine and the database names targets the local
            ' computer's active service database.
            scmHandle = OpenSCManager(Nothing, Nothing, ServiceControlManagerType.AllAccess)
            If Not scmHandle.Equals(IntPtr.Zero) Then
                ' The lock is held until the Finally block, so it covers the open and the
                ' configuration change.
                lockHandle = LockServiceDatabase(scmHandle.ToInt32)
                If Not lockHandle.Equals(IntPtr.Zero) Then
                    serviceHandle = OpenService(scmHandle.ToInt32, _
                                                "Remark FTP Utility", _
                                                AccessType.AllAccess)
                    If Not serviceHandle.Equals(IntPtr.Zero) Then
                        ' This comparison is case-sensitive, so only the exact text "LocalSystem"
                        ' skips both the grant and the domain qualification. For example,
                        ' "localsystem" goes through GrantLogonRight.
                        If String.Compare(accountName, "LocalSystem") <> 0 Then
                            ' The returned error code is ignored here. The call matters for its
                            ' side effect: it sets _domainName, which the next lines depend on.
                            GrantLogonRight(accountName, "SeServiceLogonRight")
                            If Not String.IsNullOrEmpty(_domainName) Then
                                ' Accounts that resolve to the BUILTIN domain are passed on
                                ' without a domain prefix.
                                If String.Compare(_domainName, "BUILTIN") <> 0 Then
                                    If Not accountName.ToUpper.StartsWith(_domainName.ToUpper & "\") Then
                                        If Not accountName.ToUpper.Contains("@" & _domainName.ToUpper) Then
                                            accountName = _domainName & "\" & accountName
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' The NoChange values and the Nothing arguments leave the service type,
                        ' start type, error control, binary path, group, dependencies and display
                        ' name as they are. Only the logon account and the password are written.
                        Dim _ChangeConfigResults As Boolean = ChangeServiceConfig(serviceHandle.ToInt32, _
                                                                                   ServiceType.NoChange, _
                                                                                   ServiceStartType.NoChange, _
                                                                                   ServiceErrorControl.NoChange, _
                                                                                   Nothing, Nothing, 0, Nothing, _
                                                                                   accountName, _
                                                                                   password, Nothing)
                        If Not _ChangeConfigResults Then
                            ' The Win32 error text is captured here, before GetServiceAccount
                            ' makes its own API calls, so that their error codes do not replace
                            ' the one from ChangeServiceConfig.
                            Dim _usr_msg As String = UiStrings.UNABLE_TO_CHANGE_SETTINGS & vbCrLf & vbCrLf & _
                                                     New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error).Message & vbCrLf & vbCrLf
                            ' Strips any domain prefix for display. For example, "DOM\ftpuser"
                            ' becomes "ftpuser", while "LocalSystem" is unchanged.
                            Dim _current_user As String = GetServiceAccount()
                            If _current_user.Contains("\") Then
                                _current_user = _current_user.Substring(_current_user.IndexOf("\"c) + 1)
                            End If
                            ' Exclamation style alone gives an OK-only dialog, so the message is
                            ' informational and offers no choice.
                            Dim _msgBoxResult As MsgBoxResult = _
                                MsgBox(_usr_msg & UiStrings.CONTINUE_TO_RUN_AS & _current_user, _
                                       MsgBoxStyle.Exclamation, UiStrings.SERVICE_ERROR_HEADER)
                            'Did not change user successfully, so show the account the service still runs as
                            If String.Compare(_current_user, "LocalSystem", True) <> 0 Then
                                ' Unlike the earlier check, this comparison ignores case. The
                                ' LocalSystem account is shown as an empty box.
                                Me.AccountNameBox.Text = _current_user
                            Else
                                Me.AccountNameBox.Text = String.Empty
                            End If
                            ' Returning here still runs the Finally block, so the handles and the
                            ' lock are released.
                            Return
                        End If
                    Else
                        ' Reached when the service cannot be opened with full access, for example
                        ' when the process lacks administrator rights or the service is not
                        ' installed.
                        MsgBox(UiStrings.SERVICE_ERROR_PREFIX & vbCrLf & vbCrLf & _
                               UiStrings.UNABLE_TO_OPEN_SERVICE & vbCrLf & vbCrLf & _
                               UiStrings.ADMIN_RIGHTS_REQUIRED, MsgBoxStyle.Critical, UiStrings.SERVICE_ERROR_HEADER)
                    End If
                Else
                    MsgBox(UiStrings.SERVICE_ERROR_PREFIX & vbCrLf & vbCrLf & _
                           UiStrings.UNABLE_TO_LOCK_SCM & vbCrLf & vbCrLf & _
                           UiStrings.ADMIN_RIGHTS_REQUIRED, MsgBoxStyle.Critical, UiStrings.SERVICE_ERROR_HEADER)
                End If
            Else
                ' An SCM handle of zero means the manager could not be opened with full access, so
                ' no lock or service handle was obtained.
                MsgBox(UiStrings.SERVICE_ERROR_PREFIX & vbCrLf & vbCrLf & _
                       UiStrings.UNABLE_TO_OPEN_SCM & vbCrLf & vbCrLf & _
                       UiStrings.ADMIN_RIGHTS_REQUIRED, MsgBoxStyle.Critical, UiStrings.SERVICE_ERROR_HEADER)
            End If
        Catch ex As Exception
            ' Any exception is shown through clsException. The Finally block below still releases
            ' the handles.
            Dim _excbx As New MELTEDORException.clsException
            _excbx.DisplayException(ex, True)
        Finally
            ' Handles are released in reverse order of acquisition: the service handle first, then
            ' the database lock, then the manager handle.
            If Not serviceHandle.Equals(IntPtr.Zero) Then
                CloseServiceHandle(serviceHandle.ToInt32)
            End If
            If Not lockHandle.Equals(IntPtr.Zero) Then
                UnlockServiceDatabase(lockHandle.ToInt32)
            End If
            If Not scmHandle.Equals(IntPtr.Zero) Then
                CloseServiceHandle(scmHandle.ToInt32)
            End If
            If Not scmHandle.Equals(IntPtr.Zero) Then
                UnlockServiceDatabase(scmHandle.ToInt32)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Log on as Service Right to the accountName
    ''' </summary>
    ''' <param name="accountName">AccountName to change right to.</param>
    ''' <param name="rightName">Name of the right to grant.</param>
    ''' <returns>0 unless the account could not be found.  Else, the last Win32 error of the account lookup.</returns>
    Private Function GrantLogonRight(ByVal accountName As String, ByVal rightName As String) As Integer
        ' Uses the two-call LookupAccountName pattern to size and then fill the SID and domain
        ' buffers. It opens the local LSA policy and adds one right to that SID. A failed right
        ' assignment or policy open is only shown to the user; the return value is non-zero only
        ' when the account lookup fails.
        Try
            'Get the SID of the account to change. (Grant the right to)
            Dim _success As Boolean
            Dim _lastError As Integer = 0
            Dim pSID As IntPtr = IntPtr.Zero
            Dim _sidSize As Integer = 0
            Dim pDomainName As New StringBuilder
            Dim _domainSize As Integer = 0
            Dim _accntNameType As Integer = 0
            '1.  Obtain the SID size
            _success = _
                LSAFunctions.LookupAccountName(String.Empty, accountName, pSID, _sidSize, pDomainName, _domainSize, _accntNameType)
            ' The first lookup, made with zero sizes, is expected to fail but writes the required
            ' sizes into _sidSize and _domainSize. If the domain needs 4 characters, the
            ' StringBuilder is recreated with a capacity of 4, and the SID buffer is allocated at
            ' _sidSize bytes.
            pDomainName = New StringBuilder(_domainSize)
            'Allocate memory to store the SID
            pSID = Marshal.AllocHGlobal(_sidSize)
            '2.  Get the SID 
            _success = _
                LSAFunctions.LookupAccountName(String.Empty, accountName, pSID, _sidSize, pDomainName, _domainSize, _accntNameType)
            ' Only the result of the second lookup decides whether to proceed; the first call's
            ' failure is expected.
            If _success Then
                ' Records the domain the lookup resolved, which ChangeServiceAccount uses to
                ' decide whether to prefix the account name.
                _domainName = pDomainName.ToString()
                'Open the policy on the local system.
                Dim _openStatus As UInteger
                Dim PolicyHandle As IntPtr
                Dim systemName As New LSAFunctions.LSA_UNICODE_STRING
                PolicyHandle = IntPtr.Zero
                ' LsaOpenPolicy does not use the object attributes, but it requires the structure,
                ' so every field is set to zero.
                Dim objectAttributes As New LSAFunctions.LSA_OBJECT_ATTRIBUTES
                objectAttributes.Length = 0
                objectAttributes.RootDirectory = IntPtr.Zero
                objectAttributes.Attributes = 0
                objectAttributes.SecurityDescriptor = IntPtr.Zero
                objectAttributes.SecurityQualityOfService = IntPtr.Zero
                ' POLICY_LOOKUP_NAMES is needed to add account rights. POLICY_CREATE_ACCOUNT also
                ' lets the grant succeed when the account has no LSA account object yet.
                _openStatus = _
                    LSAFunctions.LsaOpenPolicy(systemName, objectAttributes, LSAFunctions.LSAAccessPolicy.POLICY_CREATE_ACCOUNT Or LSAFunctions.LSAAccessPolicy.POLICY_LOOKUP_NAMES, PolicyHandle)

                ' LsaOpenPolicy returns an NTSTATUS code, and 0 means success.
                If _openStatus = 0 Then
                    'Create an array of lsaStringObjects
                    'rights to hold each of the rights the user wants to set.

                    Dim userRights(1) As LSAFunctions.LSA_UNICODE_STRING
                    ' The array has two slots (indices 0 and 1), but the count of 1 passed to
                    ' LsaAddAccountRights means only slot 0 is read.
                    userRights(0) = New LSAFunctions.LSA_UNICODE_STRING

                    'Add the right that the user wants

                    userRights(0).Buffer = Marshal.StringToHGlobalUni(rightName)
                    ' LSA string lengths are in bytes. Length excludes the terminating null and
                    ' MaximumLength includes it. For "SeServiceLogonRight" (19 characters), Length
                    ' is 38 and MaximumLength is 40.
                    userRights(0).Length = CUShort((rightName.Length * 2))
                    userRights(0).MaximumLength = CUShort((rightName.Length + 1) * 2)

                    'Add the rights to the account.
                    Dim _addStatus As UInteger = _
                        LSAFunctions.LsaAddAccountRights(PolicyHandle, pSID, userRights, 1)
                    ' A non-zero NTSTATUS is shown to the user as its raw decimal value.
                    If _addStatus <> 0 Then
                        MsgBox(String.Format(UiStrings.COULD_NOT_ADD_LOG_ON_SERVICE_RIGHTS, _
                                             accountName, _addStatus.ToString), _
                            MsgBoxStyle.Exclamation, UiStrings.SERVICE_ERROR_HEADER)
                    End If
                    ' Cleanup
                    LSAFunctions.LsaClose(PolicyHandle)
                Else
                    MsgBox(UiStrings.COULD_NOT_OPEN_POLICY_SETTINGS, _
                        MsgBoxStyle.Exclamation, UiStrings.SERVICE_ERROR_HEADER)
                End If
                LSAFunctions.FreeSid(pSID)
            Else
                ' The lookup's Win32 error is read before the message box so that the box's own
                ' calls cannot change it; this value becomes the return code.
                _lastError = Marshal.GetLastWin32Error()
                MsgBox(String.Format(UiStrings.USER_ACCOUNT_NOT_FOUND, accountName), _
                       MsgBoxStyle.Exclamation, UiStrings.SERVICE_ERROR_HEADER)
            End If
            Return _lastError
        Catch ex As Exception
            Dim excbx As New MELTEDORException.clsException
            excbx.DisplayException(ex, True)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the service's logon account exactly as configured, such as "LocalSystem" or
    ''' "DOM\ftpuser". It returns an empty string when the service is not found, when a query fails,
    ''' or when an exception occurs. It needs only Connect and QueryConfig access, so it takes no
    ''' database lock.
    ''' </summary>
    Private Function GetServiceAccount() As String
        Dim configBuffer As IntPtr
        Dim serviceHandle As IntPtr
        Dim scmHandle As IntPtr
        Dim _bytesReq As Integer
        Dim _qscResults As uQueryServiceConfig
        Dim _currUsername As String = String.Empty

        Try
            'Get the service.
            Dim _svc() As ServiceProcess.ServiceController = ServiceProcess.ServiceController.GetServices()
            Dim service As ServiceProcess.ServiceController = _
                Array.Find(_svc, AddressOf IsTargetService)
            If Not (service Is Nothing) Then
                '1. Open the Service Control Manager and Use it to get a handle of the service
                scmHandle = OpenSCManager(Nothing, Nothing, ServiceControlManagerType.Connect)
                If Not scmHandle.Equals(IntPtr.Zero) Then
                    'Query the service configuration to get the account it runs as

                    serviceHandle = OpenService(scmHandle.ToInt32, _
                                                "Remark FTP Utility", _
                                                AccessType.QueryConfig)

                    If Not serviceHandle.Equals(IntPtr.Zero) Then
                        'Fast way to get need bytes
                        Dim _success = _
                            QueryServiceConfig(serviceHandle, _
                                                configBuffer, _
                                                _bytesReq, _bytesReq)
                        ' The method proceeds only if the sizing call succeeded or reported an
                        ' insufficient buffer. Any other error is shown in the Else branch.
                        If _success OrElse _
                           Marshal.GetLastWin32Error = ERROR_INSUFFICIENT_BUFFER Then
                            ' The buffer now has the byte count reported by the sizing call, and
                            ' the second query fills it.
                            configBuffer = Marshal.AllocHGlobal(_bytesReq)
                            _success = _
                                QueryServiceConfig(serviceHandle, _
                                                    configBuffer, _
                                                    _bytesReq, _bytesReq)
                            If _success Then
                                ' The structure, including its string fields, is copied out of the
                                ' unmanaged buffer here. This must happen before the Finally block
                                ' frees configBuffer.
                                _qscResults = CType(Marshal.PtrToStructure(configBuffer, _
                                                     GetType(uQueryServiceConfig)), uQueryServiceConfig)
                                _currUsername = _qscResults.lpServiceStartName
                            Else
                                MsgBox(UiStrings.QUERY_SERVICE_CONFIG_FAILED_PREFIX & vbCrLf & vbCrLf & _
                                       New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error).Message & vbCrLf & vbCrLf & _
                                       UiStrings.ADMIN_RIGHTS_REQUIRED, _
                                       MsgBoxStyle.Critical, UiStrings.SERVICE_ERROR_HEADER)
                            End If
                        Else
                            MsgBox(UiStrings.QUERY_SERVICE_CONFIG_FAILED_PREFIX & vbCrLf & vbCrLf & _
                                   New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error).Message & vbCrLf & vbCrLf & _
                                   UiStrings.ADMIN_RIGHTS_REQUIRED, _
                                   MsgBoxStyle.Critical, UiStrings.SERVICE_ERROR_HEADER)
                        End If

                    Else
                        MsgBox(UiStrings.OPEN_SERVICE_ERROR_PREFIX & vbCrLf & vbCrLf & _
                               New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error).Message & vbCrLf & vbCrLf & _
                               UiStrings.ADMIN_RIGHTS_REQUIRED, _
                               MsgBoxStyle.Critical, UiStrings.SERVICE_ERROR_HEADER)
                    End If
                Else
                    MsgBox(UiStrings.OPEN_SCM_ERROR_PREFIX & vbCrLf & vbCrLf & _
                           New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error).Message & vbCrLf & vbCrLf & _
                           UiStrings.ADMIN_RIGHTS_REQUIRED, _
                           MsgBoxStyle.Critical, UiStrings.SERVICE_ERROR_HEADER)
                End If
            Else
                _currUsername = String.Empty
            End If
        Catch ex As Exception
            Dim _excbx As New MELTEDORException.clsException
            _excbx.DisplayException(ex, True)
            _currUsername = String.Empty
        Finally
            ' Each handle and the buffer are released only if they were obtained, so early
            ' failures leave nothing open.
            If Not serviceHandle.Equals(IntPtr.Zero) Then
                CloseServiceHandle(serviceHandle.ToInt32)
            End If
            If Not scmHandle.Equals(IntPtr.Zero) Then
                CloseServiceHandle(scmHandle.ToInt32)
            End If
            If Not configBuffer.Equals(IntPtr.Zero) Then
                Marshal.FreeHGlobal(configBuffer)
            End If
        End Try
        Return _currUsername
    End Function

    ''' <summary>
    ''' Only AutoStart and ManualStart are acted on. Any other value, such as a disabled setting,
    ''' falls through the Select without any change or message. The SCM is opened, locked and used
    ''' in the same order as in ChangeServiceAccount.
    ''' </summary>
    Private Sub ChangeStartupType(ByVal startupType As Int32)
        Dim scmHandle As IntPtr
        Dim lockHandle As IntPtr
        Dim serviceHandle As IntPtr
        Try
            Select Case startupType
                Case ServiceStartType.AutoStart, ServiceStartType.ManualStart
                    '1. Open the SC Manager
                    scmHandle = _
                        OpenSCManager(Nothing, Nothing, _
                                      ServiceControlManagerType.AllAccess)
                    '2. If Success then lock the database
                    If Not scmHandle.Equals(IntPtr.Zero) Then
                        lockHandle = _
                            LockServiceDatabase(scmHandle.ToInt32)
                        '3. If Successful the Open the service
                        If Not lockHandle.Equals(IntPtr.Zero) Then
                            serviceHandle = OpenService(scmHandle.ToInt32, _
                                                        "Remark FTP Utility", _
                                                        AccessType.AllAccess)

                            '4. If success then change the service config using serviceHandle
                            If Not serviceHandle.Equals(IntPtr.Zero) Then
                                ' The new start type is the only change. Passing Nothing for the
                                ' account and password leaves the logon account as it is.
                                Dim _ChangeConfigResults As Boolean = _
                                    ChangeServiceConfig(serviceHandle.ToInt32, _
                                                         ServiceType.NoChange, _
                                                         CType(startupType, ServiceStartType), _
                                                         ServiceErrorControl.NoChange, _
                                                         Nothing, Nothing, 0, Nothing, Nothing, _
                                                         Nothing, Nothing)
                                ' On success, the message uses the StartupOption member name that
                                ' has the same integer value as startupType.
                                If _ChangeConfigResults Then
                                    'Service parameters successfully changed
                                    MsgBox(UiStrings.SUCCESSFUL_CHANGE & _
                                           [Enum].GetName(GetType(GVCFTPUtility13.FTPConfigManager.StartupOption), _
                                                          startupType), _
                                           MsgBoxStyle.Information, UiStrings.SERVICE_UPDATE_HEADER)
                                Else
                                    'Could not change service parameters.
                                    'Verify the account settings.
                                    Dim _usr_msg As String = UiStrings.UNABLE_TO_CHANGE_SETTINGS & vbCrLf & vbCrLf & _
                                                            New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error).Message & vbCrLf & vbCrLf & _
                                                            UiStrings.ADMIN_RIGHTS_REQUIRED & vbCrLf & vbCrLf
                                    ' The error text in _usr_msg was built before this call, so
                                    ' the Win32 error shown is still the one from
                                    ' ChangeServiceConfig.
                                    Dim _current_startup_option As String = [Enum].GetName(GetType(GVCFTPUtility13.FTPConfigManager.StartupOption), GetCurrentStartupType())
                                    ' OkOnly means the user can only acknowledge the message. The
                                    ' combo box is then set back to the start type the service
                                    ' still has.
                                    Dim _msgBoxResult As MsgBoxResult = _
                                        MsgBox(_usr_msg & UiStrings.CONTINUE_TO_RUN_AS_STARTUP & _current_startup_option, _
                                               MsgBoxStyle.OkOnly)
                                    'Did not change startup type successfully, so show the type the service still has
                                    Me.StartupComboBox.SelectedValue = CType(GetCurrentStartupType(), GVCFTPUtility13.FTPConfigManager.StartupOption)
                                End If
                            Else
                                MsgBox(UiStrings.SERVICE_STARTUP_ERROR_PREFIX & UiStrings.UNABLE_TO_OPEN_SERVICE & vbCrLf & vbCrLf & _
                                       UiStrings.ADMIN_RIGHTS_REQUIRED, _
                                       MsgBoxStyle.Critical, UiStrings.SERVICE_ERROR_HEADER)
                            End If
                        Else
                            MsgBox(UiStrings.SERVICE_STARTUP_ERROR_PREFIX & UiStrings.UNABLE_TO_LOCK_SCM & vbCrLf & vbCrLf & _
                                UiStrings.ADMIN_RIGHTS_REQUIRED, _
                                MsgBoxStyle.Critical, UiStrings.SERVICE_ERROR_HEADER)
                        End If
                    Else
                        MsgBox(UiStrings.SERVICE_STARTUP_ERROR_PREFIX & UiStrings.UNABLE_TO_OPEN_SCM & vbCrLf & vbCrLf & _
                               UiStrings.ADMIN_RIGHTS_REQUIRED, _
                               MsgBoxStyle.Critical, UiStrings.SERVICE_ERROR_HEADER)
                    End If
            End Select
        Catch ex As Exception
            Dim _excbx As New MELTEDORException.clsException
            _excbx.DisplayException(ex, True)
        Finally
            ' Cleanup mirrors ChangeServiceAccount: the service handle is closed, then the lock is
            ' released, then the manager handle is closed, each only if it was obtained.
            If Not serviceHandle.Equals(IntPtr.Zero) Then
                CloseServiceHandle(serviceHandle.ToInt32)
            End If
            If Not lockHandle.Equals(IntPtr.Zero) Then
                UnlockServiceDatabase(lockHandle.ToInt32)
            End If
            If Not scmHandle.Equals(IntPtr.Zero) Then
                CloseServiceHandle(scmHandle.ToInt32)
            End If

            If Not scmHandle.Equals(IntPtr.Zero) Then
                UnlockServiceDatabase(scmHandle.ToInt32)
            End If
        End Try
    End Sub

#End Region


End Class
