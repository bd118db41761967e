Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports torleRex
Imports Microsoft.Win32.SafeHandles
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.UI

Public NotInheritable Class obj_ARMDevice : Implements IDisposable

#Region " API "

    ''' <summary>
    ''' The field order must match the structure the device library fills: status, baud, then port.
    ''' </summary>
    Structure device_status
        Public status As UInteger
        Public Baud As UInteger
        Public PortNumber As UInteger
    End Structure

    ''' <summary>
    ''' This first function initializes the process, it must be
    '''	called when the host window is created. Note that the
    '''	host window must be created and its message loop must be running before you call the ArmStart function. 
    ''' </summary>
    ''' <param name="hwnd">window handle of the top level window that owns the Microscribe OCX. 
    '''                   The Microscribe OCX uses this handle 
    '''                   to initialize the Timer service and the Custom Tip functionality.
    ''' </param>
    ''' <returns></returns>
    Private Declare Function ArmStart Lib "armdll64.dll" (hwnd As System.IntPtr) As Integer

    ''' <summary>
    ''' The ArmEnd function tears down the whole process and free any
    '''	allocated resources. 
    '''	You should assure it is called once in your 
    '''	application before exit.
    ''' </summary>
    Private Declare Sub ArmEnd Lib "armdll64.dll" ()

    ''' <summary>
    ''' The MicroScribe connector cable cannot be unique for every 
    '''	computer. Therefore you need a function to select the port. 
    '''	This function must be called before you can actually use the MicroScribe. 
    '''	The desired port number is passed to the function.You
    '''	must make this call EVERY TIME your application needs 
    '''	to connect to a MicroScribe device, even if the MicroScribe device has not been disconnected.
    ''' </summary>
    ''' <param name="port">port number
    ''' </param><param name="baud">baud number. If the baud is 0, use the default one
    ''' </param>
    ''' <returns></returns>
    Private Declare Function ArmConnect Lib "armdll64.dll" (port As Integer, baud As Long) As Integer

    ''' <summary>
    ''' Set the default update type.
    '''	
    '''	FULL = ARM_FULL = get location and orientation
    '''	READ = ARM_READ = get location only
    '''	PARTIAL = ARM_PARTIAL = speedy get location only
    ''' </summary>
    ''' <param name="type">ARM_FULL, ARM_READ,or ARM_PARTIAL</param>
    ''' <returns></returns>
    Private Declare Function ArmSetUpdate Lib "armdll64.dll" (type As Integer) As Integer

    Private Declare Sub ArmSetLengthUnits Lib "armdll64.dll" (type As Integer)

    Private Declare Sub ArmSetAngleUnits Lib "armdll64.dll" (type As Integer)

    ''' <summary>
    ''' One of the main advantages of the MicroScribe is that
    '''	you can reconfigure the "stylus" part to enable you to change
    '''	the end of the arm for special applications. In many 
    '''	cases you can change the length of the stylus to achieve your
    '''	needed geometry. 
    '''	Because of manufacturing tolerances, the actual length
    '''	of the arm with the stylus attached may vary. Therefore
    '''	we read the true value from memory (this is an "offset") and
    '''	add it to the length you specify.  This is done automatically
    '''	and is transparent to your program. 
    '''	You
    '''	can change the effective length of the stylus by
    '''	calling ArmCustomTip and passing it a value that you
    '''	want to ADD to the stylus length. That is, if you 
    '''	pass it a positive value it increases the effective length of the stylus, 
    '''	while pass it a negative value it effectively shortens
    '''	the stylus.  If you called ArmCustomTip with a 
    '''	value of 0.5, the last reported position would be the 
    '''	center of the cap nut so would effectively track a point 
    '''	.5" OUTWARD from the table.  If you called ArmCustomTip 
    '''	with a (negative) value of -1.2, the last reported 
    '''	position would be tracking a value inward 1.2" from the 
    '''	center of the cap nut or floating in space. 
    '''	The base distance
    '''	you can use depends on the model.  For more information
    '''	about the point the MicroScribe considers
    '''	the "stylus", read the user's manual for your device. 
    '''
    '''	The ArmCustomTip function takes in a Float value : 
    '''	it means that the unit is millimeters (or inches).
    '''	$Revision: 17 $
    '''	$Date: 10/21/03 11:24p $
    ''' </summary>
    ''' <param name="delta">amount to add to effective length of the stylus tip. Use negative 
    '''                    numbers to effectively 
    '''                    shorten the stylus
    ''' </param>
    Private Declare Sub ArmCustomTip Lib "armdll64.dll" (delta As Single)

    ''' <summary>
    ''' This function reads the current XYZ coordinates of 
    '''	the MicroScribe stylus. 
    ''' </summary>
    ''' <param name="pPosition">a reference to the length_3D structure. 
    '''						Before calling
    '''						the ArmGetTipPosition function you must initialize the structure
    '''						$Revision: 17 $
    '''						$Date: 10/21/03 11:24p $
    ''' </param>
    ''' <returns></returns>
    Private Declare Function ArmGetTipPosition Lib "armdll64.dll" (ByRef pPosition As length_3D) As Integer

    ''' <summary>
    ''' This function reads the current XYZ coordinates 
    '''	of the MicroScribe stylus.
    ''' </summary>
    ''' <param name="pAngles">a reference to the angle_3D structure,Before calling
    '''							the ArmGetTipOrientation function you must initialize
    '''                        the structure.
    '''							$Revision: 17 $ 
    '''							$Date: 10/21/03 11:24p $
    ''' </param>
    ''' <returns></returns>
    Private Declare Function ArmGetTipOrientation Lib "armdll64.dll" (ByRef pAngles As angle_3D) As Integer

    ''' <summary>
    ''' ArmGetTipOrientationUnitVector is a function that 
    '''	returns a vector representing the tip direction.
    ''' </summary>
    ''' <param name="pOrientationUnitVector"></param>
    ''' <returns></returns>
    Private Declare Function ArmGetTipOrientationUnitVector Lib "armdll64.dll" (ByRef pOrientationUnitVector As angle_3D) As Integer

    Private Declare Function ArmGetProductName Lib "armdll64.dll" (szProductName As StringBuilder, uiBufferLength As Integer) As Integer

    Private Declare Function ArmGetSerialNumber Lib "armdll64.dll" (szSerialNumber As StringBuilder, uiBufferLength As Integer) As Integer

    Private Declare Function ArmGetModelName Lib "armdll64.dll" (szModelName As StringBuilder, uiBufferLength As Integer) As Integer

    Private Declare Function ArmGetVersion Lib "armdll64.dll" (szArmDllVersionNumber As StringBuilder, szFirmwareVersionNumber As StringBuilder, uiBufferLength As Integer) As Integer

    Private Declare Function ArmGetNumButtons Lib "armdll64.dll" (ByRef piNumButtons As Long) As Integer

    ''' <summary>
    ''' ArmGetButtonsState is a function that shows the current state of each button on the device
    ''' </summary>
    ''' <param name="pdwButtonsState">unsigned long result: bits set based on button pushed</param>
    ''' <returns></returns>
    Private Declare Function ArmGetButtonsState Lib "armdll64.dll" (ByRef pdwButtonsState As ULong) As Integer

    Private Declare Function ArmGetDeviceStatus Lib "armdll64.dll" (ByRef pDeviceStatus As device_status) As Integer

    Private Declare Function ArmGetTipNameData Lib "armdll64.dll" (tipIndex As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As StringBuilder) As Integer
    Private Declare Function ArmSetTipProfile Lib "armdll64.dll" (tipIndex As Integer) As Integer

#End Region 'ArmDLL64 Declarations

    Public Const DeviceTolerance = 0.1
    Public Const RegistryKey As String = "Software\Revware\ArmDLL"

    Private _bk As BackgroundWorker

    Private Const ARM_SUCCESS As Integer = 0
    Private Const ARM_ALREADY_USED As Integer = -1
    Private Const ARM_NOT_ACCESSED As Integer = -2
    Private Const ARM_CANT_CONNECT As Integer = -3
    Private Const ARM_INVALID_PARENT As Integer = -4
    Private Const ARM_NOT_CONNECTED As Integer = -5
    Private Const ARM_BAD_PORTBAUD As Integer = -6
    Private Const ARM_OUTOFMEMORY As Integer = -7
    Private Const ARM_BUFFER_TOO_SMALL As Integer = -8
    Private Const ARM_INVALID_PARAM As Integer = -9
    Private Const ARM_DATA_ACCESS_ERROR As Integer = -10
    Private Const ARM_VERSION_NUMBER_NOT_AVAILABLE As Integer = -11
    Private Const ARM_WRONG_ERROR_HANDLER_TYPE As Integer = -12
    Private Const ARM_CANT_GET_NUMDOF As Integer = -13
    Private Const ARM_FULL As Integer = &H10
    Private Const ARM_INCHES As Integer = &H1        ' ; do length as inches
    Private Const ARM_MM As Integer = &H2        ' ; do length as mm
    Private Const ARM_DEGREES As Integer = &H1        ' ; do length as degrees
    Private Const ARM_RADIANS As Integer = &H2        ' ; do length as radian
    Private _DeviceButtons As List(Of obj_MouseButton)
    Private _disposed As Boolean = False
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)
    Private _ProductName As String = ""
    Private _SerialNumber As String = ""
    Private _ModelName As String = ""
    Private _SDKVersion As String = ""
    Private _Firmware As String = ""
    Private _Connection As eConnection = eConnection.Disconnected
    Private _Location As Point3d = Point3d.Origin
    Private _Direction As Vector3d = Vector3d.ZAxis
    Private _TipProfile As String

    Public Sub New()
        ' Errors from InitializeMe are ignored, and no handlers are attached yet when its events
        ' are raised.
        On Error Resume Next
        Call InitializeMe()
    End Sub

#Region "IDisposable Section"

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(disposing As Boolean)
        If _disposed Then
            Return
        End If

        ' Only _handle is released. Disposing neither stops the worker nor calls ArmEnd;
        ' Disconnect does both.
        If disposing Then
            _handle.Dispose()
        End If

        _disposed = True
    End Sub

#End Region 'IDisposable Section

#Region " Public Properties "

    Public ReadOnly Property ProductName As String
        Get
            Return _ProductName
        End Get
    End Property

    Public ReadOnly Property SerialNumber As String
        Get
            Return _SerialNumber
        End Get
    End Property

    Public ReadOnly Property ModelName As String
        Get
            Return _ModelName
        End Get
    End Property

    Public ReadOnly Property SDKVersion As String
        Get
            Return _SDKVersion
        End Get
    End Property

    Public ReadOnly Property Firmware As String
        Get
            Return _Firmware
        End Get
    End Property

    Public ReadOnly Property Connection As eConnection
        Get
            Return _Connection
        End Get
    End Property

    Public ReadOnly Property Location As Point3d
        Get
            Return _Location
        End Get
    End Property

    Public ReadOnly Property Direction As Vector3d
        Get
            Return _Direction
        End Get
    End Property

    Public Property TipProfile As String
        Get
            Return _TipProfile
        End Get
        Set(value As String)
            _TipProfile = value
        End Set
    End Property

#End Region 'Public Properties

#Region " Public Methods "

    Public Sub Connect(hwnd As IntPtr)
        On Error GoTo CONNECT_ERR

        ' Any earlier worker is cancelled and ArmEnd is called before the device is started again.
        If Not _bk Is Nothing Then
            Call Disconnect()
        End If

        Call InitializeMe()

        ' The window handle must belong to a window whose message loop is already running. A
        ' nonzero return at any step goes to CONNECT_ERR, which calls Disconnect to reset state
        ' and end the session.
        Dim iRet As Integer = ArmStart(hwnd)
        If iRet <> 0 Then
            GoTo CONNECT_ERR
        End If

        ' Port 0 and baud 0; a baud of 0 selects the default.
        iRet = ArmConnect(0, 0)
        If iRet <> 0 Then
            GoTo CONNECT_ERR
        End If

        Dim sb As StringBuilder
        ' Each text buffer holds 32 characters, and its capacity is passed as the buffer length.
        sb = New StringBuilder(32)
        iRet = ArmGetProductName(sb, sb.Capacity)
        If iRet <> 0 Then
            GoTo CONNECT_ERR
        End If
        _ProductName = sb.ToString()

        sb = New StringBuilder(32)
        iRet = ArmGetSerialNumber(sb, sb.Capacity)
        If iRet <> 0 Then
            GoTo CONNECT_ERR
        End If
        _SerialNumber = sb.ToString()

        sb = New StringBuilder(32)
        iRet = ArmGetModelName(sb, sb.Capacity)
        If iRet <> 0 Then
            GoTo CONNECT_ERR
        End If
        _ModelName = sb.ToString()

        Dim sbFirmware As StringBuilder
        sb = New StringBuilder(32)
        sbFirmware = New StringBuilder(32)
        iRet = ArmGetVersion(sb, sbFirmware, sb.Capacity)
        If iRet <> 0 Then
            GoTo CONNECT_ERR
        End If
        _SDKVersion = sb.ToString
        _Firmware = sbFirmware.ToString

        ' Units are set before the update mode, so positions arrive in millimetres and
        ' DeviceTolerance is 0.1 mm.
        ArmSetLengthUnits(ARM_MM)
        ArmSetAngleUnits(ARM_RADIANS)
        iRet = ArmSetUpdate(ARM_FULL)
        If iRet <> 0 Then
            GoTo CONNECT_ERR
        End If

        ' Raised once the identity strings are filled in, before polling begins.
        RaiseEvent OnDeviceChanged()

        ' The worker is created only after every setup call has succeeded.
        _bk = New BackgroundWorker()
        _bk.WorkerReportsProgress = True
        _bk.WorkerSupportsCancellation = True
        AddHandler _bk.DoWork, AddressOf DoWork
        AddHandler _bk.ProgressChanged, AddressOf ProgressChanged
        AddHandler _bk.RunWorkerCompleted, AddressOf RunWorkerCompleted
        _bk.RunWorkerAsync()

        Exit Sub

CONNECT_ERR:

        Call Disconnect()

    End Sub

    Public Function Disconnect() As Boolean
        Try
            If Not _bk Is Nothing Then
                _bk.CancelAsync()
            End If

            ' ArmEnd is called even when ArmStart never succeeded.
            Call ArmEnd()
            Call InitializeMe()
            Call ResetPosition()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function ListTipKeys() As List(Of String)
        On Error GoTo TipKeysListErr

        Dim list As List(Of String)

        ' Each subkey under HKCU\Software\Revware\ArmDLL is treated as a device serial number. A
        ' missing or empty key returns Nothing.
        list = lib_Registry.ListSubKeys(Microsoft.Win32.Registry.CurrentUser, RegistryKey)
        If list Is Nothing OrElse list.Count = 0 Then
            GoTo TipKeysListErr
        End If

        Return list

TipKeysListErr:

        Return Nothing

    End Function

    ''' <summary>
    ''' The serial number is in and out. Nothing, or an unknown serial, selects the first key, and
    ''' the chosen key is written back. On any failure it is set to Nothing and a single "Default"
    ''' entry is returned.
    ''' </summary>
    Public Shared Function ListTipProfiles(ByRef iovSerialNumber As String) As List(Of String)
        On Error GoTo TipProfilesErr

        Dim list As List(Of String)
        list = ListTipKeys()
        If list Is Nothing OrElse list.Count = 0 Then
            GoTo TipProfilesErr
        End If

        Dim index As Integer = 0
        If Not iovSerialNumber Is Nothing Then
            index = list.IndexOf(iovSerialNumber)
            If index < 0 Then
                index = 0
            End If
        End If

        iovSerialNumber = list(index)

        index = list.IndexOf(iovSerialNumber)
        If index < 0 Then
            index = 0
        End If

        Dim key As String = "Software\Revware\ArmDLL\" + list(index)
        Dim profiles As List(Of String) = lib_Registry.ListSubKeys(Microsoft.Win32.Registry.CurrentUser, key)
        ' If ListSubKeys returns Nothing, Count raises an error and execution reaches
        ' TipProfilesErr.
        If profiles.Count = 0 Then
            GoTo TipProfilesErr
        End If

        Dim list1 As New List(Of String)
        For c As Integer = 0 To profiles.Count - 1
            Dim subkey As String = key + "\" + profiles(c)
            Dim values As List(Of String) = lib_Registry.ListValues(Microsoft.Win32.Registry.CurrentUser, subkey)
            ' Only subkeys with a "Tip Name" value contribute, and their order follows
            ' ListSubKeys.
            If values.IndexOf("Tip Name") >= 0 Then
                Dim value As String = lib_Registry.GetValue(Microsoft.Win32.Registry.CurrentUser, subkey, "Tip Name")
                If Not value Is Nothing Then
                    list1.Add(value.ToString)
                End If
            End If
        Next

        Return list1

