' Describes the running application: its assembly info, a remote server base, a product type, the
' install drive's volume and a per-user data folder. Two constructors fill it, one from an
' AssemblyInfo and one by copying another valid instance. Construction never throws; a failure
' leaves the object with no AssemblyInfo, so IsValid reports False. The Remote* functions then
' build lower-case paths under the remote server from the product name and major version.
Imports Microsoft.VisualBasic.ApplicationServices

Public NotInheritable Class obj_AppInfo
    Implements IDisposable
#Region "new"
    Public Enum eAppType
        Unset = 0
        Beta = 1
        Evaluation = 2
        Commercial = 3
    End Enum

    Private _disposed As Boolean = False
    Private _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)


    ''' <summary>
    ''' Copy constructor: a null or invalid source, or any exception, jumps to errorCatch, leaving
    ''' this instance invalid.
    ''' </summary>
    Public Sub New(item As obj_AppInfo)
        Try
            '//
            '// über eine Kopie
            '//
            If item Is Nothing Then GoTo errorCatch
            If Not item.IsValid Then GoTo errorCatch

            '//
            '// klasse vorbereiten
            '//
            InitializeMe()

            '//
            '// werte kopieren
            '//
            _AssemblyInfo = item.AssemblyInfo
            _RemoteServer = item.RemoteServer
            _Type = item.Type
            ' The volume is copied in lower case, and a missing volume stays Nothing so ToLower is
            ' never called on null.
            _DiskVolume = If(item.DiskVolume Is Nothing, Nothing, item.DiskVolume.ToLower)

            '// !! per Konstruktor erst gegen ende setzen; sonst wird die Variable auf die Partition gezeichnet von psiskin.exe
            _AppData = New System.IO.DirectoryInfo(item.AppData.FullName)
        Catch ex As Exception
            GoTo errorCatch
        End Try
        Return
        '//
        '// ----------------------------------------------------------------------
        '// fehlerbehandlung: klasse nicht initialisiert; null returnen
        '// ----------------------------------------------------------------------
        '//
errorCatch:
        ' A constructor cannot return null, so clearing _AssemblyInfo is what marks the instance
        ' as failed: IsValid checks that field first.
        _AssemblyInfo = Nothing
        Return
    End Sub
    ''' <summary>
    ''' Builds from an AssemblyInfo. Any exception below, for example while reading Version, also
    ''' ends at errorCatch. AppData becomes ApplicationData\Company\Product\Major, so version 3.2 of
    ''' product Tool gives a folder ending in Tool\3.
    ''' </summary>
    Public Sub New(ByVal ivAssemblyInfo As AssemblyInfo, ByVal ivRemoteServer As String, ByVal ivType As eAppType)
        Try
            '//
            '// mit einem assemblyinfo
            '//
            If ivAssemblyInfo Is Nothing Then GoTo errorCatch
            ' A blank server string is rejected because every Remote* path starts with it.
            If String.IsNullOrWhiteSpace(ivRemoteServer) Then GoTo errorCatch

            '//
            '// klasse vorbereiten
            '//
            InitializeMe()

            '//
            '// werte kopieren
            '//
            _AssemblyInfo = ivAssemblyInfo
            _RemoteServer = ivRemoteServer
            _Type = ivType
            ' The volume comes from the root of the assembly's directory and may be Nothing if it
            ' cannot be read.
            _DiskVolume = GetDiskVolume(_AssemblyInfo.DirectoryPath)
            '// !! per Konstruktor erst gegen ende setzen; sonst wird die Variable auf die Partition gezeichnet von psiskin.exe
            _AppData = New System.IO.DirectoryInfo(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & _AssemblyInfo.CompanyName & "\" & _AssemblyInfo.ProductName & "\" & _AssemblyInfo.Version.Major.ToString())

        Catch ex As Exception
            GoTo errorCatch
        End Try

        Return
        '//
        '// ----------------------------------------------------------------------
        '// fehlerbehandlung: klasse nicht initialisiert; null returnen
        '// ----------------------------------------------------------------------
        '//
errorCatch:
        _AssemblyInfo = Nothing

        Return
    End Sub
#End Region

#Region "dispose"
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Guarded by _disposed, so calling Dispose more than once releases the handle only the first
    ''' time.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If Me._disposed Then Return
        If disposing Then
            Me._handle.Dispose()
        End If
        Me._disposed = True
    End Sub
#End Region

