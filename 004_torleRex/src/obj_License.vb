Imports Microsoft.Win32.SafeHandles
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' License info
''' </summary>
Public NotInheritable Class obj_License
    Implements IDisposable

#Region "vars"
    ''' <summary>
    ''' Length of the session stamped on a license when a removable drive license is transferred
    ''' into Settings; ValidateSessionDate refuses a Settings license whose session end lies more
    ''' than this many minutes after the run's _UTCTime.
    ''' </summary>
    Friend Const cLicenseOnSettings_MaxMinutes As Integer = 5
    ''' <summary>
    ''' Largest number of days ahead that an evaluation or NFR expiration may lie for a license read
    ''' from a removable drive or from Settings; remote licenses written to a removable drive are
    ''' trimmed to this so the later check accepts them.
    ''' </summary>
    Friend Const cLicenseOnRemovableDrive_MaxDays As Integer = 90
    ''' <summary>
    ''' Days-ahead limit that ValidateExpirationDate uses for any location other than Settings,
    ''' RemovableDrive and Remote4RemovableDrive, which covers licenses read from the application
    ''' data folder.
    ''' </summary>
    Friend Const cLicenseOnLocalDrive_MaxDays As Integer = 30
    ''' <summary>
    ''' Days-ahead limit for a license validated in memory at the Remote4RemovableDrive location,
    ''' which happens when RemovableDrive is not searched or on the third pass of the loop.
    ''' </summary>
    Friend Const cLicenseOnRemote4RemovableDrive_MaxDays As Integer = 365

    ''' <summary>
    ''' Guards Dispose so the handle is released at most once.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' A handle that wraps a zero pointer and owns it; disposing it is the only cleanup that
    ''' Dispose performs.
    ''' </summary>
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)

    ''' <summary>
    ''' Trace lines appended by every step of a validation run; ValidateLicense replaces it with a
    ''' new list at the start of each call, and clones made by the copy constructor point at the
    ''' same list.
    ''' </summary>
    Private _ValidationLog As List(Of String)
    ''' <summary>
    ''' Translates message keys into the texts stored in LicenseInfo and shown in message boxes; it
    ''' is shared by reference with every clone.
    ''' </summary>
    Private _Dictionary As obj_Dictionary
    ''' <summary>
    ''' Where the current license came from; CloneFrom sets it at the end of a validation, and
    ''' GetLicenseOnSettings also sets it when it finds text in Settings.
    ''' </summary>
    Private _Location As obj_LicenseLocation
    ''' <summary>
    ''' Cache for ValidateLocalClock: once the server time agrees, later calls on this instance skip
    ''' the network query; the copy constructor carries it into clones.
    ''' </summary>
    Private _IsLocalClockValid As Boolean
    ''' <summary>
    ''' File that holds the last encrypted validation log; it is set only when SaveValidationLog
    ''' writes successfully and is cleared at the start of each run.
    ''' </summary>
    Private _LastValidationLog As IO.FileInfo
    ''' <summary>
    ''' True only when the chosen license passed every check for its location; reset to False at the
    ''' start of each loop pass.
    ''' </summary>
    Private _Validated As Boolean
    ''' <summary>
    ''' Localized outcome message: either the result text of the last check that ran, or an
    ''' exception message with its stack trace.
    ''' </summary>
    Private _LicenseInfo As String
    ''' <summary>
    ''' Supplies product name, version, app type, data folder and remote license address; a Nothing
    ''' value here marks the instance as invalid.
    ''' </summary>
    Private _AppInfo As obj_AppInfo
    ''' <summary>
    ''' Decoded license contents; replaced with an empty instance at each loop pass, so a failed
    ''' search leaves no stale data behind.
    ''' </summary>
    Private _Properties As obj_LicenseProperties
    ''' <summary>
    ''' Becomes True only when the remote lookup for the local volume answered FileNotFound and no
    ''' other license was found, so callers can offer an evaluation.
    ''' </summary>
    Private _AcceptEvaluation As Boolean
    ''' <summary>
    ''' Removable drive list, fetched lazily by the removable drive reader and the remote reader and
    ''' shared by both within one run; reset at the start of ValidateLicense so drives plugged in
    ''' since the last run are seen.
    ''' </summary>
    Private _RemovableDrives As List(Of obj_DiskInfo)
    ''' <summary>
    ''' The single UTC instant that the expiration, last usage, session and clock checks of one run
    ''' all compare against, so they agree with each other even if the run takes time.
    ''' </summary>
    Private _UTCTime As DateTime
#End Region

#Region "new"
    ''' <summary>
    ''' Initialize the license with the app info and the dictionary
    ''' </summary>
    Public Sub New(ivAppInfo As obj_AppInfo, ivDictionary As obj_Dictionary)
        ' A missing or invalid app info or dictionary is rejected before InitializeMe runs; the
        ' other fields then keep their language defaults, _ValidationLog included, and only a
        ' Nothing _AppInfo is set, which makes IsValid return False.
        Try
            If ivAppInfo Is Nothing OrElse Not ivAppInfo.IsValid Then
                GoTo ExitError
            ElseIf ivDictionary Is Nothing OrElse Not ivDictionary.IsValid Then
                GoTo ExitError
            End If

            'Init
            InitializeMe()

            'Set input param
            _AppInfo = New obj_AppInfo(ivAppInfo)
            ' The dictionary is kept by reference, while app info goes through its own
            ' constructor.
            _Dictionary = ivDictionary

            ' Leaves before the ExitError label, so a successful build does not fall into the code
            ' that clears _AppInfo.
            Exit Sub

' Reached by GoTo from the input checks; a constructor cannot return a result, so failure is
' signalled by clearing _AppInfo.
ExitError:
            _AppInfo = Nothing

        Catch ex As Exception
            ' An exception during construction also leaves the instance invalid instead of
            ' propagating.
            _AppInfo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds the scratch license used during validation: the log list and dictionary are shared
    ''' with the source, while location, app info and properties go through their own constructors.
    ''' </summary>
    Public Sub New(ByVal item As obj_License)
        Try
            ' An invalid source leaves the clone with a Nothing _AppInfo and default fields, in
            ' the same way as the other constructor.
            If item Is Nothing OrElse Not item.IsValid Then
                GoTo ExitError
            End If

            'Init
            InitializeMe()

            ' Same list object, so lines written while the clone is being checked land in the
            ' source's log as well.
            _ValidationLog = item.ValidationLog
            _Dictionary = item.Dictionary
            _Location = New obj_LicenseLocation(item.Location)

            _IsLocalClockValid = item.IsLocalClockValid
            ' A new FileInfo is built on the same path, so the clone does not share the source's
            ' FileInfo object.
            If Not item.LastValidationLog Is Nothing Then _LastValidationLog = New IO.FileInfo(item.LastValidationLog.FullName)
            _AcceptEvaluation = item.AcceptEvaluation
            ' Validated and LicenseInfo are taken over as they are, so a clone of a validated
            ' license starts out validated.
            _Validated = item.Validated
            _LicenseInfo = item.LicenseInfo

            _AppInfo = New obj_AppInfo(item.AppInfo)
            ' _UTCTime and _RemovableDrives are not carried over; the validation helpers always
            ' run on the original instance and use its values.
            _Properties = New obj_LicenseProperties(item.Properties)
            Exit Sub

ExitError:
            _AppInfo = Nothing

        Catch ex As Exception
            _AppInfo = Nothing
        End Try
    End Sub

#End Region

#Region "dispose"
    ''' <summary>
    ''' Goes through the shared Dispose(Boolean) path and tells the garbage collector that no
    ''' finalizer call is needed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Managed cleanup runs only when called from Dispose(); the flag makes repeated calls do
    ''' nothing.
    ''' </summary>
    Protected Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If (disposing) Then
                ' Only the handle is released here.
                _handle.Dispose()

            End If
            Me._disposed = True
        End If
    End Sub
#End Region

#Region "prop"
    ''' <summary>
    ''' Friend, so the validation code and clones can read the trace list and replace it.
    ''' </summary>
    Friend Property ValidationLog As List(Of String)
        Set(value As List(Of String))
            _ValidationLog = value
        End Set
        Get
            Return _ValidationLog
        End Get
    End Property

    ''' <summary>
    ''' Shared dictionary reference; it has no setter, so it is fixed at construction.
    ''' </summary>
    Friend ReadOnly Property Dictionary As obj_Dictionary
        Get
            Return _Dictionary
        End Get
    End Property

    ''' <summary>
    ''' Settable because ValidateLicense gives each freshly parsed clone its searched location
    ''' before ValidateLicenseData, which chooses its rules by that location.
    ''' </summary>
    Friend Property Location As obj_LicenseLocation
        Set(value As obj_LicenseLocation)
            _Location = value
        End Set
        Get
            Return _Location
        End Get
    End Property

    Friend ReadOnly Property IsLocalClockValid As Boolean
        Get
            Return _IsLocalClockValid
        End Get
    End Property

    Friend ReadOnly Property LastValidationLog As IO.FileInfo
        Get
            Return _LastValidationLog
        End Get
    End Property

    ''' <summary>
    ''' True only after a license passed ValidateLicenseData and any drive check and CloneFrom
    ''' copied it in.
    ''' </summary>
    Public ReadOnly Property Validated As Boolean
        Get
            Return _Validated
        End Get
    End Property

    Public ReadOnly Property LicenseInfo As String
        Get
            Return _LicenseInfo
        End Get
    End Property

    Public ReadOnly Property AppInfo As obj_AppInfo
        Get
            Return _AppInfo
        End Get
    End Property
    ''' <summary>
    ''' Wraps the argument in a new obj_AppInfo, the same way both constructors do.
    ''' </summary>
    Friend Sub SetAppInfo(ivPluginInfo As obj_AppInfo)
        _AppInfo = New obj_AppInfo(ivPluginInfo)
    End Sub

    Public ReadOnly Property Properties As obj_LicenseProperties
        Get
            Return _Properties
        End Get
    End Property
    ''' <summary>
    ''' Used right after parsing to attach the decoded properties to a scratch clone; goes through
    ''' the obj_LicenseProperties constructor, as the copy constructor does.
    ''' </summary>
    Friend Sub SetProperties(ivProperties As obj_LicenseProperties)
        _Properties = New obj_LicenseProperties(ivProperties)
    End Sub

    ''' <summary>
    ''' Set only in ValidateLicense's final fallback, when the server reported that no license
    ''' exists for the local volume.
    ''' </summary>
    Public ReadOnly Property AcceptEvaluation As Boolean
        Get
            Return _AcceptEvaluation
        End Get
    End Property

#End Region

#Region "enumeration"
    ''' <summary>
    ''' Outcome of ValidateLocalClock; ValidateLicense goes on to the remote sources only on
    ''' Success, and every other value ends the run with a message.
    ''' </summary>
    Private Enum eNTPQuery
        Unset
        [Error]
        Failed
        ClockMistach
        Success
    End Enum
#End Region

#Region "cryptography"
    ''' <summary>
    ''' Decrypts with obj_CryptoService keyed by the product's company name; blank input or a
    ''' CryptographicException gives Nothing, while any other exception propagates to the caller's
    ''' handler.
    ''' </summary>
    Friend Function TryDecode(ivTextToDecode As String) As String
        Try
            ' Blank input short-circuits to Nothing without creating the crypto service.
            If String.IsNullOrWhiteSpace(ivTextToDecode) Then GoTo ExitError
            Dim mvCrypto As New obj_CryptoService(_AppInfo.AssemblyInfo.CompanyName)
            Return mvCrypto.DecryptData(ivTextToDecode)

        Catch ex As CryptographicException
        End Try

ExitError:
        Return Nothing
    End Function

    ''' <summary>
    ''' Encrypts with the same company-keyed service as TryDecode, so the getters can read back what
    ''' is written here; blank input or any exception gives Nothing.
    ''' </summary>
    Friend Function TryEncode(ivTextToEncode As String) As String
        Try
            If String.IsNullOrWhiteSpace(ivTextToEncode) Then GoTo ExitError
            Dim mvCrypto As New obj_CryptoService(_AppInfo.AssemblyInfo.CompanyName)
            Return mvCrypto.EncryptData(ivTextToEncode)

        Catch ex As Exception
        End Try

