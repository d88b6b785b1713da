Imports System.IO
Imports Zalbevio.Remark.Crypto
Imports Zalbevio.Remark.IO.AlternateDataStreams
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models

''' <summary>
''' Manages activation information IO.
''' </summary>
Public Class ActivationIO

    ' Events
    Public Event ReactivateWarning(ByVal DaysRemaining As Integer)

    ' Member variables
    Private _IsAlternateDataStreamSupportAvailable As Boolean
    Private _ActivationFile As String
    Private _LockFile As String
    Private _ActivationFileTimestamp As Date?

    ' Constants
    Private Const StreamNameMetaData As String = "{amd}"
    Private Const StreamNameAesKey As String = "{xk}"
    Private Const StreamNameAesVector As String = "{xv}"
    Private Const StreamNameTimestamp As String = "{dts}" 'this is a backup in case the customer is using a crappy fat32 file format; we write it to both AD and the file
    ''' <summary>
    ''' The warning fires once 3 or fewer days remain, so it is raised at 3, 2, 1 and 0.
    ''' </summary>
    Private Const ActivateWarningDayThreshold As Integer = 3

    ' Properties
    Public Property MetaData As ActivationMetaData = New ActivationMetaData

    Public ReadOnly Property IsAlternateDataStreamSupportAvailable As Boolean
        Get
            Return _IsAlternateDataStreamSupportAvailable
        End Get
    End Property

    ''' <summary>
    ''' Always None; this value is passed to both Serialize and Deserialize, so reads and writes
    ''' use the same format.
    ''' </summary>
    Public ReadOnly Property FileVersion As ActivationFileVersion
        Get
            Return ActivationFileVersion.None
        End Get
    End Property

    ''' <summary>
    ''' Instantiates this object
    ''' </summary>
    ''' <param name="ActivationFile">Physical path of the activation file on disk.</param> 
    Public Sub New(ByVal ActivationFile As String)

        ' Null, empty or whitespace-only paths are rejected before any path handling can fail.
        If (String.IsNullOrWhiteSpace(ActivationFile)) Then
            Throw New NullReferenceException(My.Resources.MissingActivationFile)
        End If

        _ActivationFile = ActivationFile
        ' The lock file sits beside the activation file with the same base name, so "act.dat"
        ' gets "act.lck".
        _LockFile = Path.Combine(Path.GetDirectoryName(ActivationFile), Path.GetFileNameWithoutExtension(ActivationFile) & ".lck")
        ' Checked once here; Save, Load and Timestamp all branch on this cached value.
        _IsAlternateDataStreamSupportAvailable = AlternateDataStreams.IsSupported(ActivationFile)

    End Sub

    ''' <summary>
    ''' Determines if the software must be activated before proceeding. 
    ''' </summary>
    ''' <param name="reason"></param>
    ''' <param name="errorType">Error that occurred during last software activation attempt.</param> 
    Friend Function IsSoftwareActivationRequired(ByRef reason As ActivationError, ByVal errorType As ActivationError) As Boolean

        Try

            reason = ActivationError.None

            ' Select Case True takes the first case that holds, so the order of the checks
            ' sets which reason is reported.
            Select Case True
                Case Not System.IO.File.Exists(_ActivationFile)
                    ' This could possibly inspire a user to delete/tamper the file, but that's ok because they would have to
                    ' be very good at hunting Adnominus demons.
                    reason = ActivationError.SoftwareNotActivated
                Case Not _MetaData.IsActivated
                    reason = ActivationError.SoftwareNotActivated
                Case IsRunningInOfflineVirtualMachine(sourceRequester)
                    ' We detected that the application is running in a VM while in offline mode.
                    reason = ActivationError.SoftwareNotActivated
                Case Else

                    ' Compare current serial number and auth code against activated items.
                    Dim bRegistrationUnchanged As Boolean = _MetaData.SerialNumber.Equals(sourceRequester.SerialNumber, StringComparison.InvariantCultureIgnoreCase) AndAlso _MetaData.AuthenticationCode.Equals(sourceRequester.AuthenticationCode, StringComparison.InvariantCultureIgnoreCase)
                    Dim bFingerprintUnchanged As Boolean = _MetaData.Fingerprint.Equals(sourceRequester.FingerPrint, StringComparison.InvariantCultureIgnoreCase)

                    ' A registration change is reported ahead of a fingerprint change. Both
                    ' are checked before the date, because the date steps below need
                    ' DateLastConfirmedLocal to have a value.
                    Select Case True
                        Case Not bRegistrationUnchanged
                            reason = ActivationError.RegistrationCodeChanged
                        Case Not bFingerprintUnchanged
                            reason = ActivationError.FingerprintChange
                        Case Not _MetaData.DateLastConfirmedLocal.HasValue
                            reason = ActivationError.SoftwareNotActivated
                        Case Else

                            If IsSystemClockRollbackDetected() Then
                                reason = ActivationError.SystemClockRollback
                            Else

                                Dim dCurrentTime As Date = Utilities.DateNowEx()
                                ' Only reached when DateLastConfirmedLocal has a value.
                                ' CalculateDaysWithoutActivating reads .Value without checking
                                ' it.
                                Dim lDaysWithoutActivating As Long = CalculateDaysWithoutActivating(dCurrentTime)

                                If lDaysWithoutActivating < 0 Then
                                    ' System date back-dated past the recorded timestamp
                                    reason = ActivationError.SystemClockRollback
                                ElseIf lDaysWithoutActivating > _MetaData.MaxDaysWithoutActivating Then
                                    ' Re-activation required
                                    reason = ActivationError.ReactivationRequired
                                ElseIf Not sourceRequester.IsOnline AndAlso errorType <> ActivationError.SystemClockTampered Then
                                    ' We are offline.
                                    ' Call the ReactivateWarning warning event based on the amount of time left. 
                                    ' If the error is system clock tampered, the user has already seen a nagging message implying that
                                    ' they will get locked out if they don't bring the system clock back.  
                                    ' When they do that, this boolean clause will be satisfied because the timebomb
                                    ' will return to a valid state.  At that point, if we run this check, the warning triggers again immediately.
                                    ' This can come as a bit of a surprise (and it scolds the user for something that DateLockoutWarning() hadn't
                                    ' detected) so it's suppressed.

                                    Dim iDaysRemaining As Integer = CalculateOfflineSessionDaysRemaining(dCurrentTime)

                                    If iDaysRemaining <= ActivateWarningDayThreshold Then
                                        RaiseEvent ReactivateWarning(iDaysRemaining)
                                    End If

                                End If

                            End If

                    End Select

            End Select

            If reason <> ActivationError.None Then

                ' A tampered system clock from the last attempt takes precedence over any other reason.
                reason = If(errorType = ActivationError.SystemClockTampered, ActivationError.SystemClockTampered, reason)

            End If

            ' True means activation is required, and reason holds why.
            Return reason <> ActivationError.None

        Catch ex As Exception
            ' Any exception fails closed. It reports SoftwareNotActivated and requires
            ' activation, rather than letting the software run.
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error) : reason = ActivationError.SoftwareNotActivated : Return True
        End Try

    End Function

    Public Function CalculateOfflineSessionDaysRemaining() As Integer
        Return CalculateOfflineSessionDaysRemaining(Utilities.DateNowEx())
    End Function

    ''' <summary>
    ''' Returns -1 when the clock is behind the last confirmation and 0 once the limit is
    ''' passed. Otherwise it returns the days left. For example, a 30-day limit with 10 days
    ''' elapsed gives 20. DateLastConfirmedLocal must have a value, or .Value throws.
    ''' </summary>
    Public Function CalculateOfflineSessionDaysRemaining(now As Date) As Integer

        If _MetaData Is Nothing Then Return 0
        Dim DaysWithoutActivating As Long = CalculateDaysWithoutActivating(now)

        If DaysWithoutActivating < 0 Then
            Return -1
        ElseIf DaysWithoutActivating > _MetaData.MaxDaysWithoutActivating Then
            Return 0
        Else
            Dim DaysRemaining As Long = _MetaData.MaxDaysWithoutActivating - DaysWithoutActivating

            ' Only the day of the month is compared here, not the full date.
            If DaysRemaining = 0 AndAlso Not Me.CalculateReactivationDate().Day = now.Day Then
                ' Stretch reactivation period to day granularity.  We don't want to show 0 days remaining before the day it's
                ' actually due.
                DaysRemaining = 1
            End If

            Return CInt(DaysRemaining)

        End If

    End Function

    Public Function CalculateReactivationDate() As Date
        ' Throws when DateLastConfirmedLocal has no value.
        Return _MetaData.DateLastConfirmedLocal.Value.AddDays(_MetaData.MaxDaysWithoutActivating)
    End Function

    Public Function IsSystemClockRollbackDetected() As Boolean

        ' Get the last timestamp.
        If _MetaData.DateLastConfirmedLocal.HasValue Then
            Return _MetaData.DateLastConfirmedLocal.Value > Utilities.DateNowEx() ' and compare it to right now
        End If

        'setting default to false and let it run
        Return False
    End Function

    ''' <summary>
    ''' Rewrites only the timestamp stream and keeps the key, vector and metadata streams as
    ''' they are. The stored timestamp is read first so CalculateTimeStamp can refuse to move it
    ''' backwards.
    ''' </summary>
    Public Function Timestamp(dServerTimestamp As Date?) As Boolean

        Try

            If _IsAlternateDataStreamSupportAvailable Then

                If Not File.Exists(_ActivationFile) Then
                    ' With no file yet there is no stored key to reuse, so a full save writes
                    ' all four streams.
                    Return Save(dServerTimestamp)
                End If

                Try

                    LockFile()

                    Dim oAESKey As AES
                    Dim sEncryptedAesKey As String = String.Empty
                    Dim sEncryptedAesVector As String = String.Empty
                    Dim sEncryptedTimestamp As String = String.Empty

                    If AlternateDataStreams.Read(_ActivationFile, StreamNameAesKey, sEncryptedAesKey) AndAlso _
                        AlternateDataStreams.Read(_ActivationFile, StreamNameAesVector, sEncryptedAesVector) AndAlso _
                        AlternateDataStreams.Read(_ActivationFile, StreamNameTimestamp, sEncryptedTimestamp) Then
                        oAESKey = New Zalbevio.Remark.Crypto.AES(oRSA.Decrypt(sEncryptedAesKey), oRSA.Decrypt(sEncryptedAesVector))
                    Else
                        oAESKey = New Zalbevio.Remark.Crypto.AES()
                    End If

                    Dim dtsLocal As Date
                    If Date.TryParse(oAESKey.Decrypt(sEncryptedTimestamp), dtsLocal) Then
                        _ActivationFileTimestamp = dtsLocal
                    End If

                    Return AlternateDataStreams.Write(_ActivationFile, StreamNameTimestamp, oAESKey.Encrypt(CStr(CalculateTimeStamp(dServerTimestamp))))

                Finally
                    ' The lock is released even when reading or writing throws.
                    UnLockFile()
                End Try

            Else

                Throw New NotImplementedException()

            End If

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Every save creates a new AES key and vector. The metadata and timestamp are encrypted
    ''' with it, and the key and vector are stored RSA-encrypted, so all four streams must be
    ''' rewritten together.
    ''' </summary>
    Public Function Save(dServerTimestamp As Date?) As Boolean

        If Not _IsAlternateDataStreamSupportAvailable Then
            'throw an exception immediately, so we realize up front
            Throw New NotImplementedException() 'remove this code if we ever support anything other than alternate data streams
        End If

        Try

            LockFile()

            Dim oAESKey As New AES()

            If Not File.Exists(_ActivationFile) Then
                CreateActivationFile()
            End If

            ' Save the encrypted key, initialization vector, encrypted metadata, and encrypted timestamp as alternate data streams.
            Return (AlternateDataStreams.Write(_ActivationFile, StreamNameAesKey, oRSA.Encrypt(oAESKey.Key)) AndAlso _
                    AlternateDataStreams.Write(_ActivationFile, StreamNameAesVector, oRSA.Encrypt(oAESKey.IV)) AndAlso _
                    AlternateDataStreams.Write(_ActivationFile, StreamNameMetaData, oAESKey.Encrypt(_MetaData.Serialize(FileVersion))) AndAlso _
                    AlternateDataStreams.Write(_ActivationFile, StreamNameTimestamp, oAESKey.Encrypt(CStr(CalculateTimeStamp(dServerTimestamp)))))

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            Return False

        Finally

            UnLockFile()

        End Try

    End Function

    Public Function Load() As Boolean

        ' Reset comes first, so a missing file or any failure below leaves default metadata
        ' rather than stale values.
        _MetaData.Reset()

        ' Load activation info into metadata object.

        If Not File.Exists(_ActivationFile) Then
            ' Default.

            Return True
        End If

        Try

            LockFile()

            If _IsAlternateDataStreamSupportAvailable Then
                ' Read info from alternate data streams.

                Dim sEncryptedAesKey As String = String.Empty
                Dim sEncryptedAesVector As String = String.Empty
                Dim sEncryptedMetadata As String = String.Empty

                ' The key, vector and metadata streams are all required. The timestamp stream
                ' is optional.
                If Not AlternateDataStreams.Read(_ActivationFile, StreamNameAesKey, sEncryptedAesKey) OrElse _
                    Not AlternateDataStreams.Read(_ActivationFile, StreamNameAesVector, sEncryptedAesVector) OrElse _
                    Not AlternateDataStreams.Read(_ActivationFile, StreamNameMetaData, sEncryptedMetadata) Then

                    Return False
                End If

                ' Decrypt metadata.
                Dim oAesKey As New AES(oRSA.Decrypt(sEncryptedAesKey), oRSA.Decrypt(sEncryptedAesVector))

                ' Decrypt server timestamp
                Dim sEncryptedTimestamp As String = String.Empty

                Dim dtsLocal As Date
                ' If the timestamp stream is missing or unparseable, _ActivationFileTimestamp
                ' keeps whatever it held before.
                If AlternateDataStreams.Read(_ActivationFile, StreamNameTimestamp, sEncryptedTimestamp) AndAlso _
                    Date.TryParse(oAesKey.Decrypt(sEncryptedTimestamp), dtsLocal) Then
                    _ActivationFileTimestamp = dtsLocal
                End If

                _MetaData.Deserialize(oAesKey.Decrypt(sEncryptedMetadata), FileVersion)
                Return True

            Else
                ' Read info from flat file.
                Throw New NotImplementedException()

            End If

        Catch ex As System.Security.Cryptography.CryptographicException
            ' RSA or AES decryption failures are logged with their own message and treated as
            ' a failed load.
            Utilities.AddEventLogEntry(String.Format(My.Application.Culture, My.Resources.RsaDecryptionException, ex.ToString), EventLogEntryType.Error)
            Return False

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            Return False

        Finally
            UnLockFile()

        End Try

    End Function

    Public Function Load(ByVal oActivationToken As APIActivationResponseToken) As Boolean

        ' A null token still clears the metadata before False is returned.
        _MetaData.Reset()

        ' Load metadata from activation response object.

        If oActivationToken Is Nothing Then
            Return False
        End If

        With _MetaData
            .AuthenticationCode = oActivationToken.AuthenticationCode
            .LicenseID = oActivationToken.LicenseID
            .ActivationID = oActivationToken.ActivationID

            ' Optional dates are copied only when present. Absent ones keep the values Reset
            ' gave them.
            If oActivationToken.ExpirationDate.HasValue Then
                .DateLicenseExpires = oActivationToken.ExpirationDate.Value
            End If

            If oActivationToken.MaintenanceExpirationDate.HasValue Then
                .DateLicenseMaintenanceExpires = oActivationToken.MaintenanceExpirationDate.Value
            End If

            If oActivationToken.DateActivated.HasValue Then
                .DateActivated = oActivationToken.DateActivated.Value
            End If

            If oActivationToken.DateDeactivated.HasValue Then
                .DateDeactivated = oActivationToken.DateDeactivated.Value
            End If

            .Fingerprint = oActivationToken.Fingerprint
            .IsActivated = oActivationToken.IsActivated
            .MaxDaysWithoutActivating = oActivationToken.MaxDaysBetweenConfirmations
            .SerialNumber = oActivationToken.SerialNumber
        End With

        Return True

    End Function

    ''' <summary>
    ''' Calculates the number of days since the last confirmation
    ''' </summary>
    Private Function CalculateDaysWithoutActivating() As Long 'today
        Return CalculateDaysWithoutActivating(Utilities.DateNowEx())
    End Function

    ''' <summary>
    ''' Calculates the number of days since the last confirmation
    ''' </summary>
    Private Function CalculateDaysWithoutActivating(now As Date) As Long

        If (_MetaData Is Nothing) Then Return 0

        ' Whole-day count from the last confirmation to now. It is negative when now is
        ' earlier than that confirmation.
        Return DateDiff(DateInterval.Day, _MetaData.DateLastConfirmedLocal.Value, now)

    End Function

    ''' <summary>
    ''' Calculates a timestamp.
    ''' </summary>
    ''' <param name="dServerTimestamp">Server timestamp, if retrieved.</param>
    ''' <remarks>Purpose: If we can't trust the server timestamp because it's less than the timestamp written to disk</remarks>
    Private Function CalculateTimeStamp(dServerTimestamp As Date?) As Date

        Try

            Dim dtsTimestamp As Date = If(dServerTimestamp.HasValue, dServerTimestamp.Value, Utilities.DateNowEx())

            ' The server timestamp could be previous to the last timestamp retrieved from the licensed system.
            If _ActivationFileTimestamp.HasValue AndAlso _ActivationFileTimestamp.Value > dtsTimestamp Then

                dtsTimestamp = _ActivationFileTimestamp.Value

            End If

            Return dtsTimestamp

        Catch ex As Exception
            ' On any failure the stored timestamp is ignored, and the server time or local
            ' time is used as is.
            Return If(dServerTimestamp.HasValue, dServerTimestamp.Value, Utilities.DateNowEx())
        End Try

    End Function

    Private Sub CreateActivationFile()

        If Not File.Exists(sourceRequester.ActivationFile) Then
            ' Create file.
            Dim sDirectory As String = Path.GetDirectoryName(_ActivationFile)

            If Not Directory.Exists(sDirectory) Then
                Directory.CreateDirectory(sDirectory)
            End If

            ' The readable text is only the file's main content. The activation data goes in
            ' its alternate data streams.
            Using oWriter As New StreamWriter(_ActivationFile)
                oWriter.WriteLine("Application initialization file...")
                oWriter.WriteLine("ProductName=" & sourceRequester.ProductName)
                oWriter.WriteLine("ProductVersion=" & sourceRequester.ProductVersion.ToString)
                oWriter.WriteLine("ID=" & Guid.NewGuid.ToString)
                oWriter.Close()
            End Using

        End If

    End Sub

    ''' <summary>
    ''' This is an advisory lock through a marker file, taken only when the requester's
    ''' activation file exists. It polls every 100 ms. After 10 seconds the lock is treated as
    ''' stale and deleted, and it waits up to another 10 seconds for it to go.
    ''' </summary>
    Private Function LockFile() As Boolean
        Try

            If File.Exists(sourceRequester.ActivationFile) Then

                Dim dStart As Date = Now

                While File.Exists(_LockFile)

                    Threading.Thread.Sleep(100)

                    If (Now - dStart).TotalSeconds >= 10 Then

                        If Not File.Exists(_LockFile) Then Exit While

                        ' Delete the lock file after 10 seconds.
                        Try
                            File.Delete(_LockFile)
                        Catch
                        End Try

                        dStart = Now
                        While File.Exists(_LockFile)
                            Threading.Thread.Sleep(100)
                            If (Now - dStart).TotalSeconds >= 10 Then
                                Exit While
                            End If
                        End While

                        Exit While
                    End If

                End While

                Try
                    ' lock file
                    If Not File.Exists(_LockFile) Then
                        Using oLockFile As StreamWriter = File.CreateText(_LockFile)
                        End Using
                    End If
                Catch ex As Exception
                Finally
                    ' Reports whether a lock file exists afterwards, whoever created it.
                    LockFile = File.Exists(_LockFile)
                End Try
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Retries a failed delete every 100 ms for up to 2 seconds. It returns True only when the
    ''' lock file is gone.
    ''' </summary>
    Private Function UnLockFile() As Boolean
        Try

            Dim dStart As Date = Now

            ' Wait up to 2 seconds for the file release.
            While File.Exists(_LockFile)

                Try
                    File.Delete(_LockFile)
                Catch ex As Exception

                    Threading.Thread.Sleep(100)

                    If (Now - dStart).TotalSeconds >= 2 Then
                        Exit While
                    End If
                End Try

            End While

            Return Not File.Exists(_LockFile)

        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
