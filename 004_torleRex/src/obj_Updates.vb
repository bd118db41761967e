' Checks a remote update descriptor and records what it found. The two-argument constructor keeps
' application info and the dictionary. CheckUpdates then downloads the descriptor named by that
' application info into the temp folder. It passes the text to ParseXML, copies the four parsed
' fields, and sets QueryResult flags by comparing them with the running assembly version. ToXML
' writes those fields, plus the running application version, under the element names ParseXML
' looks up. IsValid reports whether the fields of a finished check are usable.
Imports System.IO
Imports System.Environment
Imports Microsoft.Win32.SafeHandles

Public NotInheritable Class obj_Updates
    Implements IDisposable

#Disable Warning CA1068 ' Les paramètres CancellationToken doivent venir en dernière position

    Private _disposed As Boolean = False

    ''' <summary>
    ''' unused but instantiated to avoid warnings about empty destructor
    ''' </summary>
    ''' <remarks></remarks>
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)

    ''' <summary>
    ''' Parameterless constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Initializes the application updates object to contain data to check for updates
    ''' </summary>
    ''' <param name="ivAppInfo">Current running application info</param>
    Public Sub New(ivAppInfo As obj_AppInfo, ivDictionary As obj_Dictionary)
        Try
            ' Exit Try skips the Return, so an invalid argument leaves _AppInfo and _Dictionary
            ' empty. A later CheckUpdates then ends in its Catch branch with QueryResult Unset.
            If ivAppInfo Is Nothing OrElse ivAppInfo.IsValid = False Then Exit Try
            If ivDictionary Is Nothing OrElse ivDictionary.IsValid = False Then Exit Try
            ' A new obj_AppInfo is built from the argument, while the dictionary is held by
            ' reference and later handed to lib_Web.DownloadFile.
            _AppInfo = New obj_AppInfo(ivAppInfo)
            _Dictionary = ivDictionary
            Return
        Catch ex As Exception
        End Try
        _LastSRVersion = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                Me._handle.Dispose()
            End If

            Me._disposed = True
        End If
    End Sub

    ''' <summary>
    ''' The last online SR version
    ''' </summary>
    ''' <remarks></remarks>
    Private _LastSRVersion As Version
    Public ReadOnly Property LastSRVersion As Version
        Get
            Return _LastSRVersion
        End Get
    End Property

    ''' <summary>
    ''' The last online SR package file name (with extension)
    ''' </summary>
    ''' <remarks></remarks>
    Private _LastSRRemoteFile As String
    Public ReadOnly Property LastSRRemoteFile As String
        Get
            Return _LastSRRemoteFile
        End Get
    End Property

    ''' <summary>
    ''' The last online version
    ''' </summary>
    ''' <remarks></remarks>
    Private _LastVersion As Version
    Public ReadOnly Property LastVersion As Version
        Get
            Return _LastVersion
        End Get
    End Property

    ''' <summary>
    ''' URL for the last version page
    ''' </summary>
    ''' <remarks></remarks>
    Private _LastVersionPage As String
    Public ReadOnly Property LastVersionPage As String
        Get
            Return _LastVersionPage
        End Get
    End Property

    ''' <summary>
    ''' Flags used to identify the result of the query
    ''' </summary>
    ''' <remarks>Determines what content is present</remarks>
    <Flags>
    Public Enum eQueryResult
        '███ Query state
        Unset = &H1
        NoConnection = &H2
        ServerFailure = &H4
        DownloadFailed = &H8
        '███ SR Version state
        SRAvailable = &H10
        ''' <summary>
        ''' After a successful parse, CheckUpdates combines one Version flag with one SR flag. For
        ''' example, VersionUptodate Or SRAvailable gives &amp;H80 Or &amp;H10 = &amp;H90. The
        ''' failure values are assigned alone.
        ''' </summary>
        SRUptodate = &H20
        '███ Version state
        VersionAvailable = &H40
        VersionUptodate = &H80
    End Enum

    ''' <summary>
    ''' Result of the query
    ''' </summary>
    ''' <remarks></remarks>
    Private _QueryResult As eQueryResult
    Public ReadOnly Property QueryResult As eQueryResult
        Get
            Return _QueryResult
        End Get
    End Property

    ''' <summary>
    ''' Current application info
    ''' </summary>
    ''' <remarks></remarks>
    Private _AppInfo As obj_AppInfo

    ''' <summary>
    ''' Current translation dictionnary
    ''' </summary>
    ''' <remarks></remarks>
    Private _Dictionary As obj_Dictionary

    Public Function IsValid() As Boolean
        Try
            ' These are equality tests, so only an exact NoConnection, ServerFailure or Unset
            ' fails here. A combined value such as &H90, or a fresh object's value of 0, goes on
            ' to the field checks.
            If _QueryResult = eQueryResult.NoConnection Or _QueryResult = eQueryResult.ServerFailure Or _QueryResult = eQueryResult.Unset Then Exit Try
            If _LastSRVersion Is Nothing Then Exit Try
            Dim VersionResult As Version = Nothing
            ' Round-tripping through ToString and TryParse rejects a version whose text form does
            ' not parse back.
            If Version.TryParse(_LastSRVersion.ToString, VersionResult) = False Then Exit Try
            If _LastSRRemoteFile Is Nothing Then Exit Try
            If _LastVersion Is Nothing Then Exit Try
            If Version.TryParse(_LastVersion.ToString, VersionResult) = False Then Exit Try
            If _LastVersionPage Is Nothing Then Exit Try
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function

    Friend Function ToXML() As String

        Try
            Dim Result As String
            ' The root element is the type name, obj_Updates, which is the prefix CheckUpdates
            ' requires of downloaded text.
            Dim RootElement As String = Me.GetType.Name
            Result = "<" & RootElement & ">" & NewLine
            ' This is the running application's version; ParseXML reads this element and continues
            ' only when its major number is 4.
            Dim Version As String = My.Application.Info.Version.ToString
            Result &= "<Version>" & Version & "</Version>" & NewLine
            Dim Element As String = "LastSRVersion"
            ' Calling ToString on a Nothing version field throws, and the Catch then makes the
            ' method return Nothing, so output comes only once the fields are filled.
            Result &= "<" & Element & ">" & Me._LastSRVersion.ToString & "</" & Element & ">" & NewLine
            Element = "LastSRRemoteFile"
            Result &= "<" & Element & ">" & Me._LastSRRemoteFile & "</" & Element & ">" & NewLine
            Element = "LastVersion"
            Result &= "<" & Element & ">" & Me._LastVersion.ToString & "</" & Element & ">" & NewLine
            Element = "LastVersionPage"
            Result &= "<" & Element & ">" & Me._LastVersionPage & "</" & Element & ">" & NewLine

            Result &= "</" & RootElement & ">"

            Return Result

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

#Disable Warning CA1502 ' Limiter la complexité cyclomatique
    ''' <summary>
    ''' Checks for remote updates
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CheckUpdates() As String
        Try

            ' The temp file name is the last path segment of the download URI. For example, a URI
            ' ending in /info/updates.xml gives updates.xml in the temp folder.
            Dim DownloadURI As Uri = New Uri(_AppInfo.RemoteVersionUpdateInfo())
            Dim CurrentTemp As DirectoryInfo = New DirectoryInfo(IO.Path.GetTempPath)
            Dim MyTempFile As FileInfo = New FileInfo(CurrentTemp.FullName & DownloadURI.Segments(DownloadURI.Segments.Length - 1))
            ' Deleting first keeps a file left over from an earlier check from being taken as this
            ' download.
            If MyTempFile.Exists Then MyTempFile.Delete()

            Select Case lib_Web.DownloadFile(DownloadURI.AbsoluteUri, CurrentTemp, New DirectoryInfo(_AppInfo.AppData.FullName & "\Telemetry"), _Dictionary)
                Case lib_Web.eDownloadResult.Success
                    ' FileInfo keeps the state it read before the download.
                    MyTempFile.Refresh()
                    If MyTempFile.Exists Then
                        Dim FileContent As String = Nothing

                        Dim ReadResult As String
                        ReadResult = lib_IO.ReadTextFile(MyTempFile.FullName, FileContent)
                        ' The text returned by lib_IO.ReadTextFile must begin with the root
                        ' element ToXML writes; anything else counts as a failed download.
                        If ReadResult.StartsWith("<obj_Updates>") = False Then
                            _QueryResult = eQueryResult.DownloadFailed
                        Else
                            Dim OutOBJ As obj_Updates = Nothing
                            If ParseXML(ReadResult, OutOBJ) Then
                                _LastSRRemoteFile = OutOBJ.LastSRRemoteFile
                                _LastSRVersion = OutOBJ.LastSRVersion
                                _LastVersion = OutOBJ.LastVersion
                                _LastVersionPage = OutOBJ.LastVersionPage

                                '███ Compare Versions
                                If _LastVersion.Major > _AppInfo.AssemblyInfo.Version.Major Then
                                    ' Only major numbers are compared here. Online 5.0 against a
                                    ' running 4.9 lands here, while 4.9 against 4.1 falls to
                                    ' VersionUptodate.
                                    _QueryResult = eQueryResult.VersionAvailable
                                Else
                                    _QueryResult = eQueryResult.VersionUptodate
                                End If
                                If _LastSRVersion > _AppInfo.AssemblyInfo.Version Then
                                    ' Or keeps the Version flag chosen above and adds the SR flag
                                    ' beside it.
                                    _QueryResult = _QueryResult Or eQueryResult.SRAvailable
                                Else
                                    _QueryResult = _QueryResult Or eQueryResult.SRUptodate
                                End If
                            Else
                                _QueryResult = eQueryResult.DownloadFailed
                            End If
                        End If
                    Else
                        _QueryResult = eQueryResult.DownloadFailed
                    End If
                ' A missing remote file is reported as a server failure rather than a failed
                ' download.
                Case lib_Web.eDownloadResult.FileNotFound
                    _QueryResult = eQueryResult.ServerFailure
                Case lib_Web.eDownloadResult.NoConnection
                    _QueryResult = eQueryResult.NoConnection
                Case Else
                    _QueryResult = eQueryResult.DownloadFailed
            End Select

            Return Nothing

        Catch ex As Exception
            ' Any exception resets the state to Unset and returns the message. A return of Nothing
            ' means the check ran, with the outcome left in QueryResult.
            _QueryResult = eQueryResult.Unset
            Return ex.Message
        End Try
    End Function
#Enable Warning CA1502 ' Limiter la complexité cyclomatique

    ''' <summary>
    ''' Item is replaced before parsing. An unparsable Version, a major other than 4, an unparsable
    ''' version field, or a blank file name or page leaves item Nothing and returns False.
    ''' </summary>
    Public Shared Function ParseXML(ivXMLContent As String, ByRef item As obj_Updates) As Boolean
        Try
            Dim outObj As obj_Updates = New obj_Updates
            item = New obj_Updates
            Dim Start As Integer = 0
            Dim ContentVersion As String = lib_XML.GetElement(Start, "<Version>", ivXMLContent)
            Dim VersionResult As Version = Nothing
            If Version.TryParse(ContentVersion, VersionResult) = False Then Exit Try

            ' Start is reset before each lookup, so every element is searched from the start of
            ' the text and their order does not matter.
            If VersionResult.Major = 4 Then
                Start = 0
                Dim Content As String = lib_XML.GetElement(Start, "LastSRVersion", ivXMLContent)
                If Version.TryParse(Content, VersionResult) = False Then Exit Try
                ' A new Version is built from the parsed text rather than storing VersionResult,
                ' which the next TryParse reassigns.
                item._LastSRVersion = New Version(VersionResult.ToString)
                Start = 0
                Content = lib_XML.GetElement(Start, "LastSRRemoteFile", ivXMLContent)
                If String.IsNullOrWhiteSpace(Content) Then Exit Try
                item._LastSRRemoteFile = Content
                Start = 0
                Content = lib_XML.GetElement(Start, "LastVersion", ivXMLContent)
                If Version.TryParse(Content, VersionResult) = False Then Exit Try
                item._LastVersion = New Version(VersionResult.ToString)
                Start = 0
                Content = lib_XML.GetElement(Start, "LastVersionPage", ivXMLContent)
                If String.IsNullOrWhiteSpace(Content) Then Exit Try
                item._LastVersionPage = Content
                Return True
            End If

        Catch ex As Exception
        End Try
        item = Nothing
        Return False

    End Function

#Enable Warning CA1068 ' Les paramètres CancellationToken doivent venir en dernière position
End Class