ExitError:
        Return Nothing
    End Function
    ''' <summary>
    ''' Turns a hex-like text into a display serial: each round moves every character one step along
    ''' the cycle 0-9 then A-F, with F wrapping back to 0, and five rounds give a move of five
    ''' steps; other characters pass through unchanged. Example: 'AB12-9F' becomes 'F067-E4' and is
    ''' returned as 'f067-e4'.
    ''' </summary>
    Friend Function SerialEncode(ivPlainText As String) As String
        Try
            If String.IsNullOrWhiteSpace(ivPlainText) Then Return Nothing
            ' Five rounds of the same one-step move; the text produced by one round is the input
            ' of the next.
            For mvLocCounter As Integer = 1 To 5
                ' ASCII encoding turns any non-ASCII character into '?', which the move leaves
                ' alone.
                Dim mvASCIIValues() As Byte = ASCIIEncoding.ASCII.GetBytes(ivPlainText)
                Dim mvOutput As String = Nothing
                For i = 0 To mvASCIIValues.Length - 1
                    ' Digits move up one; '9' (57) becomes 58 and is wrapped below to 'A' (65).
                    If mvASCIIValues(i) > 47 And mvASCIIValues(i) < 58 Then
                        mvASCIIValues(i) += Convert.ToByte(1)
                    ElseIf mvASCIIValues(i) > 64 And mvASCIIValues(i) < 71 Then
                        mvASCIIValues(i) += Convert.ToByte(1)
                    ElseIf mvASCIIValues(i) > 96 And mvASCIIValues(i) < 103 Then
                        mvASCIIValues(i) += Convert.ToByte(1)
                    End If

                    ' The wrap is done after the increment, so each character moves exactly once
                    ' per round: 58 is the step past '9', and 71 or 103 is the step past 'F' or
                    ' 'f'.
                    If mvASCIIValues(i) = 58 Then
                        mvASCIIValues(i) = 65
                    ElseIf mvASCIIValues(i) = 71 Or mvASCIIValues(i) = 103 Then
                        mvASCIIValues(i) = 48
                    End If
                    ' Chr of each moved byte rebuilds the string one character at a time.
                    mvOutput &= Chr(mvASCIIValues(i))
                Next
                ivPlainText = mvOutput
            Next

            ' Lowercased, so the result does not depend on the case the last round produced.
            Return ivPlainText.ToLower
        Catch ex As Exception

        End Try
ExitError:
        Return Nothing
    End Function

#End Region

