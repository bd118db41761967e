' Reads one burst of text from a named serial port on a background worker and hands it to callers
' through events. ReadCOM starts the worker, which opens a SerialPort at the current BaudRate and
' idles until cancellation. The DataReceived handler stores the buffered text in COMData, closes
' the port, cancels the worker and raises OnDataReceived. Failures inside the worker are sent as
' progress reports carrying the message, which surface as OnDataError.
Imports Microsoft.Win32.SafeHandles
Imports System.Threading
Imports System.IO.Ports
Imports System.ComponentModel
Partial Public NotInheritable Class obj_COMReader
    Implements IDisposable

#Region "Standard functions"

#End Region

#Region "IDisposable Support"
    Private _disposed As Boolean = False
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)

    ''' <summary>
    ''' Marks the object disposed first, then closes the port. If the worker is still looping, it
    ''' requests cancellation and waits half a second so DoWork can see CancellationPending before
    ''' the worker is disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        If Me._PortObject IsNot Nothing Then
            Me._PortObject.Close()
            Me._PortObject.Dispose()
        End If

        If _bk IsNot Nothing Then
            If _bk.IsBusy Then
                _bk.CancelAsync()
                Thread.Sleep(500)
            End If
            _bk.Dispose()
        End If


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
#End Region

    ''' <summary>
    ''' A blank or whitespace name leaves _Port as Nothing and skips InitializeMe, so no worker is
    ''' created and IsValid returns False.
    ''' </summary>
    Public Sub New(ByVal ivPort As String)
        Try
            If String.IsNullOrWhiteSpace(ivPort) Then GoTo GoES
            InitializeMe()

            _Port = ivPort
            Exit Sub
        Catch ex As Exception
        End Try
GoES:
        _Port = Nothing
    End Sub

#Region "Properties"

#End Region

    Public Event OnDataReceived()
    Public Event OnDataError(ByVal ovError As String)
    Public ReadOnly Property COMData As String
        Get
            Return _COMData
        End Get
    End Property

    Public Property BaudRate As Integer
        Get
            Return _BaudRate
        End Get
        Set(value As Integer)
            _BaudRate = value
        End Set
    End Property

    Public Function IsValid() As Boolean
        Try
            If _Port Is Nothing Then GoTo GoES
            Return True
        Catch ex As Exception
        End Try
GoES:
        Return False
    End Function

    Public Sub CancelReading()
        If _bk Is Nothing Then Exit Sub
        _bk.CancelAsync()
    End Sub
    ''' <summary>
    ''' Needs a valid instance, since _bk exists only after InitializeMe. BaudRate must be set
    ''' beforehand because the port is built inside DoWork.
    ''' </summary>
    Public Sub ReadCOM()
        _bk.RunWorkerAsync()
    End Sub


#Region "IO Port"
    Private WithEvents _PortObject As SerialPort

    ''' <summary>
    ''' Runs on the port's event thread and takes only what is buffered at that moment. Closing the
    ''' port and cancelling the worker ends the read after the first arrival.
    ''' </summary>
    Private Sub IncomingData(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs) Handles _PortObject.DataReceived
        Try
            _COMData = _PortObject.ReadExisting
            _PortObject.Close()
            _bk.CancelAsync()
            Thread.Sleep(500)

            RaiseEvent OnDataReceived()
        Catch ex As Exception
            RaiseEvent OnDataError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the port and keeps it open until the reading is cancelled; errors are reported as
    ''' progress with the message in UserState.
    ''' </summary>
    Private Sub DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Try
            _PortObject = New SerialPort(_Port, _BaudRate)
            _PortObject.Open()
            ' Polls every 100 ms. The port stays open only while this loop runs, so DataReceived
            ' can fire only during it.
            Do Until _bk.CancellationPending
                Thread.Sleep(100)
            Loop
        Catch ex As Exception
            _bk.ReportProgress(0, ex.Message)
        End Try
        Try
            ' Reached after cancellation or an error. IncomingData may already have closed the
            ' port, which is why IsOpen is checked.
            If _PortObject IsNot Nothing AndAlso _PortObject.IsOpen Then _PortObject.Close()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Initialize defaults"
    Private _COMData As String
    Private _BaudRate As Integer
    Private _bk As BackgroundWorker
    Private _Port As String
    Private Sub InitializeMe()
        On Error Resume Next

        _COMData = ""
        _BaudRate = 9600
        _bk = New BackgroundWorker
        _bk.WorkerReportsProgress = True
        _bk.WorkerSupportsCancellation = True
        AddHandler _bk.DoWork, AddressOf DoWork
        AddHandler _bk.ProgressChanged, AddressOf ProgressChanged
    End Sub

    ''' <summary>
    ''' UserState holds the exception message that DoWork passes to ReportProgress, its only caller.
    ''' </summary>
    Private Sub ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        RaiseEvent OnDataError(e.UserState.ToString)
    End Sub
#End Region


End Class
