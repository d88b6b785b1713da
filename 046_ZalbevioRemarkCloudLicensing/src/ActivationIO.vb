' Stores a software activation record as encrypted alternate data streams on an activation file,
' and decides whether activation must be redone. Save writes a new AES Key and IV, each
' RSA-encrypted, plus AES-encrypted metadata and a timestamp. Load reads them back into MetaData,
' while Load with a token fills MetaData from a server response instead.
' IsSoftwareActivationRequired checks MetaData against sourceRequester and the clock, and raises
' ReactivateWarning near the offline limit. Stream reads and writes are bracketed by LockFile and
' UnLockFile, which coordinate through a sibling .lock file.
Imports System.IO
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models
Imports Zalbevio.Remark.Crypto
Imports Zalbevio.Remark.IO

Public Class ActivationIO

#Region " Events "

    ''' <summary>
    ''' Raised only from IsSoftwareActivationRequired, when the session is offline and three or
    ''' fewer days remain before MaxDaysWithoutActivating runs out.
    ''' </summary>
    Public Delegate Sub ReactivateWarningEventHandler(DaysRemaining As Integer)
    Public Event ReactivateWarning As ReactivateWarningEventHandler

#End Region

#Region " Private Members / Access Methods "

    Private _IsAlternateDataStreamSupportAvailable As Boolean
    Private _ActivationFile As String
    Private _LockFile As String
    ''' <summary>
    ''' Last timestamp decrypted from the file by Load or Timestamp. CalculateTimeStamp never writes
    ''' an earlier value, so the stored timestamp only moves forward.
    ''' </summary>
    Private _ActivationFileTimestamp As Date?

    ''' <summary>
    ''' Load needs the metadata, key and vector streams; the timestamp stream is optional.
    ''' </summary>
    Private Const StreamNameMetaData = "{amd}"
    Private Const StreamNameAesKey = "{xk}"
    Private Const StreamNameAesVector = "{xv}"
    Private Const StreamNameTimestamp = "{dts}"

    ''' <summary>
    ''' A warning fires when the days remaining are at most this. For example, 30 days allowed with
    ''' 27 used leaves 3, which triggers it.
    ''' </summary>
    Private Const ActivateWarningDayThreshold = 3

    Private _MetaData As New ActivationMetaData
    Public Property MetaData As ActivationMetaData
        Get
            Return _MetaData
        End Get
        Set(value As ActivationMetaData)
            _MetaData = value
        End Set
    End Property

    Public ReadOnly Property IsAlternateDataStreamSupportAvailable As Boolean
        Get
            Return _IsAlternateDataStreamSupportAvailable
        End Get
    End Property

    ''' <summary>
    ''' Always None, and the same value goes to both Serialize and Deserialize, so reads and writes
    ''' use one format.
    ''' </summary>
    Public ReadOnly Property FileVersion As ActivationFileVersion
        Get
            Return ActivationFileVersion.None
        End Get
    End Property

#End Region

#Region " Constructor / Destructor "

    ''' <summary>
    ''' A blank or null path throws. Otherwise the lock file sits beside the activation file with
    ''' the extension swapped: Data\app.act gives Data\app.lock. Stream support is checked once, for
    ''' this path.
    ''' </summary>
    Public Sub New(ActivationFile As String)
        If String.IsNullOrWhiteSpace(ActivationFile) Then
            Throw New NullReferenceException(My.Resources.MissingActivationFile)
        Else
            _ActivationFile = ActivationFile
            _LockFile = Path.Combine(Path.GetDirectoryName(ActivationFile), Path.GetFileNameWithoutExtension(ActivationFile) & ".lock")
            _IsAlternateDataStreamSupportAvailable = AlternateDataStreams.AlternateDataStreams.IsSupported(ActivationFile)
        End If
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns True when activation must be redone, with reason set by the first check that fails,
    ''' in the order the checks appear below. If the caller passes errorType Deactivated, any
    ''' failure is reported as Deactivated and no warning is raised. Any exception is logged and
    ''' treated as ActivationElementsIncomplete, so an error demands activation rather than allowing
    ''' it.
    ''' </summary>
    Friend Function IsSoftwareActivationRequired(
        ByRef reason As ActivationError,
        errorType As ActivationError) As Boolean

        Try

            reason = ActivationError.None

            If (Not File.Exists(_ActivationFile)) Then
                reason = ActivationError.ActivationElementsIncomplete
            ElseIf (Not _MetaData.IsActivated) Then
                reason = ActivationError.ActivationElementsIncomplete
            ElseIf (Cloud.IsRunningInOfflineVirtualMachine(sourceRequester)) Then
                reason = ActivationError.ActivationElementsIncomplete
            Else

                Dim isSerialNumberMatch = (_MetaData.SerialNumber.Equals(sourceRequester.SerialNumber, StringComparison.InvariantCultureIgnoreCase) AndAlso _MetaData.AuthenticationCode.Equals(sourceRequester.AuthenticationCode, StringComparison.InvariantCultureIgnoreCase))
                Dim isFingerprintMatch = _MetaData.Fingerprint.Equals(sourceRequester.FingerPrint, StringComparison.InvariantCultureIgnoreCase)

                If (Not isSerialNumberMatch) Then
                    reason = ActivationError.SerialNumberChanged
                ElseIf (Not isFingerprintMatch) Then
                    reason = ActivationError.MachineChanged
                ElseIf (Not _MetaData.DateLastConfirmedLocal.HasValue) Then
                    reason = ActivationError.ActivationElementsIncomplete
                ElseIf (IsSystemClockRollbackDetected()) Then
                    reason = ActivationError.SystemClockCorruptDetected
                Else

                    Dim nowLicensingServer = Utilities.DateNowEx()

                    Dim totalDaysWithoutActivating = Me.CalculateDaysWithoutActivating(nowLicensingServer)

                    ' A negative count means now is earlier than the last confirmation, which is
                    ' treated like a clock rollback.
                    If (totalDaysWithoutActivating < 0) Then
                        reason = ActivationError.SystemClockCorruptDetected
                    ElseIf (totalDaysWithoutActivating > _MetaData.MaxDaysWithoutActivating) Then
                        reason = ActivationError.OfflineSessionHasExpired
                    ElseIf (Not sourceRequester.IsOnline AndAlso errorType <> ActivationError.Deactivated) Then

                        Dim daysRemaining = Me.CalculateOfflineSessionDaysRemaining(nowLicensingServer)

                        If (daysRemaining <= ActivateWarningDayThreshold) Then
                            RaiseEvent ReactivateWarning(daysRemaining)
                        End If

                    End If

                End If

            End If

            If (reason <> ActivationError.None) Then
                reason = If(errorType = ActivationError.Deactivated, ActivationError.Deactivated, reason)
            End If

            Return (reason <> ActivationError.None)

        Catch uex As Exception

            Utilities.AddEventLogEntry(uex.ToString(), EventLogEntryType.[Error])

            reason = ActivationError.ActivationElementsIncomplete
            Return True

        End Try

    End Function

    Public Function CalculateOfflineSessionDaysRemaining() As Integer
        Return CalculateOfflineSessionDaysRemaining(Utilities.DateNowEx())
    End Function

    ''' <summary>
    ''' Gives the days left before the offline limit: 30 allowed with 10 days since confirmation
    ''' gives 20. Missing metadata or an overrun gives 0, and now earlier than the last confirmation
    ''' gives -1. DateLastConfirmedLocal must have a value.
    ''' </summary>
    Public Function CalculateOfflineSessionDaysRemaining(now As Date) As Integer

        If (_MetaData Is Nothing) Then
            Return 0
        End If

        Dim daysSoFar = Me.CalculateDaysWithoutActivating(now)

        If (daysSoFar < 0) Then
            Return -1
        ElseIf (daysSoFar > _MetaData.MaxDaysWithoutActivating) Then
            Return 0
        End If

        Dim daysRemaining = _MetaData.MaxDaysWithoutActivating - daysSoFar

        ' At zero, only the day of month of the reactivation date is compared with now's; a
        ' mismatch reports one day left instead of none.
        If (daysRemaining = 0) Then

            If (Me.CalculateReactivationDate().Day <> now.Day) Then
                daysRemaining = 1
            End If

        End If

        Return CType(daysRemaining, Integer)

    End Function

    ''' <summary>
    ''' Adds the allowed offline days to the last confirmation. Reading .Value throws when
    ''' DateLastConfirmedLocal is empty.
    ''' </summary>
    Public Function CalculateReactivationDate() As Date
        Return _MetaData.DateLastConfirmedLocal.Value.AddDays(_MetaData.MaxDaysWithoutActivating)
    End Function

    ''' <summary>
    ''' True when the last confirmation lies after Utilities.DateNowEx. Without a confirmation date,
    ''' no rollback can be judged.
    ''' </summary>
    Public Function IsSystemClockRollbackDetected() As Boolean

        If (_MetaData.DateLastConfirmedLocal.HasValue) Then
            Return (_MetaData.DateLastConfirmedLocal.Value > Utilities.DateNowEx())
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Rewrites only the timestamp stream and keeps the existing metadata, or runs a full Save when
    ''' the activation file is missing. The previous timestamp is decrypted into
    ''' _ActivationFileTimestamp first, so the new one cannot be earlier. Failures, including a
    ''' volume without stream support, are logged and return False.
    ''' </summary>
    Public Function Timestamp(dServerTimestamp As Date?) As Boolean

        Try

            If (_IsAlternateDataStreamSupportAvailable) Then

                If (Not File.Exists(_ActivationFile)) Then
                    Return Save(dServerTimestamp)
                Else

                    Try

                        LockFile()

                        Dim aesEncryptedAesKey = String.Empty
                        Dim aesEncryptedAesVector = String.Empty
                        Dim aesEncryptedTimestamp As String = String.Empty
                        Dim oAES As AES

                        ' The stored key and vector are used only when all three streams can be
                        ' read; otherwise a new AES instance is built.
                        If (AlternateDataStreams.AlternateDataStreams.Read(_ActivationFile, StreamNameAesKey, aesEncryptedAesKey) AndAlso AlternateDataStreams.AlternateDataStreams.Read(_ActivationFile, StreamNameAesVector, aesEncryptedAesVector)) Then
                            If (AlternateDataStreams.AlternateDataStreams.Read(_ActivationFile, StreamNameTimestamp, aesEncryptedTimestamp)) Then
                                oAES = New AES(Utilities.oRSA.Decrypt(aesEncryptedAesKey), Utilities.oRSA.Decrypt(aesEncryptedAesVector))
                            Else
                                oAES = New AES()
                            End If
                        Else
                            oAES = New AES()
                        End If

                        Dim dts As Date = Nothing

                        If (Date.TryParse(oAES.Decrypt(aesEncryptedTimestamp), dts)) Then
                            _ActivationFileTimestamp = dts
                        End If

                        Return AlternateDataStreams.AlternateDataStreams.Write(_ActivationFile, StreamNameTimestamp, oAES.Encrypt(CStr(CalculateTimeStamp(dServerTimestamp))))

                    Finally
                        UnLockFile()
                    End Try

                End If

            Else
                Throw New NotImplementedException()
            End If

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.[Error])
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Each save builds a new AES instance and stores its Key and IV RSA-encrypted, then encrypts
    ''' the metadata and timestamp with it, so all four streams belong together. AndAlso stops at
    ''' the first failed write, and later streams keep their earlier contents. The lock is released
    ''' in Finally, and any exception yields False.
    ''' </summary>
    Public Function Save(dServerTimestamp As Date?) As Boolean

        Dim saveWasSuccessful As Boolean

        Try

            Dim oAES As New AES()

            Dim isLockSuccessful = LockFile()

            If (_IsAlternateDataStreamSupportAvailable) Then

                ' The streams need a host file, so a missing one is created first with a
                ' plain-text header.
                If (Not File.Exists(_ActivationFile)) Then CreateActivationFile()

                saveWasSuccessful = (
                    AlternateDataStreams.AlternateDataStreams.Write(_ActivationFile, StreamNameAesKey, Utilities.oRSA.Encrypt(oAES.Key, Nothing)) AndAlso
                    AlternateDataStreams.AlternateDataStreams.Write(_ActivationFile, StreamNameAesVector, Utilities.oRSA.Encrypt(oAES.IV, Nothing)) AndAlso
                    AlternateDataStreams.AlternateDataStreams.Write(_ActivationFile, StreamNameMetaData, oAES.Encrypt(_MetaData.Serialize(Me.FileVersion))) AndAlso
                    AlternateDataStreams.AlternateDataStreams.Write(_ActivationFile, StreamNameTimestamp, oAES.Encrypt(CStr(CalculateTimeStamp(dServerTimestamp))))
                )

            Else
                Throw New NotImplementedException()
            End If

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.[Error])
            saveWasSuccessful = False
        Finally
            UnLockFile()
        End Try

        Return saveWasSuccessful

    End Function

    ''' <summary>
    ''' Resets MetaData, then fills it from the streams. A missing file returns True with reset
    ''' metadata, and IsSoftwareActivationRequired, finding no file, reports it as incomplete.
    ''' Missing key, vector or metadata streams return False.
    ''' </summary>
    Public Function Load() As Boolean

        Try

            _MetaData.Reset()

            If (Not File.Exists(_ActivationFile)) Then
                Return True
            End If

            Dim isLockSuccessful = LockFile()

            If (_IsAlternateDataStreamSupportAvailable) Then

                Dim aesEncryptedAesKey = String.Empty
                Dim aesEncryptedAesVector = String.Empty
                Dim aesEncryptedMetaData = String.Empty

                If (Not (
                    AlternateDataStreams.AlternateDataStreams.Read(_ActivationFile, StreamNameAesKey, aesEncryptedAesKey) AndAlso
                    AlternateDataStreams.AlternateDataStreams.Read(_ActivationFile, StreamNameAesVector, aesEncryptedAesVector) AndAlso
                    AlternateDataStreams.AlternateDataStreams.Read(_ActivationFile, StreamNameMetaData, aesEncryptedMetaData)
                )) Then
                    Return False
                End If

                Dim oAES As New AES(Utilities.oRSA.Decrypt(aesEncryptedAesKey), Utilities.oRSA.Decrypt(aesEncryptedAesVector))

                Dim aesTimestamp As String = String.Empty

                If (AlternateDataStreams.AlternateDataStreams.Read(_ActivationFile, StreamNameTimestamp, aesTimestamp)) Then

                    Dim dts As Date = Nothing

                    If (Date.TryParse(oAES.Decrypt(aesTimestamp), dts)) Then
                        _ActivationFileTimestamp = dts
                    End If

                End If

                _MetaData.Deserialize(oAES.Decrypt(aesEncryptedMetaData), Me.FileVersion)

            Else
                Throw New NotImplementedException()
            End If

            Return True

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.[Error])
            Return False
        Finally
            ' Runs even after the early returns above; UnLockFile returns True when no lock file
            ' exists.
            Dim success = UnLockFile()
        End Try

    End Function

    ''' <summary>
    ''' Copies a server activation response into MetaData without touching disk. Dates absent from
    ''' the token keep the values Reset left. A Nothing token returns False, with MetaData already
    ''' reset.
    ''' </summary>
    Public Function Load(oActivationToken As APIActivationResponseToken) As Boolean

        _MetaData.Reset()

        If (oActivationToken Is Nothing) Then
            Return False
        End If

        With _MetaData
            .AuthenticationCode = oActivationToken.AuthenticationCode
            .LicenseID = oActivationToken.LicenseID
            .ActivationID = oActivationToken.ActivationID
            If (oActivationToken.ExpirationDate.HasValue) Then .DateLicenseExpires = oActivationToken.ExpirationDate.Value
            If (oActivationToken.DateActivated.HasValue) Then .DateActivated = oActivationToken.DateActivated.Value
            If (oActivationToken.DateDeactivated.HasValue) Then .DateDeactivated = oActivationToken.DateDeactivated.Value
            .Fingerprint = oActivationToken.Fingerprint
            .IsActivated = oActivationToken.IsActivated
            .MaxDaysWithoutActivating = oActivationToken.MaxDaysBetweenConfirmations
            .SerialNumber = oActivationToken.SerialNumber
        End With

        Return True

    End Function

    Private Function CalculateDaysWithoutActivating() As Long
        Return CalculateDaysWithoutActivating(Utilities.DateNowEx())
    End Function

    ''' <summary>
    ''' Counts whole days from the last confirmation to now using DateDiff with a Day interval; the
    ''' result is negative when now is earlier.
    ''' </summary>
    Private Function CalculateDaysWithoutActivating(now As Date) As Long

        If (_MetaData Is Nothing) Then
            Return 0
        End If

        Return DateDiff(DateInterval.Day, _MetaData.DateLastConfirmedLocal.Value, now)

    End Function

    ''' <summary>
    ''' Uses the server time when one is given, otherwise local time, but never less than the
    ''' timestamp last read from the file. For example, a stored day 10 with a server value of day 8
    ''' writes day 10. The catch falls back to the unadjusted value.
    ''' </summary>
    Private Function CalculateTimeStamp(dServerTimestamp As Date?) As Date

        Try

            Dim dts = If(dServerTimestamp.HasValue, dServerTimestamp.Value, Utilities.DateNowEx())

            If (_ActivationFileTimestamp.HasValue AndAlso dts < _ActivationFileTimestamp.Value) Then
                dts = _ActivationFileTimestamp.Value
            End If

            Return dts

        Catch ex As Exception
            Return If(dServerTimestamp.HasValue, dServerTimestamp.Value, Utilities.DateNowEx())
        End Try

    End Function

    ''' <summary>
    ''' Writes a readable header with the product, the version and a new session Guid, and the
    ''' streams are attached afterwards. The parent folder is created if needed, and any failure is
    ''' rethrown to the caller's catch.
    ''' </summary>
    Private Sub CreateActivationFile()

        Try

            If (Not File.Exists(sourceRequester.ActivationFile)) Then

                Dim strActivationFilePath = Path.GetDirectoryName(_ActivationFile)

                If (Not Directory.Exists(strActivationFilePath)) Then
                    Dim dir = Directory.CreateDirectory(strActivationFilePath)
                End If

                Using activationFileWriter As New StreamWriter(_ActivationFile)
                    activationFileWriter.WriteLine("This file was created to improve security and reliability during software activation.  Modifying / Deleting this file may put software in locked state.")
                    activationFileWriter.WriteLine("Product = " & sourceRequester.ProductName)
                    activationFileWriter.WriteLine("Version = " & sourceRequester.ProductVersion.ToString())
                    activationFileWriter.WriteLine("Session = " & Guid.NewGuid().ToString())
                    activationFileWriter.Close()
                End Using

            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Locks by creating an empty sibling .lock file, but only when the requester's activation file
    ''' exists; otherwise it returns False without locking. While another lock file exists, it polls
    ''' every 100 ms. After 10 seconds, that lock is treated as stale and deleted, with up to 10
    ''' more seconds of waiting.
    ''' </summary>
    Private Function LockFile() As Boolean

        Try

            If (File.Exists(sourceRequester.ActivationFile)) Then

                Dim start = Now

                While (File.Exists(_LockFile))

                    System.Threading.Thread.Sleep(100)

                    If ((Now - start).TotalSeconds >= 10) Then

                        If (Not File.Exists(_LockFile)) Then Exit While

                        Try
                            File.Delete(_LockFile)
                        Catch
                        End Try

                        start = Now

                        While (File.Exists(_LockFile))

                            System.Threading.Thread.Sleep(100)

                            If ((Now - start).TotalSeconds >= 10) Then
                                Exit While
                            End If

                        End While

                        Exit While

                    End If

                End While

                Try

                    If (Not File.Exists(_LockFile)) Then

                        Using fsLock = File.CreateText(_LockFile)

                        End Using

                    End If

                Catch
                Finally
                    ' Assigning to the function name sets the return value, so this runs even when
                    ' creating the file threw.
                    LockFile = File.Exists(_LockFile)
                End Try

            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the lock file whatever process created it, retrying every 100 ms for up to 2 seconds
    ''' while deletion fails. Returns True when no lock file remains.
    ''' </summary>
    Private Function UnLockFile() As Boolean

        Try

            Dim start = Now

            While (File.Exists(_LockFile))

                Try

                    File.Delete(_LockFile)

                Catch fex As Exception

                    System.Threading.Thread.Sleep(100)

                    If ((Now - start).TotalSeconds >= 2) Then
                        Exit While
                    End If

                    Continue While

                End Try

            End While

            Return (Not File.Exists(_LockFile))

        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

End Class