#Region "save"
    ''' <summary>
    ''' Encrypts the given license's properties as XML into the Settings string sys_License and
    ''' saves Settings; messages go to the given license's LicenseInfo, while trace lines go to this
    ''' instance's log.
    ''' </summary>
    Friend Function SaveLicenseToSettings(ByRef iovLicense As obj_License) As Boolean
        ' Log indentation: two spaces for the entry line and four for its details, so nested steps
        ' line up in the saved log.
        Dim mvLog As String = Space(2)
        'Init log
        _ValidationLog.Add(mvLog & "> SaveLicenseToMySettings")

        mvLog &= Space(2)
        Try
            ' A blank XML means the properties could not be serialized, and nothing is written.
            Dim mvPlainText As String = iovLicense.Properties.ToXML()
            If String.IsNullOrWhiteSpace(mvPlainText) Then
                _ValidationLog.Add(mvLog & "Failed Properties.ToString")
                ' The message goes to the license passed in, which can be a different instance
                ' from the one whose log gets the line.
                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            End If

            Dim mvEncodedText As String = TryEncode(mvPlainText)
            If String.IsNullOrWhiteSpace(mvPlainText) Then
                _ValidationLog.Add(mvLog & "Failed TryEncode")
                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            End If


            ' Overwrites any license already in Settings; the next pass of the ValidateLicense
            ' loop reads this value back through GetLicenseOnSettings.
            My.Settings.sys_License = mvEncodedText
            My.Settings.Save()

            Return True
        Catch ex As Exception
            ' An exception reports the license as corrupted and falls through to the False return.
            _ValidationLog.Add(mvLog & "Exception:" & ex.Message)
            iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same encoding as SaveLicenseToSettings, but written to a file through lib_IO.WriteTextFile,
    ''' which returns an error description.
    ''' </summary>
    Friend Function SaveLicenseToFile(ByRef iovLicense As obj_License, ivFileLocation As String) As Boolean
        Dim mvLog As String = Space(2)

        _ValidationLog.Add(mvLog & "> SaveLicenseToFile")

        mvLog &= Space(2)
        Try
            Dim mvPlainText As String = iovLicense.Properties.ToXML()
            If String.IsNullOrWhiteSpace(mvPlainText) Then
                _ValidationLog.Add(mvLog & "Failed Properties.ToString")

                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            End If

            Dim mvEncodedText As String = TryEncode(mvPlainText)
            If String.IsNullOrWhiteSpace(mvEncodedText) Then
                _ValidationLog.Add(mvLog & "Failed TryEncode")
                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            End If

            ' The file holds the encrypted text, which GetLicenseOnLocalDrive and
            ' GetLicenseOnRemovableDrive decrypt when they read it back.
            Dim mvErrDescription = lib_IO.WriteTextFile(mvEncodedText, ivFileLocation, False, Encoding.Default)
            ' Nothing or an empty description counts as a successful write.
            If Not mvErrDescription Is Nothing AndAlso mvErrDescription.Length > 0 Then
                _ValidationLog.Add(mvLog & "Failed to save to file: " & mvErrDescription)

                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            End If

            Return True
        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception:" & ex.Message)
            iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
        End Try

        Return False
    End Function
#End Region

#Region "validate"
    ''' <summary>
    ''' Searches the locations whose flags are set in ivSearchLocation, in the order Settings,
    ''' RemovableDrive, LocalDrive, Remote4RemovableDrive, Remote4LocalDrive, and keeps the first
    ''' license that parses and passes its checks. A search for exactly one location stops after
    ''' that location even when it fails. Writing a license to another place restarts the loop so
    ''' the written copy is read back and checked. The results reach this instance through
    ''' CloneFrom.
    ''' </summary>
    Friend Sub ValidateLicense(ivSearchLocation As obj_LicenseLocation)
        Dim mvCounter As Integer
        Dim mvPlainText As String
        Dim mvLicenseProperties As obj_LicenseProperties
        Dim mvSearchedLocation As obj_LicenseLocation
        Dim mvLicenseOnSettings As obj_License
        Dim mvLicenseOnRemovableDrive As obj_License
        Dim mvLicenseOnLocalDrive As obj_License
        Dim mvLicenseOnRemote4RemovableDrive As obj_License
        Dim mvLicenseOnRemote4LocalDrive As obj_License
        ' Filled only by the Remote4LocalDrive reader; read after the search to choose between
        ' 'License not found' with an evaluation allowed and 'Unable to validate'.
        Dim mvDownloadResult As lib_Web.eDownloadResult = lib_Web.eDownloadResult.Unset

        'retrieve UTCTime for validations
        _UTCTime = Now.ToUniversalTime

        'Init log
        _ValidationLog = New List(Of String) From {lib_Math.FormatDate(_UTCTime), "License Location: " & ivSearchLocation.Location.ToString}
        _LastValidationLog = Nothing
        _RemovableDrives = Nothing
        ' Cleared before the search, so only the final not-found branch of this run can set it.
        _AcceptEvaluation = False

        ' Runs once unless a branch uses Continue Do; the Exit Do after the Try ends any pass that
        ' neither exited early nor restarted.
        Do
            ' Counts passes: a license written to Settings or to a drive restarts the loop only
            ' while the counter is 1 or 2, so the third pass uses the in-memory copy instead of
            ' restarting again.
            mvCounter += 1

            ' Reset on each pass, so a pass that finds nothing does not report the previous pass's
            ' license.
            _Validated = False

            _Properties = New obj_LicenseProperties
            _ValidationLog.Add("Clean LicenseProperties")

            Try
                ' Without valid app info and a dictionary none of the lookups can run; the log is
                ' still written, and the run ends unvalidated.
                If Not IsValid() Then
                    _ValidationLog.Add("IsValid() = False")

                    _Validated = False
                    SaveValidationLog(Me)
                    Exit Do
                End If

                'Init license retrieved from Settings
                mvLicenseOnSettings = Nothing
                ' HasFlag lets a combined search include Settings; the later checks for a single
                ' location use equality instead.
                If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.Settings) Then
                    ' A Settings location has no file or URI, only the flag.
                    mvSearchedLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.Settings, Nothing, Nothing)

                    ' Reads and decrypts sys_License; Nothing or empty means there is no usable
                    ' Settings license.
                    mvPlainText = GetLicenseOnSettings()
                    If Not mvPlainText Is Nothing AndAlso mvPlainText.Length > 0 Then
                        mvLicenseProperties = Nothing
                        ' ParseXML fills mvLicenseProperties through ByRef and returns whether it
                        ' understood the XML.
                        If obj_LicenseProperties.ParseXML(mvPlainText, mvLicenseProperties) Then
                            'License Retrieved
                            mvLicenseOnSettings = New obj_License(Me)
                            mvLicenseOnSettings.SetProperties(mvLicenseProperties)
                            mvLicenseOnSettings.Location = New obj_LicenseLocation(mvSearchedLocation)

                            ' For Settings, ValidateLicenseData also checks the session, so a
                            ' Settings copy lapses a few minutes after its transfer and has to be
                            ' renewed from the removable drive.
                            If Not ValidateLicenseData(mvLicenseOnSettings) Then GoTo SearchOnRemovableDrive

                            'License Validated
                            mvLicenseOnSettings._Validated = True

                            ' Copies the validated clone's message, location, properties and
                            ' Validated flag into this instance.
                            CloneFrom(mvLicenseOnSettings, obj_LicenseLocation.eLicenseLocation.Settings)
                            SaveValidationLog(Me)
                            Exit Do
                        End If

                        _ValidationLog.Add("Failed to parse license")
                    End If
                End If

' Reached when Settings is not searched, holds nothing, fails to parse or fails validation; in
' every case the stored Settings license is wiped, so a rejected or lapsed session cannot be
' reused.
SearchOnRemovableDrive:
                _ValidationLog.Add("Clean Settings")
                My.Settings.sys_License = ""
                My.Settings.Save()

                ' A Settings-only search stops here; CloneFrom turns a Nothing candidate into
                ' 'License not found', and a rejected candidate passes on its rejection message.
                If ivSearchLocation.Location = obj_LicenseLocation.eLicenseLocation.Settings Then
                    CloneFrom(mvLicenseOnSettings, obj_LicenseLocation.eLicenseLocation.Settings)
                    SaveValidationLog(Me)
                    Exit Do
                End If

                'Init license retrieved from RemovableDrive
                mvLicenseOnRemovableDrive = Nothing
                If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.RemovableDrive) Then
                    mvSearchedLocation = Nothing

                    ' The reader fills mvSearchedLocation with the drive file it read, which the
                    ' later checks and rewrites use.
                    mvPlainText = GetLicenseOnRemovableDrive(ivSearchLocation, mvSearchedLocation)
                    If Not mvPlainText Is Nothing AndAlso mvPlainText.Length > 0 Then
                        mvLicenseProperties = Nothing
                        If obj_LicenseProperties.ParseXML(mvPlainText, mvLicenseProperties) Then
                            'License Retrieved
                            mvLicenseOnRemovableDrive = New obj_License(Me)
                            mvLicenseOnRemovableDrive.SetProperties(mvLicenseProperties)
                            mvLicenseOnRemovableDrive.Location = New obj_LicenseLocation(mvSearchedLocation)

                            ' Besides the data checks, the license must belong to the drive it was
                            ' read from; OrElse skips the drive check when the data already
                            ' failed.
                            If Not ValidateLicenseData(mvLicenseOnRemovableDrive) OrElse
                               Not ValidateRemovableDriveID(mvLicenseOnRemovableDrive) Then GoTo SearchOnLocalDrive

                            ' Evaluation and NFR licenses record this run's time as their last
                            ' usage and are rewritten to the drive; ValidateExpirationDate refuses
                            ' any later run whose clock reads earlier than this stored time.
                            If mvLicenseOnRemovableDrive.Properties.Type = obj_LicenseProperties.eLicenseType.Evaluation Or
                               mvLicenseOnRemovableDrive.Properties.Type = obj_LicenseProperties.eLicenseType.Not_For_Resale Then
                                ' _UTCTime is stored rather than the clock at write time, so the
                                ' value equals the instant this run checks against.
                                mvLicenseOnRemovableDrive.Properties.LastUsageDate = _UTCTime
                                _ValidationLog.Add("Update LastUsageDate: " & lib_Math.FormatDate(_UTCTime))
                                ' A failed rewrite drops this license and moves on to the local
                                ' drive.
                                If Not SaveLicenseToFile(mvLicenseOnRemovableDrive, mvLicenseOnRemovableDrive.Location.LocalPath.FullName) Then GoTo SearchOnLocalDrive
                                _ValidationLog.Add("Success to update license file: " & mvLicenseOnRemovableDrive.Location.LocalPath.FullName)
                            End If

                            ' When Settings is part of the search, a clone is stored in Settings
                            ' with a session ending five minutes from now, and the loop restarts
                            ' so that the Settings copy is what gets validated.
                            If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.Settings) Then
                                'Transfer license to Settings (Volume lock is set on validation, product window load)
                                mvLicenseOnSettings = New obj_License(mvLicenseOnRemovableDrive)
                                ' The session end is stamped on the clone only; the file on the
                                ' drive keeps its own values.
                                mvLicenseOnSettings.Properties.SessionExpiration = _UTCTime.AddMinutes(cLicenseOnSettings_MaxMinutes)
                                ' If Settings cannot be written, this license is dropped and the
                                ' local drive is tried.
                                If Not SaveLicenseToSettings(mvLicenseOnSettings) Then GoTo SearchOnLocalDrive
                                _ValidationLog.Add("Success to transfer license to Settings from removable drive. SessionExpiration: " & mvLicenseOnSettings.Properties.SessionExpiration.ToString)

                                ' On the first two passes the loop restarts; on the third, the
                                ' removable drive license is accepted directly.
                                If mvCounter < 3 Then Continue Do
                            End If


                            'License Validated
                            mvLicenseOnRemovableDrive._Validated = True

                            CloneFrom(mvLicenseOnRemovableDrive, obj_LicenseLocation.eLicenseLocation.RemovableDrive)
                            SaveValidationLog(Me)
                            Exit Do
                        End If

                        _ValidationLog.Add("Failed to parse license")
                    End If
                End If

' Reached after the removable drive step failed or was skipped; a search for the removable drive
' alone stops here with that result.
SearchOnLocalDrive:
                If ivSearchLocation.Location = obj_LicenseLocation.eLicenseLocation.RemovableDrive Then
                    CloneFrom(mvLicenseOnRemovableDrive, obj_LicenseLocation.eLicenseLocation.RemovableDrive)
                    SaveValidationLog(Me)
                    Exit Do
                End If

                'Init license retrieved from LocalDrive
                mvLicenseOnLocalDrive = Nothing
                ' A local license must also sit on the volume recorded in it, which
                ' ValidateLocalDriveVolume checks.
                If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.LocalDrive) Then
                    mvSearchedLocation = Nothing

                    mvPlainText = GetLicenseOnLocalDrive(ivSearchLocation, mvSearchedLocation)
                    If Not mvPlainText Is Nothing AndAlso mvPlainText.Length > 0 Then
                        mvLicenseProperties = Nothing
                        If obj_LicenseProperties.ParseXML(mvPlainText, mvLicenseProperties) Then
                            'License Retrieved
                            mvLicenseOnLocalDrive = New obj_License(Me)
                            mvLicenseOnLocalDrive.SetProperties(mvLicenseProperties)
                            mvLicenseOnLocalDrive.Location = New obj_LicenseLocation(mvSearchedLocation)

                            ' ValidateLicenseData refuses any non-evaluation license at
                            ' LocalDrive, then the volume check ties the file to its disk.
                            If Not ValidateLicenseData(mvLicenseOnLocalDrive) OrElse
                               Not ValidateLocalDriveVolume(mvLicenseOnLocalDrive) Then GoTo SearchOnRemote4RemovableDrive

                            'Update LastUsageDate
                            mvLicenseOnLocalDrive.Properties.LastUsageDate = _UTCTime
                            ' Unlike removable drive licenses, a local license gets its last usage
                            ' updated and rewritten whatever its type, though only evaluations
                            ' pass the checks above.
                            _ValidationLog.Add("Update LastUsageDate: " & lib_Math.FormatDate(_UTCTime))
                            ' A failed rewrite drops the local license and moves on to the remote
                            ' lookups.
                            If Not SaveLicenseToFile(mvLicenseOnLocalDrive, mvLicenseOnLocalDrive.Location.LocalPath.FullName) Then GoTo SearchOnRemote4RemovableDrive
                            _ValidationLog.Add("Success to update license file: " & mvLicenseOnLocalDrive.Location.LocalPath.FullName)

                            'License Validated
                            mvLicenseOnLocalDrive._Validated = True

                            CloneFrom(mvLicenseOnLocalDrive, obj_LicenseLocation.eLicenseLocation.LocalDrive)
                            SaveValidationLog(Me)
                            Exit Do
                        End If

                        _ValidationLog.Add("Failed to parse license")
                    End If
                End If

SearchOnRemote4RemovableDrive:
                ' A search for the local drive alone stops here.
                If ivSearchLocation.Location = obj_LicenseLocation.eLicenseLocation.LocalDrive Then
                    CloneFrom(mvLicenseOnLocalDrive, obj_LicenseLocation.eLicenseLocation.LocalDrive)
                    SaveValidationLog(Me)
                    Exit Do
                End If

                'Init license retrieved from Remote4RemovableDrive
                mvLicenseOnRemote4RemovableDrive = Nothing
                mvLicenseOnRemote4LocalDrive = Nothing
                ' Either remote flag starts the clock check first, and both remote lookups then
                ' rely on its outcome.
                If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive) Or ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive) Then
                    'Validate local time, otherwise we can get a newer version of the license and local clock manipulation enables evaluation license reutilization
                    Dim mvErrorMessage As String = Nothing
                    ' Each outcome other than Success ends the run with its own message; Error and
                    ' Unset show the exception text that ValidateLocalClock captured.
                    Select Case ValidateLocalClock(mvErrorMessage)
                        Case eNTPQuery.Failed
                            ' Failed means no server time was obtained.
                            _LicenseInfo = _Dictionary.Get("Unable to validate local clock")

                            SaveValidationLog(Me)
                            Exit Do

                        Case eNTPQuery.ClockMistach
                            _LicenseInfo = _Dictionary.Get("Invalid system clock")

                            SaveValidationLog(Me)
                            Exit Do

                        Case eNTPQuery.Error, eNTPQuery.Unset
                            _LicenseInfo = mvErrorMessage

                            SaveValidationLog(Me)
                            Exit Do
                    End Select

                    'Try to retrieve the license from a valid remote server
                    mvLicenseOnRemote4RemovableDrive = Nothing
                    If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive) Then
                        mvSearchedLocation = Nothing

                        ' This reader needs admin rights, and the text it returns is plain XML
                        ' rather than encrypted like the local files.
                        mvPlainText = GetLicenseOnRemote4RemovableDrive(ivSearchLocation, mvSearchedLocation)
                        If Not mvPlainText Is Nothing AndAlso mvPlainText.Length > 0 Then
                            mvLicenseProperties = Nothing
                            If obj_LicenseProperties.ParseXML(mvPlainText, mvLicenseProperties) Then
                                'License Retrieved
                                mvLicenseOnRemote4RemovableDrive = New obj_License(Me)
                                mvLicenseOnRemote4RemovableDrive.SetProperties(mvLicenseProperties)
                                mvLicenseOnRemote4RemovableDrive.Location = New obj_LicenseLocation(mvSearchedLocation)

                                ' When removable drives are searched, the downloaded license is
                                ' written to the drive and read back on the next pass instead of
                                ' being used directly, so it goes through the drive ID check like
                                ' any removable drive license.
                                If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.RemovableDrive) Then
                                    'Create a removable drive license based on the remote4rd license retrieved
                                    If mvLicenseOnRemote4RemovableDrive.Location.LocalPath.Exists Then My.Computer.FileSystem.DeleteFile(mvLicenseOnRemote4RemovableDrive.Location.LocalPath.FullName)
                                    ' Commercial licenses are saved unchanged; other types are
                                    ' trimmed to the removable drive limit so that
                                    ' ValidateExpirationDate accepts them there. Example: an
                                    ' expiration 200 days ahead becomes 90 days ahead.
                                    If mvLicenseOnRemote4RemovableDrive.Properties.Type <> obj_LicenseProperties.eLicenseType.Commercial Then
                                        If DateDiff(DateInterval.Day, _UTCTime, mvLicenseOnRemote4RemovableDrive.Properties.ExpirationDate) > cLicenseOnRemovableDrive_MaxDays Then
                                            mvLicenseOnRemote4RemovableDrive.Properties.ExpirationDate = _UTCTime.AddDays(cLicenseOnRemovableDrive_MaxDays)
                                            _ValidationLog.Add("Update ExpirationDate: " & mvLicenseOnRemote4RemovableDrive.Properties.ExpirationDate.ToString)
                                        End If

                                        ' Also stamped with this run's time, so the new file
                                        ' passes the last-usage check on the next pass.
                                        mvLicenseOnRemote4RemovableDrive.Properties.LastUsageDate = _UTCTime
                                        _ValidationLog.Add("Update LastUsageDate: " & lib_Math.FormatDate(_UTCTime))
                                    End If
                                    ' If the drive cannot be written, the remote lookup for the
                                    ' local drive is tried next.
                                    If Not SaveLicenseToFile(mvLicenseOnRemote4RemovableDrive, mvLicenseOnRemote4RemovableDrive.Location.LocalPath.FullName) Then GoTo SearchOnRemote4LocalDrive
                                    _ValidationLog.Add("Success to transfer license to removable drive from remote")

                                    ' Restarts so the new drive file is read on the next pass; on
                                    ' the third pass the in-memory license is validated below.
                                    If mvCounter < 3 Then Continue Do
                                End If


                                ' Reached without the removable drive flag or on the third pass;
                                ' the location stays Remote4RemovableDrive, so the 365-day limit
                                ' applies.
                                If Not ValidateLicenseData(mvLicenseOnRemote4RemovableDrive) Then GoTo SearchOnRemote4LocalDrive

                                'License Validated
                                mvLicenseOnRemote4RemovableDrive._Validated = True

                                CloneFrom(mvLicenseOnRemote4RemovableDrive, obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive)
                                SaveValidationLog(Me)
                                Exit Do
                            End If

                            _ValidationLog.Add("Failed to parse license")
                        End If
                    End If

SearchOnRemote4LocalDrive:
                    ' A search for this remote source alone stops here.
                    If ivSearchLocation.Location = obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive Then
                        CloneFrom(mvLicenseOnRemote4RemovableDrive, obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive)
                        SaveValidationLog(Me)
                        Exit Do
                    End If

                    'Try to retrieve the license from a valid remote server
                    mvLicenseOnRemote4LocalDrive = Nothing
                    If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive) Then
                        mvSearchedLocation = Nothing

                        ' Also returns the raw download result, which decides the message when
                        ' nothing is found.
                        mvPlainText = GetLicenseOnRemote4LocalDrive(ivSearchLocation, mvSearchedLocation, mvDownloadResult)
                        If Not mvPlainText Is Nothing AndAlso mvPlainText.Length > 0 Then
                            mvLicenseProperties = Nothing
                            If obj_LicenseProperties.ParseXML(mvPlainText, mvLicenseProperties) Then
                                'License Retrieved
                                mvLicenseOnRemote4LocalDrive = New obj_License(Me)
                                mvLicenseOnRemote4LocalDrive.SetProperties(mvLicenseProperties)
                                mvLicenseOnRemote4LocalDrive.Location = New obj_LicenseLocation(mvSearchedLocation)

                                ' When LocalDrive is searched, the downloaded license is written
                                ' into the application data folder and read back on the next pass,
                                ' where the local drive checks apply.
                                If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.LocalDrive) Then
                                    'Create a Local drive license based on the remote4ld license retrieved
                                    If mvLicenseOnRemote4LocalDrive.Location.LocalPath.Exists Then My.Computer.FileSystem.DeleteFile(mvLicenseOnRemote4LocalDrive.Location.LocalPath.FullName)
                                    mvLicenseOnRemote4LocalDrive.Properties.LastUsageDate = _UTCTime
                                    _ValidationLog.Add("Update LastUsageDate: " & lib_Math.FormatDate(_UTCTime))
                                    ' A failed write skips straight to the result evaluation.
                                    If Not SaveLicenseToFile(mvLicenseOnRemote4LocalDrive, mvLicenseOnRemote4LocalDrive.Location.LocalPath.FullName) Then GoTo EvaluateResult
                                    _ValidationLog.Add("Success to transfer license to local drive from remote")

                                    ' Restarts to read the written file; on the third pass the
                                    ' in-memory license is validated directly.
                                    If mvCounter < 3 Then Continue Do
                                End If

                                ' The license keeps the location the reader gave it, and that
                                ' location picks its day limit in ValidateExpirationDate.
                                If Not ValidateLicenseData(mvLicenseOnRemote4LocalDrive) Then GoTo EvaluateResult

                                'License Validated
                                mvLicenseOnRemote4LocalDrive._Validated = True

                                CloneFrom(mvLicenseOnRemote4LocalDrive, obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive)
                                SaveValidationLog(Me)
                                Exit Do
                            End If

                            _ValidationLog.Add("Failed to parse license")
                        End If
                    End If

EvaluateResult:
                    ' A search for this remote source alone stops here, with its candidate or
                    ' 'License not found'.
                    If ivSearchLocation.Location = obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive Then
                        CloneFrom(mvLicenseOnRemote4LocalDrive, obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive)
                        SaveValidationLog(Me)
                        Exit Do
                    End If
                End If

                'if valid license is on the removable drive, it will be used, even if there are other licenses on Settings or LocalDisk
                If Not mvLicenseOnRemovableDrive Is Nothing Then
                    ' Reached only in a combined search where nothing was accepted: the
                    ' highest-priority candidate that was found but not accepted is copied in, so
                    ' its rejection message becomes LicenseInfo and Validated stays False.
                    _ValidationLog.Add("Active license selected is RemovableDrive")
                    CloneFrom(mvLicenseOnRemovableDrive, obj_LicenseLocation.eLicenseLocation.RemovableDrive)

                ElseIf Not mvLicenseOnLocalDrive Is Nothing Then
                    _ValidationLog.Add("Active license selected is LocalDrive")
                    CloneFrom(mvLicenseOnLocalDrive, obj_LicenseLocation.eLicenseLocation.LocalDrive)

                ElseIf Not mvLicenseOnRemote4RemovableDrive Is Nothing Then
                    _ValidationLog.Add("Active license selected is Remote4RemovableDrive")
                    CloneFrom(mvLicenseOnRemote4RemovableDrive, obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive)

                Else
                    ' With no local or removable candidate, the remote candidate is copied if
                    ' there is one, and the download result then decides the message.
                    If Not mvLicenseOnRemote4LocalDrive Is Nothing Then
                        _ValidationLog.Add("Active license selected is Remote4LocalDrive")
                        CloneFrom(mvLicenseOnRemote4LocalDrive, obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive)
                    End If

                    'Update LicenseType change _Validated to false, by doing this sequence, we preserve the most possible recent version of the license
                    If mvDownloadResult = lib_Web.eDownloadResult.FileNotFound Then
                        ' Only a definite FileNotFound for this volume allows an evaluation; any
                        ' other failure reports that validation was not possible.
                        _ValidationLog.Add("Remote local disk evaluation license not found")

                        _LicenseInfo = _Dictionary.Get("License not found")
                        _AcceptEvaluation = True

                    ElseIf mvDownloadResult = lib_Web.eDownloadResult.Success Then
                        _ValidationLog.Add("Remote local disk evaluation license found")

                    Else
                        _ValidationLog.Add("OnRemote4LocalDrive license download result: " & mvDownloadResult.ToString)
                        _LicenseInfo = _Dictionary.Get("Unable to validate")
                    End If
                End If

                'Write the report or display error
                SaveValidationLog(Me)

            Catch ex As Exception
                ' An unexpected exception ends the run with its message and stack trace as
                ' LicenseInfo; no log file is written on this path.
                _LicenseInfo = ex.Message & ex.StackTrace
                _Validated = False
            End Try
            ' Ends the pass; only a Continue Do above starts another one.
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Convenience overload: a location with only flags set, and no file or URI, makes each reader
    ''' search its default places.
    ''' </summary>
    Public Sub ValidateLicense(ivLocation As obj_LicenseLocation.eLicenseLocation)
        Dim mvSearchLocation As obj_LicenseLocation = New obj_LicenseLocation(ivLocation, Nothing, Nothing)
        ValidateLicense(mvSearchLocation)
    End Sub

    ''' <summary>
    ''' True when app info is present and valid and a dictionary is set; instances built from bad
    ''' input fail this because the constructors clear _AppInfo.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _AppInfo Is Nothing OrElse Not _AppInfo.IsValid Then GoTo ExitError
            If _Dictionary Is Nothing Then GoTo ExitError

            Return True
        Catch ex As Exception

        End Try

