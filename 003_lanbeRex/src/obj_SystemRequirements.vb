''' <summary>
''' Stores the minimum host version and checks it against the running host.
''' </summary>
Public NotInheritable Class obj_SystemRequirements : Implements IDisposable
    ' Dispose
    Private _disposed As Boolean = False
    Private _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True) 'Instantiate a SafeHandle instance.
#Region "Fields"
    Private _RhVersion As System.Version
#End Region
#Region "Constructors"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="obj_SystemRequirements"/> class.
    ''' </summary>
    ''' <param name="item">The velrivia System Requirements.</param>
    Public Sub New(ByVal item As obj_SystemRequirements)
        Try
            InitializeMe()
            ' A Nothing item leaves the version Nothing. An item whose version is Nothing throws,
            ' and the exception is caught.
            If item IsNot Nothing Then _RhVersion = New System.Version(item.RhVersion.ToString)
            Exit Sub
        Catch ex As Exception
        End Try
        ' Reached only after an exception, so IsValid then returns False.
        _RhVersion = Nothing
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="obj_SystemRequirements"/> class.
    ''' </summary>
    ''' <param name="ivRhVersion">The version.</param>
    Public Sub New(ivRhVersion As System.Version)
        Try
            InitializeMe()
            ' A Nothing argument throws here and ends up as a Nothing version.
            _RhVersion = New System.Version(ivRhVersion.ToString)
            Exit Sub
        Catch ex As Exception
        End Try
        _RhVersion = Nothing
    End Sub
#End Region
#Region "Disposers"
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Sub Dispose(disposing As Boolean)
        If _disposed Then Return
        If disposing Then _handle.Dispose()
        _disposed = True
    End Sub
#End Region
#Region "Exposed Functions"
    ''' <summary>
    ''' Determines whether this configuration is valid.
    ''' </summary>
    ''' <returns><c>true</c> if this configuration is valid; otherwise, <c>false</c>.</returns>
    Public Function IsValid() As Boolean
        Try
            If _RhVersion Is Nothing Then Return False
            Dim ovVersion As Version = Nothing
            If Not Version.TryParse(_RhVersion.ToString, ovVersion) Then Return False
            'Version missmatch
            If Not Rhino.RhinoApp.Version.Major = _RhVersion.Major Then Return False
            ' Minor is a minimum, and build and revision are ignored. For example, 7.4 passes on
            ' 7.4 and 7.21 but fails on 7.3.
            If _RhVersion.Minor > Rhino.RhinoApp.Version.Minor Then Return False
            Return True
        Catch ex As Exception
        End Try
        ' Any exception counts as not valid.
        Return False
    End Function
#End Region
#Region "Readonly Properties"
    ''' <summary>
    ''' Gets the version of RhinoCommon target.
    ''' </summary>
    ''' <value>The version.</value>
    Public ReadOnly Property RhVersion As Version
        Get
            Return _RhVersion
        End Get
    End Property
#End Region
#Region "Private Functions"
    ''' <summary>
    ''' Initializes me.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        _RhVersion = Nothing
    End Sub
#End Region
    End Class