TipProfilesErr:

        iovSerialNumber = Nothing

        Dim list2 As New List(Of String) From {
            "Default"
        }

        Return list2
    End Function

    ''' <summary>
    ''' Returns the "Current Tip" value for the given serial, or Nothing when reading fails.
    ''' </summary>
    Public Shared Function ActiveTipProfile(ivSerialNumber As String) As String
        On Error GoTo TipProfileErr

        Dim key As String = "Software\Revware\ArmDLL\" + ivSerialNumber
        Return lib_Registry.GetValue(Microsoft.Win32.Registry.CurrentUser, key, "Current Tip")

TipProfileErr:

        Return Nothing

    End Function

#Region " Events "

    Public Event OnDeviceChanged()

    Public Event OnConnectionChanged(ovConnection As eConnection)
    Public Event OnLocationChanged(ovPoint3d As Point3d)
    Public Event OnDirectionChanged(ovVector3d As Vector3d)
    Public Event OnButtonChanged(ovIndex As Integer, ovButtonState As ButtonState, ovClickType As obj_MouseButton.eClickType)

#End Region 'Events

#End Region 'Public Methods

#Region " Private Methods "

#Region " Background Worker "

    Private _LastIncomingLocation As Point3d = Point3d.Origin
    Private _LastIncomingDirection As Vector3d = Vector3d.ZAxis
    Private _LastDeviceStatus As device_status

    Private Sub DoWork(sender As Object, e As DoWorkEventArgs)
        On Error GoTo WORKER_ERR

        ' The last status starts at zero, so the first reading counts as a change only when its
        ' status, port or baud is nonzero.
        _LastDeviceStatus = New device_status()

        Dim bStarted As Boolean = False

        Dim lErrorCount As Integer = 0
        Dim bLastReportFailed As Boolean = False
        Dim iRet As Integer
        Do

            ' Cancellation is checked at the start and at the end of each pass, so at most one
            ' pass of device calls runs after CancelAsync.
            If _bk.CancellationPending Then
                Exit Do
            End If

            Dim iFailed As Integer = 0


            'DEVICE STATUS

            Dim ds As New device_status()

            iRet = ArmGetDeviceStatus(ds)
            If iRet <> 0 Then
                iFailed += 1
            Else
                ' Only a change in status, port or baud reaches this block. Statuses 1 and 2 leave
                ' _Connection as it was but still report ConnectionChanged.
                If ds.status <> _LastDeviceStatus.status _
                OrElse ds.PortNumber <> _LastDeviceStatus.PortNumber _
                OrElse ds.Baud <> _LastDeviceStatus.Baud Then

                    If ds.status = 0 Then
                        _Connection = eConnection.Disconnected
                    ElseIf ds.status = 1 Then
                    ElseIf ds.status = 2 Then
                    ElseIf ds.status = 3 Then
                        _Connection = eConnection.Connected
                    End If

                    'Raise event for connection
                    _bk.ReportProgress(0, "ConnectionChanged")

                    _LastDeviceStatus.status = ds.status
                    _LastDeviceStatus.PortNumber = ds.PortNumber
                    _LastDeviceStatus.Baud = ds.Baud

                    ' Leaving the loop raises RunWorkerCompleted, which calls Disconnect.
                    If _Connection = eConnection.Disconnected Then
                        Exit Do
                    End If
                End If


                'POSITION

                Dim pos As New length_3D()
                iRet = ArmGetTipPosition(pos)
                If iRet <> 0 Then
                    iFailed += 1
                Else
                    Dim location As New Point3d(pos.x, pos.y, pos.z)
                    ' Movement is measured against the last reported point, not the previous
                    ' reading, so slow drift adds up until it passes DeviceTolerance. For example,
                    ' 10.00 → 10.05 → 10.11 on X fires once, at 10.11.
                    If location.DistanceTo(_LastIncomingLocation) > DeviceTolerance Then
                        ' The first jump away from the startup origin does not set bStarted. Ready
                        ' needs a second move beyond the tolerance, from a point already off the
                        ' origin.
                        If _LastIncomingLocation.DistanceTo(Point3d.Origin) > DeviceTolerance Then
                            bStarted = True
                        End If

                        _Location = New Point3d(location)
                        _LastIncomingLocation = New Point3d(location)

                        'Raise event for location
                        _bk.ReportProgress(0, "LocationChanged")
                    End If

                    'DIRECTION

                    Dim arm_direction As New angle_3D()
                    iRet = ArmGetTipOrientationUnitVector(arm_direction)
                    If iRet <> 0 Then
                        iFailed += 1
                    Else
                        Dim direction As Vector3d = New Vector3d(arm_direction.x, arm_direction.y, arm_direction.z)
                        ' Unlike location, no tolerance applies here: any nonzero angle counts as
                        ' a change. Both the stored and the reported vectors are the reverse of
                        ' the vector the device returns.
                        Dim angle As Double = Vector3d.VectorAngle(direction, _LastIncomingDirection)
                        If angle <> 0 Then
                            direction.Reverse()
                            _Direction = New Vector3d(direction)
                            _LastIncomingDirection = New Vector3d(direction)

                            'Raise event for direction
                            _bk.ReportProgress(0, "DirectionChanged")
                        End If

                        'BUTTONS

                        Dim button As ULong
                        iRet = ArmGetButtonsState(button)
                        ' A nonzero value is used directly as an index into _LastButtonStates and,
                        ' through the message, into _DeviceButtons, so it must fit both lists.
                        If button <> 0 Then
                            If _LastButtonStates(CInt(button)) <> ButtonState.Pushed Then
                                _LastButtonStates(CInt(button)) = ButtonState.Pushed
                                ' The message format is "ButtonChanged-<index>-<1 pushed|0
                                ' released>". ProgressChanged splits it on '-', so the index must
                                ' not contain that character.
                                _bk.ReportProgress(0, "ButtonChanged-" + button.ToString + "-1")
                            End If

                            ' ListTipProfiles takes the serial number by reference and can rewrite
                            ' _SerialNumber with the first registry key, or set it to Nothing on
                            ' failure. The profile's position in that list is passed to
                            ' ArmSetTipProfile as the tip index. An exception here jumps to
                            ' WORKER_ERR, which ends the loop and leads to a disconnect.
                            If button = 8 Then
                                Dim list As List(Of String) = ListTipProfiles(_SerialNumber)
                                Dim index As Integer = list.IndexOf(_TipProfile)
                                If index <= 0 Then
                                    index = 0
                                End If
                                iRet = ArmSetTipProfile(index)
                                If iRet <> 0 Then
                                    Throw New Exception()
                                End If
                            End If
                        Else

                            ' When no button reads as down, every button still marked Pushed is
                            ' reported released, each under its own index.
                            For i = 0 To _LastButtonStates.Count - 1
                                If _LastButtonStates(i) = ButtonState.Pushed Then
                                    _LastButtonStates(i) = ButtonState.Normal
                                    _bk.ReportProgress(0, "ButtonChanged-" + i.ToString + "-0")
                                End If
                            Next

                        End If

                    End If

                End If

            End If

            'When finished for iteration
            If iFailed = 0 Then
                lErrorCount = 0
            End If

            ' lErrorCount counts consecutive passes with at least one failed call, and any fully
            ' successful pass resets it to zero. Eleven failing passes in a row, at least 550 ms
            ' with the sleep, end the loop.
            If iFailed > 0 Then
                lErrorCount += 1
            End If

            If lErrorCount > 10 Then
                Exit Do
            End If

            ' bStarted is never cleared inside the loop, so a later status change to 3 sets
            ' Connected and is followed in the same pass by Ready again.
            If bStarted And Not _Connection = eConnection.Ready Then
                _Connection = eConnection.Ready

                'Raise event connection
                _bk.ReportProgress(0, "ConnectionChanged")
            End If

            ' The 50 ms pause limits polling to about 20 passes per second.
            System.Threading.Thread.Sleep(50)

        Loop While Not _bk.CancellationPending

        Exit Sub
WORKER_ERR:

    End Sub

    ''' <summary>
    ''' Nine entries, indexes 0 to 8, so button value 8 has a slot.
    ''' </summary>
    Private _LastButtonStates As New List(Of ButtonState) From {
        ButtonState.Normal,
        ButtonState.Normal,
        ButtonState.Normal,
        ButtonState.Normal,
        ButtonState.Normal,
        ButtonState.Normal,
        ButtonState.Normal,
        ButtonState.Normal,
        ButtonState.Normal
    }

    ''' <summary>
    ''' BackgroundWorker raises this on the synchronization context that was current at
    ''' RunWorkerAsync. When Connect runs on the UI thread, all device events are raised on the UI
    ''' thread.
    ''' </summary>
    Private Sub ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        On Error GoTo ProgressErr

        Dim message As String = e.UserState.ToString

        If message = "ConnectionChanged" Then
            ' Any state other than Ready resets location to the origin and direction to Z before
            ' listeners hear of the change.
            If Not _Connection = eConnection.Ready Then
                Call ResetPosition()
            End If
            RaiseEvent OnConnectionChanged(_Connection)
        ElseIf message = "LocationChanged" Then
            RaiseEvent OnLocationChanged(_Location)
        ElseIf message = "DirectionChanged" Then
            RaiseEvent OnDirectionChanged(_Direction)
        ElseIf message.IndexOf("ButtonChanged") >= 0 Then
            Dim a() As String = message.Split("-"c)
            Dim index As Integer = CInt(a(1))
            If a(2) = "0" Then
                _DeviceButtons(index).SetClickEnd()
                RaiseEvent OnButtonChanged(index, ButtonState.Normal, _DeviceButtons(index).ClickType)
            Else
                _DeviceButtons(index).SetClickStart()
                ' A press reports no click type. The click type is known only after SetClickEnd on
                ' release.
                RaiseEvent OnButtonChanged(index, ButtonState.Pushed, Nothing)
            End If
        End If

        Exit Sub
ProgressErr:
    End Sub

    ''' <summary>
    ''' Every way the loop ends (cancellation, status 0, the error limit or an exception) comes here
    ''' and disconnects. _bk is not cleared, so the next Connect calls Disconnect first.
    ''' </summary>
    Private Sub RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        On Error GoTo CompletedErr

        Call Disconnect()
        _bk.Dispose()

        Exit Sub
CompletedErr:

    End Sub

#End Region 'Background Worker

    Private Sub InitializeMe()
        On Error Resume Next

        _ProductName = ""
        _SerialNumber = ""
        _ModelName = ""
        _SDKVersion = ""
        _Firmware = ""

        ' Eight buttons, indexes 0 to 7. They are recreated on every reset, which clears any click
        ' in progress.
        _DeviceButtons = New List(Of obj_MouseButton) From {
            New obj_MouseButton(),
            New obj_MouseButton(),
            New obj_MouseButton(),
            New obj_MouseButton(),
            New obj_MouseButton(),
            New obj_MouseButton(),
            New obj_MouseButton(),
            New obj_MouseButton()
        }

        ' Connect and Disconnect both pass through here, so listeners always see empty identity
        ' strings and Disconnected before a new session.
        RaiseEvent OnDeviceChanged()

        _Connection = eConnection.Disconnected
        RaiseEvent OnConnectionChanged(_Connection)

        Call ResetPosition()
    End Sub

    Private Sub ResetPosition()
        _Location = Point3d.Origin
        RaiseEvent OnLocationChanged(_Location)

        _Direction = Vector3d.ZAxis
        RaiseEvent OnDirectionChanged(_Direction)
    End Sub

#End Region 'Private Methods

End Class