ExitError:
        Return False
    End Function
#End Region

#Region "public get"
    ''' <summary>
    ''' Builds a display serial from the license's volume info and hardware serial, joined by a dash
    ''' and uppercased, then scrambled by SerialEncode. With only a hardware serial the text starts
    ''' with the dash, and with neither the result is Nothing. Example: 'AB12' and '9F' give
    ''' 'AB12-9F', returned as 'f067-e4'.
    ''' </summary>
    Public Function SerialNumber() As String
        Try
            Dim mvPlainSN As String = ""

            If _Properties.VolumeInfo IsNot Nothing AndAlso _Properties.VolumeInfo.Length > 0 Then
                mvPlainSN = _Properties.VolumeInfo.ToUpper
            End If

            If _Properties.SerialNumber IsNot Nothing AndAlso _Properties.SerialNumber.Length > 0 Then
                mvPlainSN &= "-" & _Properties.SerialNumber.ToUpper
            End If

            If String.IsNullOrWhiteSpace(mvPlainSN) Then Return Nothing

            Return SerialEncode(mvPlainSN)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds an XML-like text describing the app and the license, including the encoded serial;
    ''' values are joined as plain text, and any exception returns its message instead.
    ''' </summary>
    Public Function AppAndLicenseData() As String
        Try
            Dim mvResult = "<App>" & Environment.NewLine
            mvResult &= " <ProductName>" & _AppInfo.AssemblyInfo.ProductName & "</ProductName>" & Environment.NewLine
            mvResult &= " <Version>" & _AppInfo.AssemblyInfo.Version.Major.ToString & "</Version>" & Environment.NewLine
            mvResult &= " <Type>" & _AppInfo.Type.ToString & "</Type>" & Environment.NewLine
            mvResult &= "</App>" & Environment.NewLine

            mvResult &= "<License>" & Environment.NewLine
            mvResult &= " <Company>" & _Properties.Company & "</Company>" & Environment.NewLine
            mvResult &= " <Type>" & _Properties.Type.ToString & "</Type>" & Environment.NewLine
            mvResult &= " <SerialNumber>" & SerialNumber() & "</SerialNumber>" & Environment.NewLine
            mvResult &= "</License>" & Environment.NewLine

            Return mvResult
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
#End Region