#Region "public"
    '//
    '// VB.Net\Framework.VB\ApplicationServices\Assemblys\AssemblyInfo.vb
    '//
    Public ReadOnly Property AssemblyInfo As AssemblyInfo
        Get
            Return _AssemblyInfo
        End Get
    End Property
    '//
    '// eigene 
    '//
    Public ReadOnly Property RemoteServer As String
        Get
            Return _RemoteServer
        End Get
    End Property
    Public ReadOnly Property Type As eAppType
        Get
            Return _Type
        End Get
    End Property
    Public ReadOnly Property DiskVolume As String
        Get
            Return _DiskVolume
        End Get
    End Property
    Public ReadOnly Property AppData As System.IO.DirectoryInfo
        Get
            Return _AppData
        End Get
    End Property
    ''' <summary>
    ''' Only AssemblyInfo, RemoteServer and AppData are checked; Type may stay Unset and DiskVolume
    ''' may be Nothing on a valid instance. Each failed check uses Exit Try and falls through to the
    ''' False result.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _AssemblyInfo Is Nothing Then Exit Try
            If String.IsNullOrWhiteSpace(_RemoteServer) Then Exit Try
            If _AppData Is Nothing Then Exit Try

            '//
            '// ----------------------------------------------------------------------
            '// objekt ist ordnungsgemäß von factory erzeugt; keine fehler --> true returnen
            '// ----------------------------------------------------------------------
            '//
            Return True
        Catch ex As Exception

        End Try
        '//
        '// ----------------------------------------------------------------------
        '// ungültig --> false
        '// ----------------------------------------------------------------------
        '//
errorCatch:
        Return False
    End Function

    ''' <summary>
    ''' The server string is joined with no separator, so it must end in one itself. With server
    ''' "srv/" and product "Tool" the result is "srv/tool/", and the whole string, server included,
    ''' is lower-cased.
    ''' </summary>
    Public Function RemoteProductFolder() As String
        Return (_RemoteServer & _AssemblyInfo.ProductName & "/").ToLower
    End Function
    Public Function RemoteVersionFolder() As String
        Return (RemoteProductFolder() & _AssemblyInfo.Version.Major.ToString() & "/").ToLower
    End Function
    Public Function RemoteVersionHelp() As String
        Return (RemoteVersionFolder() & "help/").ToLower
    End Function
    ''' <summary>
    ''' The file name joins the product name and the major version: with server "srv/", product
    ''' "Tool" and version 2.5 the result is "srv/tool/2/files/updates/tool2.xml".
    ''' </summary>
    Public Function RemoteVersionUpdateInfo() As String
        Return (RemoteVersionFolder() & "files/updates/" & _AssemblyInfo.ProductName & _AssemblyInfo.Version.Major.ToString() & ".xml").ToLower
    End Function
    Public Function RemoteVersionLicenses() As String
        Return (RemoteVersionFolder() & "files/licenses/").ToLower
    End Function
#End Region

#Region "private"
    '//
    '// VB.Net\Framework.VB\ApplicationServices\Assemblys\AssemblyInfo.vb
    '//
    Private _AssemblyInfo As AssemblyInfo
    '//
    '// eigene 
    '//
    Private _RemoteServer As String
    Private _Type As eAppType
    Private _DiskVolume As String
    Private _AppData As System.IO.DirectoryInfo

    ''' <summary>
    ''' Resets every field before a constructor fills it. On Error Resume Next lets the reset keep
    ''' going past any error.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        '//
        '// class variablen zurücksetzen
        '//
        _AssemblyInfo = Nothing
        _RemoteServer = Nothing
        _Type = eAppType.Unset
        _DiskVolume = Nothing
        _AppData = Nothing
    End Sub

    ''' <summary>
    ''' Takes the root of the given directory and asks lib_DiskInfo for that drive's volume
    ''' information.
    ''' </summary>
    Private Function GetDiskVolume(ByVal ivAppDirectory As String) As String
        Try
            Dim dir As New System.IO.DirectoryInfo(ivAppDirectory)
            Dim objDrive As obj_DiskInfo = lib_DiskInfo.DriveInfo(dir.Root)
            If objDrive Is Nothing Then Exit Try
            If String.IsNullOrWhiteSpace(objDrive.VolumeInfo) Then Exit Try
            ' The volume is returned in lower case. A missing drive object, blank volume text or
            ' any exception gives Nothing instead.
            Return objDrive.VolumeInfo.ToLower
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
#End Region
End Class