#Region "support"
    ''' <summary>
    ''' Entry point guarded by a failure counter saved in Settings. A correct pair opens the license
    ''' tools form as a modal dialog, and a wrong pair increments the counter and saves it. After
    ''' three failures, every attempt except the unlock only shows the lock message.
    ''' </summary>
    Public Sub AdministratorTools(ivUser As String, ivPassword As String)
        Try
            ' Runs before the lock check, so this pair clears a lockout and then opens the tools
            ' below.
            If ivUser = "sa" And ivPassword = "<ADMIN_PASSWORD>" Then
                My.Settings.sys_LoginErrorCounter = 0
                My.Settings.Save()

                MessageBox.Show(_Dictionary.Get("Unlock access"), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Three or more saved failures block further attempts, correct 'admin' ones included,
            ' until the unlock above.
            If My.Settings.sys_LoginErrorCounter >= 3 Then
                MessageBox.Show(_Dictionary.Get("The access is locked"), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If (ivUser = "admin" And ivPassword = "<ADMIN_PASSWORD>") Or
               (ivUser = "sa" And ivPassword = "<ADMIN_PASSWORD>") Then
                My.Settings.sys_LoginErrorCounter = 0
                My.Settings.Save()

                'Open licensetools
                Dim mvToolsForm As New wf_LicenseTools(_AppInfo, _Dictionary)
                ' ShowDialog blocks until the form closes; the form is disposed afterwards because
                ' a form shown modally is not disposed when it closes.
                mvToolsForm.ShowDialog()
                mvToolsForm.Dispose()
            Else
                ' The counter survives restarts because it is saved in Settings.
                Dim mvCounter = My.Settings.sys_LoginErrorCounter
                mvCounter += 1
                My.Settings.sys_LoginErrorCounter = mvCounter
                My.Settings.Save()

                MessageBox.Show(_Dictionary.Get("Invalid access"), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

#End Region

#Region "private"
    ''' <summary>
    ''' Resets every field to an empty starting state, and On Error Resume Next lets the remaining
    ''' assignments run if one fails; both constructors then set _AppInfo and _Dictionary
    ''' themselves.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next

        'Init
        _ValidationLog = New List(Of String)

        _Dictionary = Nothing
        _Location = New obj_LicenseLocation
        _IsLocalClockValid = False
        _AcceptEvaluation = False
        _Validated = False
        _LicenseInfo = ""

        _AppInfo = Nothing
        _Properties = New obj_LicenseProperties
    End Sub

    ''' <summary>
    ''' Returns the decrypted Settings text, or Nothing when sys_License is empty or cannot be
    ''' decrypted; on success it also sets this instance's _Location to Settings.
    ''' </summary>
    Private Function GetLicenseOnSettings() As String
        Dim mvLog As String = ""
        _ValidationLog.Add(mvLog & "> GetLicenseOnSettings")

        mvLog &= Space(2)
        Try
            'License in Settings
            If Not My.Settings.sys_License Is Nothing AndAlso My.Settings.sys_License.Count > 0 Then
                Dim mvEncoded = My.Settings.sys_License
                Dim mvPlainText = TryDecode(mvEncoded)
                If Not mvPlainText Is Nothing AndAlso mvPlainText.Count > 0 Then
                    _ValidationLog.Add(mvLog & "My.Settings license found")

                    _Location = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.Settings, Nothing, Nothing)
                    Return mvPlainText
                End If
            End If

            _ValidationLog.Add(mvLog & "Not found")
            Return Nothing
        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception: " & ex.Message)
        End Try

ExitOnError:
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the local license file and returns its decrypted text, setting iovResultLocation to a
    ''' LocalDrive location with that file. Without a usable path it looks for
    ''' '&lt;ProductName&gt;.lic' in the application data folder; with one, it reads only that file.
    ''' Empty, unreadable or undecryptable content gives Nothing.
    ''' </summary>
    Private Function GetLicenseOnLocalDrive(ivSearchLocation As obj_LicenseLocation, ByRef iovResultLocation As obj_LicenseLocation) As String
        Dim mvLog As String = ""
        _ValidationLog.Add(mvLog & "> GetLicenseOnLocalDrive")

        ' Cleared first, so callers get Nothing whenever no file was accepted.
        iovResultLocation = Nothing

        mvLog &= Space(2)
        Try
            'License in local Drive
            Dim mvEncoded As String = Nothing
            Dim mvErrInfo As String
            If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.LocalDrive) Then
                ' A missing path and a path to a file that does not exist both fall back to the
                ' default search.
                If ivSearchLocation.LocalPath Is Nothing OrElse Not ivSearchLocation.LocalPath.Exists Then
                    If _AppInfo.AppData.Exists Then
                        'We going to drill down and stop on the first file found data
                        For Each mvFileInfo In _AppInfo.AppData.EnumerateFiles(_AppInfo.AssemblyInfo.ProductName & ".lic")
                            _ValidationLog.Add(mvLog & "Local drive license file found at: " & mvFileInfo.FullName)

                            'Read data from a drive: Local Disk, removable or not, doesn't matters on this stage
                            mvErrInfo = Nothing
                            mvEncoded = lib_IO.ReadTextFile(mvFileInfo.FullName, mvErrInfo)
                            ' ReadTextFile reports failure through mvErrInfo; content is used only
                            ' when no error was reported and the text is not empty.
                            If mvErrInfo Is Nothing Then
                                If Not mvEncoded Is Nothing AndAlso mvEncoded.Length > 0 Then
                                    iovResultLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.LocalDrive, mvFileInfo, Nothing)
                                    Exit For
                                End If
                            Else
                                _ValidationLog.Add(mvLog & "Local drive license file error: " & mvErrInfo)
                            End If
                        Next
                    Else
                        _ValidationLog.Add(mvLog & _AppInfo.AppData.FullName & " not found")
                    End If
                Else
                    'We going to search only on a especific directory
                    Dim mvFileInfo As New FileInfo(ivSearchLocation.LocalPath.FullName)
                    If mvFileInfo.Exists Then
                        _ValidationLog.Add(mvLog & "Local drive license file found at: " & mvFileInfo.FullName)

                        'Read data from a drive: Local Disk, removable or not, doesn't matters on this stage
                        mvErrInfo = Nothing
                        mvEncoded = lib_IO.ReadTextFile(mvFileInfo.FullName, mvErrInfo)
                        If mvErrInfo Is Nothing Then
                            If Not mvEncoded Is Nothing AndAlso mvEncoded.Length > 0 Then
                                iovResultLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.LocalDrive, mvFileInfo, Nothing)
                            End If
                        Else
                            _ValidationLog.Add(mvLog & "Local drive license file error: " & mvErrInfo)
                        End If
                    Else
                        _ValidationLog.Add(mvLog & "Local drive license file not found: " & mvFileInfo.FullName)
                    End If
                End If

                'Check if we retrieve data
                If String.IsNullOrWhiteSpace(mvEncoded) Then
                    ' Reached when no file gave text; Nothing is returned.
                    _ValidationLog.Add(mvLog & "Not found")
                    GoTo ExitOnError
                End If

                'Data retrieved, try decode
                Dim mvPlainText = TryDecode(mvEncoded)
                ' A decryption failure is treated like a missing license; the file is left on
                ' disk.
                If String.IsNullOrWhiteSpace(mvPlainText) Then
                    _ValidationLog.Add(mvLog & "Local drive license failed to decode")
                    GoTo ExitOnError
                End If

                Return mvPlainText
            End If

        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception: " & ex.Message)
        End Try

ExitOnError:
        Return Nothing
    End Function

    ''' <summary>
    ''' Works like the local drive reader, but over removable drives: each drive is probed in list
    ''' order for the lowercased '&lt;ProductName&gt;.lic', and the first non-empty readable file
    ''' wins. A given path is read on its own, and its location keeps the caller's FileInfo.
    ''' </summary>
    Private Function GetLicenseOnRemovableDrive(ivSearchLocation As obj_LicenseLocation, ByRef iovResultLocation As obj_LicenseLocation) As String
        Dim mvLog As String = ""
        _ValidationLog.Add(mvLog & "> GetLicenseOnRemovableDrive")

        iovResultLocation = Nothing

        mvLog &= Space(2)
        Try
            'License in removable Drive
            Dim mvEncoded As String = Nothing
            Dim mvErrInfo As String
            If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.RemovableDrive) Then
                If ivSearchLocation.LocalPath Is Nothing OrElse Not ivSearchLocation.LocalPath.Exists Then
                    'We going to drill down and stop on the first file found
                    If _RemovableDrives Is Nothing Then _RemovableDrives = lib_DiskInfo.ListRemovableDrives
                    If Not _RemovableDrives Is Nothing AndAlso _RemovableDrives.Count > 0 Then
                        Dim mvFileInfo As FileInfo
                        For i = 0 To _RemovableDrives.Count - 1
                            mvFileInfo = New FileInfo(_RemovableDrives(i).DriveLetter & _AppInfo.AssemblyInfo.ProductName.ToLower & ".lic")
                            If mvFileInfo.Exists Then
                                _ValidationLog.Add(mvLog & "Removable drive license file found at: " & _RemovableDrives(i).DriveLetter)

                                'Read data from a drive: Local Disk, removable or not, doesn't matters on this stage
                                mvErrInfo = Nothing
                                mvEncoded = lib_IO.ReadTextFile(mvFileInfo.FullName, mvErrInfo)
                                If mvErrInfo Is Nothing Then
                                    If Not mvEncoded Is Nothing AndAlso mvEncoded.Length > 0 Then
                                        iovResultLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.RemovableDrive, mvFileInfo, Nothing)
                                        Exit For
                                    End If
                                Else
                                    _ValidationLog.Add(mvLog & "Removable drive license file error: " & mvErrInfo)
                                End If
                            End If
                        Next
                    End If
                Else
                    'We going to search only on a especific directory
                    Dim mvFileInfo As New FileInfo(ivSearchLocation.LocalPath.FullName)
                    If mvFileInfo.Exists Then
                        _ValidationLog.Add(mvLog & "Removable drive license file found at: " & mvFileInfo.FullName)

                        mvErrInfo = Nothing
                        mvEncoded = lib_IO.ReadTextFile(mvFileInfo.FullName, mvErrInfo)
                        If mvErrInfo Is Nothing Then
                            If Not mvEncoded Is Nothing AndAlso mvEncoded.Length > 0 Then
                                iovResultLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.RemovableDrive, ivSearchLocation.LocalPath, Nothing)
                            End If
                        Else
                            _ValidationLog.Add(mvLog & "Removable drive license file error: " & mvErrInfo)
                        End If
                    Else
                        _ValidationLog.Add(mvLog & "Removable drive license file not found: " & mvFileInfo.FullName)
                    End If

                End If

                'Check if we retrieve data
                If String.IsNullOrWhiteSpace(mvEncoded) Then
                    _ValidationLog.Add(mvLog & "Not found")
                    GoTo ExitOnError
                End If

                'Data retrieved, try decode
                Dim mvPlainText = TryDecode(mvEncoded)
                If String.IsNullOrWhiteSpace(mvPlainText) Then
                    _ValidationLog.Add(mvLog & "Removable drive license failed to decode")
                    GoTo ExitOnError
                End If

                Return mvPlainText
            End If

        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception: " & ex.Message)
        End Try

ExitOnError:
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the remote server for a license named after each removable drive's hardware serial and
    ''' returns its text, which is plain XML checked only by its opening tag. Admin rights are
    ''' checked first, and without them the reader logs that they are required and returns Nothing.
    ''' The result location points to '&lt;ProductName&gt;.lic' on that drive, where ValidateLicense
    ''' may write the license, together with the remote URI.
    ''' </summary>
    Private Function GetLicenseOnRemote4RemovableDrive(ivSearchLocation As obj_LicenseLocation, ByRef iovResultLocation As obj_LicenseLocation) As String
        Dim mvLog As String = ""
        _ValidationLog.Add(mvLog & "> GetLicenseOnRemote4RemovableDrive")

        iovResultLocation = Nothing

        ' Downloads go to the user's temp folder; GetTempPath ends with a separator, so file names
        ' are appended directly.
        Dim mvTempDir As New IO.DirectoryInfo(System.IO.Path.GetTempPath())

        mvLog &= Space(2)
        Try
            'License on remote server
            Dim mvPlainText As String = Nothing
            Dim mvErrInfo As String
            Dim mvRemoteURI As String
            Dim mvTempFile As IO.FileInfo
            If Not lib_Users.IsAdmin Then
                _ValidationLog.Add(mvLog & "Failed to list hardware serial numbers: Admin privileges required")

                GoTo ExitOnError
            End If

            If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive) Then
                'We going to drill down and stop on the first license found on remote server
                If ivSearchLocation.RemotePath Is Nothing Then
                    'We going to drill down and stop on the first file found
                    If _RemovableDrives Is Nothing Then _RemovableDrives = lib_DiskInfo.ListRemovableDrives
                    If Not _RemovableDrives Is Nothing AndAlso _RemovableDrives.Count > 0 Then
                        For i = 0 To _RemovableDrives.Count - 1
                            _ValidationLog.Add(mvLog & "Removable drive found at drive: " & _RemovableDrives(i).DriveLetter)

                            ' Drives without a readable serial number are logged and skipped.
                            If _RemovableDrives(i).SerialNumber IsNot Nothing AndAlso _RemovableDrives(i).SerialNumber.Length > 0 Then
                                'Delete Temp file
                                mvTempFile = New IO.FileInfo(mvTempDir.FullName & _RemovableDrives(i).SerialNumber & ".xml")
                                ' A leftover temp file with the same name is removed first, so any
                                ' file found after the download comes from this download.
                                If mvTempFile.Exists Then My.Computer.FileSystem.DeleteFile(mvTempFile.FullName)

                                _ValidationLog.Add(mvLog & "Query remote server for license with serial number: " & _RemovableDrives(i).SerialNumber)
                                ' The URI is the app's remote licenses prefix plus '<serial>.xml',
                                ' all lowercased; the download is then read from the temp folder
                                ' under the serial-based name.
                                mvRemoteURI = (_AppInfo.RemoteVersionLicenses() & _RemovableDrives(i).SerialNumber & ".xml").ToLower
                                ' Only a Success result from DownloadFile leads to reading the
                                ' file.
                                If lib_Web.DownloadFile(mvRemoteURI, mvTempDir, New IO.DirectoryInfo(_AppInfo.AppData.FullName & "\Telemetry"), _Dictionary) = lib_Web.eDownloadResult.Success Then
                                    _ValidationLog.Add(mvLog & "Success to download remote license")

                                    'Read data from temp file
                                    mvErrInfo = Nothing
                                    mvPlainText = lib_IO.ReadTextFile(mvTempFile.FullName, mvErrInfo)

                                    'Delete Temp file
                                    mvTempFile = New IO.FileInfo(mvTempFile.FullName)
                                    If mvTempFile.Exists Then My.Computer.FileSystem.DeleteFile(mvTempFile.FullName)

                                    ' A server that answers with an error page still produces a
                                    ' file, so content that does not start with the license XML
                                    ' root tag is thrown away and the next drive is tried.
                                    If Not mvPlainText.StartsWith("<obj_LicenseProperties>") Then
                                        'Server recusing the request returning Not Found/Forbidden/Server Error/etc
                                        mvPlainText = Nothing
                                        _ValidationLog.Add(mvLog & "Server recused request (ip from robot/vpn/etc.)")

                                    Else
                                        If mvErrInfo Is Nothing Then
                                            ' The file that ValidateLicense will later write on
                                            ' the drive; nothing is written here.
                                            mvTempFile = New IO.FileInfo(_RemovableDrives(i).DriveLetter & _AppInfo.AssemblyInfo.ProductName & ".lic")


                                            iovResultLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive, mvTempFile, New Uri(mvRemoteURI))

                                            ' The first drive with a valid answer wins.
                                            Exit For
                                        Else
                                            _ValidationLog.Add(mvLog & "Remote license file error: " & mvErrInfo)
                                        End If
                                    End If
                                Else
                                    _ValidationLog.Add(mvLog & "Failed to download license with serial number:" & _RemovableDrives(i).SerialNumber)
                                End If
                            Else
                                _ValidationLog.Add(mvLog & "Failed to get removable drive serial number:" & _RemovableDrives(i).DriveLetter)
                            End If
                        Next
                    End If
                Else
                    'We going to search only on a especific directory
                    mvTempFile = New IO.FileInfo(mvTempDir.FullName & ivSearchLocation.RemotePath.Segments(ivSearchLocation.RemotePath.Segments.Length - 1))

                    'Delete Temp file
                    If mvTempFile.Exists Then My.Computer.FileSystem.DeleteFile(mvTempFile.FullName)


                    ' With an explicit URI, the temp file is named after the URI's last path
                    ' segment, and the result location has no local file.
                    _ValidationLog.Add(mvLog & "Download remote license: " & ivSearchLocation.RemotePath.AbsoluteUri)
                    If lib_Web.DownloadFile(ivSearchLocation.RemotePath.AbsoluteUri, mvTempDir, New IO.DirectoryInfo(_AppInfo.AppData.FullName & "\Telemetry"), _Dictionary) = lib_Web.eDownloadResult.Success Then

                        _ValidationLog.Add(mvLog & "Success to download remote license")

                        'Read data from temp file
                        mvErrInfo = Nothing
                        mvPlainText = lib_IO.ReadTextFile(mvTempFile.FullName, mvErrInfo)

                        'Delete Temp file
                        mvTempFile = New IO.FileInfo(mvTempFile.FullName)
                        If mvTempFile.Exists Then My.Computer.FileSystem.DeleteFile(mvTempFile.FullName)

                        If Not mvPlainText.StartsWith("<obj_LicenseProperties>") Then
                            'Server recusing the request returning Not Found/Forbidden/Server Error/etc
                            mvPlainText = Nothing
                            _ValidationLog.Add(mvLog & "Server recused request (ip from robot/vpn/etc.)")

                        ElseIf mvErrInfo Is Nothing Then
                            iovResultLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive, Nothing, ivSearchLocation.RemotePath)
                        Else
                            _ValidationLog.Add(mvLog & "Remote license file error: " & mvErrInfo)
                        End If
                    Else
                        _ValidationLog.Add(mvLog & "Failed to download remote license:" & ivSearchLocation.RemotePath.AbsoluteUri)
                    End If
                End If

                'Check if we retrieve data
                If String.IsNullOrWhiteSpace(mvPlainText) Then
                    _ValidationLog.Add(mvLog & "Not found")

                    GoTo ExitOnError
                Else
                    Return mvPlainText
                End If
            Else
                ' Without the Remote4RemovableDrive flag nothing is looked up.
                Return Nothing
            End If


        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception: " & ex.Message)
        End Try

ExitOnError:
        Return Nothing
    End Function

    ''' <summary>
    ''' Remote lookup keyed by the volume info of the drive that holds the application data folder.
    ''' iovDownloadResult carries the raw download outcome back to ValidateLicense, turned into
    ''' Error when the answer is not license XML, and that outcome decides whether an evaluation may
    ''' be offered.
    ''' </summary>
    Private Function GetLicenseOnRemote4LocalDrive(ivSearchLocation As obj_LicenseLocation, ByRef iovResultLocation As obj_LicenseLocation, ByRef iovDownloadResult As lib_Web.eDownloadResult) As String
        Dim mvLog As String = ""
        _ValidationLog.Add(mvLog & "> GetLicenseOnRemote4LocalDrive")

        iovResultLocation = Nothing
        iovDownloadResult = lib_Web.eDownloadResult.Unset

        Dim mvTempDir As New IO.DirectoryInfo(System.IO.Path.GetTempPath())

        mvLog &= Space(2)
        Try
            'License on remote server
            Dim mvPlainText As String = Nothing
            Dim mvErrInfo As String
            Dim mvRemoteURI As String
            Dim mvTempFile As IO.FileInfo
            If ivSearchLocation.Location.HasFlag(obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive) Then
                'We going to drill down and stop on the first file found in local drive
                If ivSearchLocation.RemotePath Is Nothing Then
                    'We need only 2 information to find the file: Assembly name and VolumeInfo
                    Dim mvAppDataDir As New IO.DirectoryInfo(_AppInfo.AppData.FullName)
                    ' The drive is looked up from the root of the application data folder.
                    Dim mvDriveInfo As obj_DiskInfo = lib_DiskInfo.DriveInfo(mvAppDataDir.Root)
                    ' Without drive info or volume info nothing is downloaded.
                    If Not mvDriveInfo Is Nothing AndAlso mvDriveInfo.VolumeInfo.Length > 0 Then
                        'Delete Temp file
                        mvTempFile = New IO.FileInfo(mvTempDir.FullName & mvDriveInfo.VolumeInfo & ".xml")
                        If mvTempFile.Exists Then My.Computer.FileSystem.DeleteFile(mvTempFile.FullName)

                        ' Same naming scheme as the removable drive lookup, but with '<volume
                        ' info>.xml'.
                        mvRemoteURI = (_AppInfo.RemoteVersionLicenses() & mvDriveInfo.VolumeInfo & ".xml").ToLower

                        _ValidationLog.Add(mvLog & "Download remote license: " & mvRemoteURI)
                        iovDownloadResult = lib_Web.DownloadFile(mvRemoteURI, mvTempDir, New IO.DirectoryInfo(_AppInfo.AppData.FullName & "\Telemetry"), _Dictionary)
                        If iovDownloadResult = lib_Web.eDownloadResult.Success Then

                            _ValidationLog.Add(mvLog & "Success to download remote license")

                            'Read data from temp file
                            mvErrInfo = Nothing
                            mvPlainText = lib_IO.ReadTextFile(mvTempFile.FullName, mvErrInfo)

                            'Delete Temp file
                            mvTempFile = New IO.FileInfo(mvTempFile.FullName)
                            If mvTempFile.Exists Then My.Computer.FileSystem.DeleteFile(mvTempFile.FullName)

                            ' As in the removable drive lookup, non-license content is thrown
                            ' away; here it is also recorded as Error, so ValidateLicense reports
                            ' 'Unable to validate' instead of offering an evaluation.
                            If Not mvPlainText.StartsWith("<obj_LicenseProperties>") Then
                                'Server recusing the request returning Not Found/Forbidden/Server Error/etc
                                mvPlainText = Nothing
                                iovDownloadResult = lib_Web.eDownloadResult.Error
                                _ValidationLog.Add(mvLog & "Server recused request (ip from robot/vpn/etc.)")

                            ElseIf mvErrInfo Is Nothing Then
                                ' Target for ValidateLicense's later write: '<ProductName>.lic' in
                                ' the application data folder.
                                mvTempFile = New IO.FileInfo(mvAppDataDir.FullName & "\" & _AppInfo.AssemblyInfo.ProductName & ".lic")
                                iovResultLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive, mvTempFile, New Uri(mvRemoteURI))
                            Else
                                _ValidationLog.Add(mvLog & "Remote license file error: " & mvErrInfo)
                            End If
                        Else
                            _ValidationLog.Add(mvLog & "Failed to download license with volume info:" & mvDriveInfo.VolumeInfo)
                        End If
                    Else
                        _ValidationLog.Add(mvLog & "Failed to get local drive volume info:" & mvDriveInfo.VolumeInfo)
                    End If
                Else
                    'We going to search only on a especific directory
                    mvTempFile = New IO.FileInfo(mvTempDir.FullName & ivSearchLocation.RemotePath.Segments(ivSearchLocation.RemotePath.Segments.Length - 1))

                    'Delete Temp file
                    If mvTempFile.Exists Then My.Computer.FileSystem.DeleteFile(mvTempFile.FullName)


                    _ValidationLog.Add(mvLog & "Download remote license: " & ivSearchLocation.RemotePath.AbsoluteUri)
                    ' On this explicit-URI path the download outcome is not stored in
                    ' iovDownloadResult, which stays Unset unless the content is rejected.
                    If lib_Web.DownloadFile(ivSearchLocation.RemotePath.AbsoluteUri, mvTempDir, New IO.DirectoryInfo(_AppInfo.AppData.FullName & "\Telemetry"), _Dictionary) = lib_Web.eDownloadResult.Success Then

                        _ValidationLog.Add(mvLog & "Success to download remote license")

                        'Read data from temp file
                        mvErrInfo = Nothing
                        mvPlainText = lib_IO.ReadTextFile(mvTempFile.FullName, mvErrInfo)

                        'Delete Temp file
                        mvTempFile = New IO.FileInfo(mvTempFile.FullName)
                        If mvTempFile.Exists Then My.Computer.FileSystem.DeleteFile(mvTempFile.FullName)

                        If Not mvPlainText.StartsWith("<obj_LicenseProperties>") Then
                            'Server recusing the request returning Not Found/Forbidden/Server Error/etc
                            mvPlainText = Nothing
                            iovDownloadResult = lib_Web.eDownloadResult.Error
                            _ValidationLog.Add(mvLog & "Server recused request (ip from robot/vpn/etc.)")

                        ElseIf mvErrInfo Is Nothing Then
                            iovResultLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive, Nothing, ivSearchLocation.RemotePath)
                        Else
                            _ValidationLog.Add(mvLog & "Remote license file error: " & mvErrInfo)
                        End If
                    Else
                        _ValidationLog.Add(mvLog & "Failed to download remote license:" & ivSearchLocation.RemotePath.AbsoluteUri)
                    End If
                End If

                'Check if we retrieve data
                If String.IsNullOrWhiteSpace(mvPlainText) Then
                    _ValidationLog.Add(mvLog & "Not found")

                    GoTo ExitOnError
                Else
                    Return mvPlainText
                End If
            Else
                Return Nothing
            End If


        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception: " & ex.Message)
        End Try

ExitOnError:
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks a parsed license against this app in order: a set license type, a matching product
    ''' name, a license type allowed for the app type, a matching major version, evaluation only at
    ''' LocalDrive, dates for evaluation and NFR, and a current session for Settings. The first
    ''' failure sets the license's LicenseInfo and returns False; on success the message comes from
    ''' the last check that set one.
    ''' </summary>
    Private Function ValidateLicenseData(ByRef iovLicense As obj_License) As Boolean
        Dim mvLog As String = Space(2)
        _ValidationLog.Add(mvLog & "> ValidateLicenseData")

        mvLog &= Space(2)
        Try
            If iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Unset Then
                _ValidationLog.Add(mvLog & "Invalid LicenseType: " & iovLicense.Properties.Type.ToString)
                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            Else
                _ValidationLog.Add(mvLog & "Valid LicenseType: " & iovLicense.Properties.Type.ToString)
            End If

            ' Product names are compared without regard to case through ToLower.
            If _AppInfo.AssemblyInfo.ProductName.ToLower <> iovLicense.Properties.App.ToLower Then
                _ValidationLog.Add(mvLog & "Invalid ProductName: " & _AppInfo.AssemblyInfo.ProductName.ToLower & " <> " & iovLicense.Properties.App.ToLower)
                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            Else
                _ValidationLog.Add(mvLog & "Valid ProductName: " & _AppInfo.AssemblyInfo.ProductName.ToLower)
            End If

            'Check app type. Beta and commercial aps only licenses accept version licensing
            If _AppInfo.Type = obj_AppInfo.eAppType.Unset Or
               _AppInfo.Type = obj_AppInfo.eAppType.Evaluation Then
                ' Unset and Evaluation apps accept any set license type at this step.
                _ValidationLog.Add(mvLog & "Valid license type for " & _AppInfo.Type.ToString & " App's: " & iovLicense.Properties.Type.ToString)

            ElseIf _AppInfo.Type = obj_AppInfo.eAppType.Beta Then
                ' Beta and Commercial apps need an NFR or Commercial license.
                If Not iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Not_For_Resale And
                   Not iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Commercial Then
                    _ValidationLog.Add(mvLog & "Beta App's requires NFR or Commercial licenses")
                    iovLicense._LicenseInfo = _Dictionary.Get("This App requires NFR or Commercial licenses")
                    Return False
                Else
                    _ValidationLog.Add(mvLog & "Valid license type for Beta App's: " & iovLicense.Properties.Type.ToString)
                End If

            ElseIf _AppInfo.Type = obj_AppInfo.eAppType.Commercial Then
                If Not iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Not_For_Resale And
                   Not iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Commercial Then
                    _ValidationLog.Add(mvLog & _AppInfo.Type.ToString & " App's requires NFR or Commercial licenses")
                    iovLicense._LicenseInfo = _Dictionary.Get("This App requires NFR or Commercial licenses")
                    Return False
                Else
                    _ValidationLog.Add(mvLog & "Valid license type for Commercial App's: " & iovLicense.Properties.Type.ToString)
                End If
            End If

            'Not_For_Resale licenses accepts all versions
            If iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Not_For_Resale Then
                _ValidationLog.Add(mvLog & "NFR licenses accepts all versions")
            Else
                ' Beta builds take a Commercial license for the previous major version: a license
                ' for 3 works with app version 4, while a license for 4 does not.
                If _AppInfo.Type = obj_AppInfo.eAppType.Beta Then
                    If iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Commercial Then
                        If iovLicense.Properties.MajorVersion + 1 = _AppInfo.AssemblyInfo.Version.Major Then
                            _ValidationLog.Add(mvLog & "Valid license version: " & _AppInfo.AssemblyInfo.Version.Major.ToString)
                        Else
                            _ValidationLog.Add(mvLog & "Invalid license version: " & (_AppInfo.AssemblyInfo.Version.Major + 1).ToString & " < " & iovLicense.Properties.MajorVersion.ToString)
                            iovLicense._LicenseInfo = _Dictionary.Get("The license is not entitled to this version")
                            Return False
                        End If
                    Else
                        _ValidationLog.Add(mvLog & "Beta App's requires NFR or Commercial licenses")
                        iovLicense._LicenseInfo = _Dictionary.Get("This App requires NFR or Commercial licenses")
                        Return False
                    End If
                Else
                    ' Every other app type needs the license's major version to equal the app's.
                    If _AppInfo.AssemblyInfo.Version.Major <> iovLicense.Properties.MajorVersion Then
                        _ValidationLog.Add(mvLog & "Invalid license version: " & _AppInfo.AssemblyInfo.Version.Major.ToString & " <> " & iovLicense.Properties.MajorVersion.ToString)
                        iovLicense._LicenseInfo = _Dictionary.Get("The license is not entitled to this version")
                        Return False
                    Else
                        _ValidationLog.Add(mvLog & "Valid license version: " & _AppInfo.AssemblyInfo.Version.Major.ToString)
                    End If
                End If
            End If

            'Licenses on the local drive must be evaluation licenses
            If iovLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.LocalDrive Then
                ' Licenses found in the application data folder may only be evaluations.
                If iovLicense.Properties.Type <> obj_LicenseProperties.eLicenseType.Evaluation Then
                    _ValidationLog.Add(mvLog & "Invalid " & iovLicense.Properties.Type.ToString & " license type for location: " & iovLicense.Location.Location.ToString)
                    iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                    Return False
                Else
                    _ValidationLog.Add(mvLog & "Valid " & iovLicense.Properties.Type.ToString & " license type for location: " & iovLicense.Location.Location.ToString)
                End If
            Else
                _ValidationLog.Add(mvLog & "Valid " & iovLicense.Properties.Type.ToString & " license type for location: " & iovLicense.Location.Location.ToString)
            End If

            'On evaluation and not_for_resale licenses must validate expiration date
            If iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Evaluation Or
               iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Not_For_Resale Then
                ' Evaluation and NFR licenses get their date and duration checks, whose success
                ' message reports the days left.
                If Not ValidateExpirationDate(iovLicense) Then Return False

            Else
                'No more validations needed to commercial licenses
                _ValidationLog.Add(mvLog & "The commercial license is valid")
                iovLicense._LicenseInfo = _Dictionary.Get("The license is valid")
            End If

            'License saved into settings require lock definition and session management
            If iovLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.Settings Then
                ' Settings licenses also need a session that has not ended; this is what limits a
                ' Settings copy to a few minutes.
                If Not ValidateSessionDate(iovLicense) Then Return False
            End If

            Return True
        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception:  " & ex.Message)
            iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Checks evaluation and NFR dates against _UTCTime: expiration not passed, last usage not
    ''' later than now, and expiration no further ahead than the limit for the license's location.
    ''' On success LicenseInfo tells the days left.
    ''' </summary>
    Private Function ValidateExpirationDate(ByRef iovLicense As obj_License) As Boolean
        Dim mvLog As String = Space(4)
        _ValidationLog.Add(mvLog & "> ValidateExpirationDate")

        mvLog &= Space(2)
        Try

            If iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Unset Then
                _ValidationLog.Add(mvLog & "License type not set")
                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            End If

            'Only evaluation and not for resale licenses have an expiration date to validate
            If Not iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Evaluation And
               Not iovLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Not_For_Resale Then

                _ValidationLog.Add(mvLog & "Commercial licenses does not require expiration date validation")
                Return True
            End If

            'Evaluation and Not For Resale licenses expires after given expiration date. LastUsage lock usage gaps
            If _UTCTime.Ticks > iovLicense.Properties.ExpirationDate.Ticks Then
                _ValidationLog.Add(mvLog & "Invalid ExpirationDate: " & _UTCTime.Ticks.ToString & " > " & iovLicense.Properties.ExpirationDate.Ticks.ToString)
                iovLicense._LicenseInfo = _Dictionary.Get("The license expired")
                Return False
            Else
                _ValidationLog.Add(mvLog & "Valid ExpirationDate: " & _UTCTime.Ticks.ToString & " < " & iovLicense.Properties.ExpirationDate.Ticks.ToString)
            End If

            ' A stored last usage later than now means the clock reads earlier than when the
            ' license was last written, so the license is treated as corrupted.
            If iovLicense.Properties.LastUsageDate.Ticks > _UTCTime.Ticks Then
                _ValidationLog.Add(mvLog & "Invalid LastUsageDate: " & iovLicense.Properties.LastUsageDate.Ticks.ToString & " > " & _UTCTime.Ticks.ToString)
                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            Else
                _ValidationLog.Add(mvLog & "Valid LastUsageDate: " & iovLicense.Properties.LastUsageDate.Ticks.ToString & " < " & _UTCTime.Ticks.ToString)
            End If

            'Maximum remaining days depend on where the license is located
            Dim mvMaxLicenseDays As Integer = -1
            ' Settings uses the removable drive limit, since Settings licenses are only written
            ' from removable drive licenses; Remote4RemovableDrive allows 365 days, and every
            ' other location 30.
            If iovLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.Settings Then
                mvMaxLicenseDays = cLicenseOnRemovableDrive_MaxDays
            ElseIf iovLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.RemovableDrive Then
                mvMaxLicenseDays = cLicenseOnRemovableDrive_MaxDays
            ElseIf iovLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive Then
                mvMaxLicenseDays = cLicenseOnRemote4RemovableDrive_MaxDays
            Else
                mvMaxLicenseDays = cLicenseOnLocalDrive_MaxDays
            End If
            ' Whole days from now to expiration; example: an expiration 40 days ahead fails at
            ' LocalDrive (40 > 30) but passes at RemovableDrive (40 <= 90).
            Dim mvDaysCountLeft As Long = DateDiff(DateInterval.Day, _UTCTime, iovLicense.Properties.ExpirationDate)
            If mvDaysCountLeft > mvMaxLicenseDays Then
                _ValidationLog.Add(mvLog & "Invalid license duration: " & mvDaysCountLeft.ToString & " > " & mvMaxLicenseDays.ToString)
                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            Else
                iovLicense._LicenseInfo = String.Format(_Dictionary.Get("The license will expire in {0} days"), mvDaysCountLeft)
                _ValidationLog.Add(mvLog & "Valid license duration: " & mvDaysCountLeft.ToString & " < " & mvMaxLicenseDays.ToString)
            End If

            Return True
        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception: " & ex.Message)
            iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' A Settings license carries a session end stamped five minutes after its transfer; this
    ''' passes only when now is not past that end and the end lies at most five minutes ahead, so a
    ''' session end pushed further out is refused as corrupted. Example: a transfer two minutes ago
    ''' leaves three minutes and passes; one six minutes ago fails as expired.
    ''' </summary>
    Private Function ValidateSessionDate(ByRef iovLicense As obj_License) As Boolean
        Dim mvLog As String = Space(4)
        _ValidationLog.Add(mvLog & "> ValidateSessionDate")

        mvLog &= Space(2)
        Try
            'Licenses locked into Settings have a session timeout of cLicenseOnSettings_MaxMinutes minutes
            If _UTCTime.Ticks > iovLicense.Properties.SessionExpiration.Ticks Then
                _ValidationLog.Add(mvLog & "Invalid SessionExpiration: " & _UTCTime.Ticks.ToString & " > " & iovLicense.Properties.SessionExpiration.Ticks.ToString)
                iovLicense._LicenseInfo = _Dictionary.Get("The session expired")
                Return False
            Else
                _ValidationLog.Add(mvLog & "Valid SessionExpiration: " & _UTCTime.Ticks.ToString & " < " & iovLicense.Properties.SessionExpiration.Ticks.ToString)
            End If

            ' Minutes left in the session; any value above five is refused.
            Dim mvSessionRemainingTimeInMinutes As Long = DateDiff(DateInterval.Minute, _UTCTime, iovLicense.Properties.SessionExpiration)
            If mvSessionRemainingTimeInMinutes > cLicenseOnSettings_MaxMinutes Then
                _ValidationLog.Add(mvLog & "Invalid session duration: " & mvSessionRemainingTimeInMinutes.ToString & " > " & cLicenseOnSettings_MaxMinutes.ToString)
                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                Return False
            Else
                _ValidationLog.Add(mvLog & "Valid session duration: " & mvSessionRemainingTimeInMinutes.ToString & " < " & cLicenseOnSettings_MaxMinutes.ToString)
            End If

            Return True
        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception: " & ex.Message)
            iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Ties a removable drive license to its drive: a matching volume info passes at once.
    ''' Otherwise, with admin rights, a matching hardware serial passes, and the license file is
    ''' rewritten with the drive's new volume info so later runs pass on volume info alone. Without
    ''' admin rights, or with a different serial, the check fails.
    ''' </summary>
    Private Function ValidateRemovableDriveID(ByRef iovLicense As obj_License) As Boolean
        Dim mvLog As String = Space(2)
        _ValidationLog.Add(mvLog & "> ValidateRemovableDriveID")

        mvLog &= Space(2)
        Try
            Dim mvFileInfo As New FileInfo(iovLicense.Location.LocalPath.FullName)
            ' Drive data comes from the root of the folder that holds the license file.
            Dim mvDriveInfo As obj_DiskInfo = lib_DiskInfo.DriveInfo(mvFileInfo.Directory.Root)
            ' Without drive info or volume info, the code after this block sets the 'removable
            ' disk is corrupted' message.
            If Not mvDriveInfo Is Nothing AndAlso mvDriveInfo.VolumeInfo.Length > 0 Then
                'Volume info is accessible without administrative access. Ensure licenses only works for the volume info where it was created
                If iovLicense.Properties.VolumeInfo.ToLower = mvDriveInfo.VolumeInfo.ToLower Then
                    _ValidationLog.Add(mvLog & "Valid DiskVolume: " & mvDriveInfo.VolumeInfo)
                    Return True
                Else
                    _ValidationLog.Add(mvLog & "Invalid DiskVolume: " & iovLicense.Properties.VolumeInfo & " <> " & mvDriveInfo.VolumeInfo)

                    ' The hardware serial is compared only with admin rights; without them the
                    ' message asks for administrative privileges.
                    If lib_Users.IsAdmin Then
                        If mvDriveInfo.SerialNumber.Length > 0 Then
                            _ValidationLog.Add(mvLog & "Success to get hardware serial number: " & mvDriveInfo.SerialNumber)

                            'Drive serial number for Removable disks keeps stable even after format proces
                            If iovLicense.Properties.SerialNumber.ToLower = mvDriveInfo.SerialNumber.ToLower Then

                                'Update the volume info of the license to the current volume of the removable drive
                                iovLicense.Properties.VolumeInfo = mvDriveInfo.VolumeInfo

                                ' Re-encodes the updated properties the same way SaveLicenseToFile
                                ' does and writes them straight back to the license file.
                                Dim mvPlainText As String = iovLicense.Properties.ToXML()
                                If String.IsNullOrWhiteSpace(mvPlainText) Then
                                    _ValidationLog.Add(mvLog & "Failed Properties.ToString")
                                    iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                                    Return False
                                End If

                                Dim mvEncodedText As String = TryEncode(mvPlainText)
                                If String.IsNullOrWhiteSpace(mvEncodedText) Then
                                    _ValidationLog.Add(mvLog & "Failed TryEncode")
                                    iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                                    Return False
                                End If

                                Dim mvErrDescription = lib_IO.WriteTextFile(mvEncodedText, iovLicense.Location.LocalPath.FullName, False, Encoding.Default)
                                ' Here any non-Nothing result from WriteTextFile counts as
                                ' failure, and its text is also used as the dictionary key for the
                                ' message.
                                If Not mvErrDescription Is Nothing Then
                                    _ValidationLog.Add(mvLog & "Failed to update license hardware serial number: " & mvErrDescription)
                                    iovLicense._LicenseInfo = _Dictionary.Get(mvErrDescription)
                                    Return False
                                End If

                                _ValidationLog.Add(mvLog & "Success to get repair license hardware serial number")
                                Return True
                            Else
                                _ValidationLog.Add(mvLog & "Failed to update the hardware serial number: " & iovLicense.Properties.SerialNumber.ToLower & " <> " & mvDriveInfo.SerialNumber.ToLower)

                                iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
                                Return False
                            End If
                        Else
                            _ValidationLog.Add(mvLog & "Failed to get hardware serial number")
                            iovLicense._LicenseInfo = _Dictionary.Get("The removable disk is corrupted")
                            Return False
                        End If
                    Else
                        _ValidationLog.Add(mvLog & "Failed to get hardware serial number: Admin privileges required")
                        iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted") & ". " & _Dictionary.Get("Administrative privileges required")
                        Return False
                    End If
                End If
            End If

            ' Reached when the drive's volume info cannot be read.
            _ValidationLog.Add(mvLog & "Failed to get volume info: " & mvFileInfo.Directory.Root.ToString)
            iovLicense._LicenseInfo = _Dictionary.Get("The removable disk is corrupted")
        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception: " & ex.Message)
            iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Requires the local license's recorded volume info to equal that of the drive holding the
    ''' file. When the drive info cannot be read it returns False without setting a message, so
    ''' LicenseInfo keeps whatever ValidateLicenseData set.
    ''' </summary>
    Private Function ValidateLocalDriveVolume(ByRef iovLicense As obj_License) As Boolean
        Dim mvLog As String = Space(4)
        _ValidationLog.Add(mvLog & "> ValidateLocalDriveVolume")

        mvLog &= Space(2)
        Try
            Dim mvFileInfo As New FileInfo(iovLicense.Location.LocalPath.FullName)
            Dim mvDriveInfo As obj_DiskInfo = lib_DiskInfo.DriveInfo(mvFileInfo.Directory.Root)
            If Not mvDriveInfo Is Nothing AndAlso mvDriveInfo.VolumeInfo.Length > 0 Then
                'Volume info is accessible without administrative access. Ensure licenses only works for the volume info where it was created
                If iovLicense.Properties.VolumeInfo.ToLower = mvDriveInfo.VolumeInfo.ToLower Then
                    _ValidationLog.Add(mvLog & "Valid DiskVolume: " & mvDriveInfo.VolumeInfo)
                    Return True
                Else
                    _ValidationLog.Add(mvLog & "Invalid DiskVolume: " & mvDriveInfo.VolumeInfo)
                    iovLicense._LicenseInfo = _Dictionary.Get("The local disk is corrupted")
                    Return False
                End If
            End If
        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception: " & ex.Message)
            iovLicense._LicenseInfo = _Dictionary.Get("The license is corrupted")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Compares _UTCTime with a server time and reports the outcome. A success is cached in
    ''' _IsLocalClockValid for later calls on this instance, and an exception returns Error with its
    ''' message in iovErrDescription.
    ''' </summary>
    Private Function ValidateLocalClock(ByRef iovErrDescription As String) As eNTPQuery
        Dim mvLog As String = Space(2)
        _ValidationLog.Add(mvLog & "> ValidateLocalClock")

        iovErrDescription = Nothing

        mvLog &= Space(2)
        Try
            'cache
            If _IsLocalClockValid Then
                _ValidationLog.Add(mvLog & "Local clock is valid: " & _UTCTime.ToString)
                Return eNTPQuery.Success
            End If

            ' DateTime.MinValue from GetServerTime means no time could be obtained.
            Dim mvServerTime As DateTime = lib_Web.GetServerTime(Nothing)
            If mvServerTime = DateTime.MinValue Then
                _ValidationLog.Add(mvLog & "Failed GetServerTime")
                Return eNTPQuery.Failed
            Else
                _ValidationLog.Add(mvLog & "Success GetServerTime: " & mvServerTime.ToString)
            End If

            ' The absolute value treats early and late clocks alike; example: a clock 61 minutes
            ' off gives 3660 seconds and passes, while 62 minutes gives 3720 and fails.
            If Math.Abs(DateDiff(DateInterval.Second, mvServerTime, _UTCTime)) > 3660 Then
                _ValidationLog.Add(mvLog & "Failed to validate local clock: " & _UTCTime.ToString & " <> " & mvServerTime.ToString)
                Return eNTPQuery.ClockMistach
            End If

            ' Cached only on success, so after a failure the next call queries the server again.
            _IsLocalClockValid = True
            _ValidationLog.Add(mvLog & "LocalClock validated")
            Return eNTPQuery.Success
        Catch ex As Exception
            _ValidationLog.Add(mvLog & "Exception: " & ex.Message)
            iovErrDescription = ex.Message
            Return eNTPQuery.Error
        End Try
    End Function

    ''' <summary>
    ''' Appends a summary of app and license fields to the log, then joins the whole log, encrypts
    ''' it with TryEncode and writes it as 'license_&lt;ticks&gt;.log' in the Telemetry folder of
    ''' the app data, named by this run's _UTCTime ticks. Only a successful write updates
    ''' _LastValidationLog, and any failure is ignored.
    ''' </summary>
    Private Sub SaveValidationLog(ByRef iovLicense As obj_License)
        Dim mvLog As String = ""
        _ValidationLog.Add(mvLog & "> WriteLog")

        mvLog &= Space(2)
        Try
            ' Without app info, the summary and the file are both skipped.
            If iovLicense.AppInfo Is Nothing OrElse iovLicense.AppInfo.AssemblyInfo Is Nothing Then Exit Sub

            _ValidationLog.Add(mvLog & "App ProductName: " & iovLicense.AppInfo.AssemblyInfo.ProductName)
            _ValidationLog.Add(mvLog & "App DirectoryPath: " & iovLicense.AppInfo.AssemblyInfo.DirectoryPath)
            _ValidationLog.Add(mvLog & "App Version: " & iovLicense.AppInfo.AssemblyInfo.Version.ToString)
            _ValidationLog.Add(mvLog & "App DataPath: " & iovLicense.AppInfo.AppData.FullName)
            _ValidationLog.Add(mvLog & "App RemoteServer: " & iovLicense.AppInfo.RemoteVersionLicenses)
            _ValidationLog.Add(mvLog & "App LocalDiskVolume: " & iovLicense.AppInfo.DiskVolume)

            ' The summary holds the encoded serial from SerialNumber as well as the raw volume
            ' info and serial listed below.
            _ValidationLog.Add(mvLog & "License SerialNumber: " & iovLicense.SerialNumber)
            _ValidationLog.Add(mvLog & "License Info: " & iovLicense.LicenseInfo)
            _ValidationLog.Add(mvLog & "License Validated: " & iovLicense.Validated.ToString)
            If Not iovLicense.Location Is Nothing Then
                _ValidationLog.Add(mvLog & "License Location: " & iovLicense.Location.Location.ToString)
                If Not iovLicense.Location.LocalPath Is Nothing Then _ValidationLog.Add(mvLog & "License LocalPath: " & iovLicense.Location.LocalPath.FullName)
                If Not iovLicense.Location.RemotePath Is Nothing Then _ValidationLog.Add(mvLog & "License RemotePath: " & iovLicense.Location.RemotePath.AbsoluteUri)
            Else
                _ValidationLog.Add(mvLog & "License Location: Nothing")
            End If

            If Not iovLicense.Properties Is Nothing Then
                _ValidationLog.Add(mvLog & "Licensed to AssemblyName: " & iovLicense.Properties.App)
                _ValidationLog.Add(mvLog & "Licensed to Version: " & iovLicense.Properties.MajorVersion)
                _ValidationLog.Add(mvLog & "Licensed to Company: " & iovLicense.Properties.Company)
                _ValidationLog.Add(mvLog & "License Type: " & iovLicense.Properties.Type.ToString)
                _ValidationLog.Add(mvLog & "License ExpirationDate: " & lib_Math.FormatDate(iovLicense.Properties.ExpirationDate))
                _ValidationLog.Add(mvLog & "License LastUsageDate: " & lib_Math.FormatDate(iovLicense.Properties.LastUsageDate))
                _ValidationLog.Add(mvLog & "License SessionExpiration: " & lib_Math.FormatDate(iovLicense.Properties.SessionExpiration))
                _ValidationLog.Add(mvLog & "License locked to VolumeInfo: " & iovLicense.Properties.VolumeInfo)
                _ValidationLog.Add(mvLog & "License locked to SerialNumber: " & iovLicense.Properties.SerialNumber)
            Else
                _ValidationLog.Add(mvLog & "License Properties: Nothing")
            End If

            'Save validation log
            Dim mvLogText As String = lib_Convert.ToText(_ValidationLog)
            Dim mvLogTextEncoded = TryEncode(mvLogText)
            ' Each run's _UTCTime ticks give that run its own file name.
            Dim mvLogFile As New IO.FileInfo(_AppInfo.AppData.FullName & "\Telemetry\license_" & _UTCTime.Ticks.ToString & ".log")
            If lib_IO.WriteTextFile(mvLogTextEncoded, mvLogFile.FullName, False, Encoding.Default) Is Nothing Then _LastValidationLog = New IO.FileInfo(mvLogFile.FullName)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies the outcome of a scratch license into this instance: its message, location,
    ''' properties and Validated flag. With Nothing it sets 'License not found' and a location
    ''' holding only ivLocation, and leaves properties and Validated as the current pass reset them.
    ''' </summary>
    Private Sub CloneFrom(ivLicenseToClone As obj_License, ivLocation As obj_LicenseLocation.eLicenseLocation)
        Try
            If ivLicenseToClone Is Nothing Then
                ivLicenseToClone = New obj_License(_AppInfo, _Dictionary)

                _LicenseInfo = _Dictionary.Get("License not found")
                _Location = New obj_LicenseLocation(ivLocation, Nothing, Nothing)
            Else
                _LicenseInfo = ivLicenseToClone.LicenseInfo

                ' A missing or invalid location is replaced with an empty one instead of being
                ' taken over.
                If Not ivLicenseToClone.Location Is Nothing AndAlso ivLicenseToClone.Location.IsValid Then
                    _Location = New obj_LicenseLocation(ivLicenseToClone.Location)
                Else
                    _Location = New obj_LicenseLocation
                End If

                If Not ivLicenseToClone.Location Is Nothing AndAlso ivLicenseToClone.Location.IsValid Then
                    _Location = New obj_LicenseLocation(ivLicenseToClone.Location)
                Else
                    _Location = New obj_LicenseLocation
                End If

                ' Missing or invalid properties are likewise replaced with an empty instance.
                If Not ivLicenseToClone.Properties Is Nothing AndAlso ivLicenseToClone.Properties.IsValid Then
                    _Properties = New obj_LicenseProperties(ivLicenseToClone.Properties)
                Else
                    _Properties = New obj_LicenseProperties
                End If

                ' Validated is taken from the clone, so it is True only for a clone that
                ' ValidateLicense marked as validated.
                _Validated = ivLicenseToClone.Validated
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
