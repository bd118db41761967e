' Gathers the curve objects from a selection and tries to turn them into one closed curve, which
' it keeps in ClosedCurve. Construction filters the input down to curve objects. Repair then
' closes a lone curve directly; for several curves, or one it cannot close, it hands this object
' to the wf_RepairCurves_Process dialog and reads the outcome from the dialog's OutputFlag.
Option Explicit On
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry


<System.Serializable()>
Public NotInheritable Class obj_RepairCurves
    Implements IDisposable

    Private _disposed As Boolean = False
    Dim _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    Private _MaxTolerance As Double
    Private _SelectedCurves As List(Of RhinoObject)
    Private _ClosedCurve As Curve


    ''' <summary>
    ''' Objects that are not curves are dropped. A Nothing list throws and leaves SelectedCurves
    ''' Nothing, so IsValid and Repair return False.
    ''' </summary>
    Public Sub New(ivObjects As List(Of RhinoObject))
        Try
            InitializeMe()

            For i As Integer = 0 To ivObjects.Count - 1
                If ivObjects(i).ObjectType = ObjectType.Curve Then
                    _SelectedCurves.Add(ivObjects(i))
                End If
            Next i

            Return
        Catch ex As Exception
        End Try

        _SelectedCurves = Nothing
    End Sub

    ''' <summary>
    ''' Ids are resolved in the active document, and ids not found there or objects that are not
    ''' curves are skipped.
    ''' </summary>
    Public Sub New(ivObjects As List(Of Guid))
        Try
            InitializeMe()

            For i As Integer = 0 To ivObjects.Count - 1
                Dim current As RhinoObject = RhinoDoc.ActiveDoc.Objects.Find(ivObjects(i))

                If current IsNot Nothing Then
                    If current.ObjectType = ObjectType.Curve Then
                        _SelectedCurves.Add(current)
                    End If
                End If
            Next i

            Return
        Catch ex As Exception
        End Try

        _SelectedCurves = Nothing
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Protected Sub Dispose(disposing As Boolean)
        If _disposed Then Return

        If disposing Then
            _handle.Dispose()
            ' Free any other managed objects here.
        End If

        ' Free any unmanaged objects here.
        _disposed = True
    End Sub


    Public Property MaxTolerance() As Double
        Get
            Return _MaxTolerance
        End Get
        Set(ByVal Value As Double)
            _MaxTolerance = Value
        End Set
    End Property

    Public Property SelectedCurves() As List(Of RhinoObject)
        Get
            Return _SelectedCurves
        End Get
        Set(ByVal Value As List(Of RhinoObject))
            _SelectedCurves = Value
        End Set
    End Property

    Public Property ClosedCurve() As Curve
        Get
            Return _ClosedCurve
        End Get
        Set(ByVal Value As Curve)
            _ClosedCurve = Value
        End Set
    End Property


    ''' <summary>
    ''' Requires at least one selected object, and each one must report valid.
    ''' </summary>
    Public Function IsValid(ivTolerance As Double) As Boolean
        Try
            If _SelectedCurves Is Nothing OrElse
                _SelectedCurves.Count = 0 Then
                Exit Try
            End If

            For i As Integer = 0 To _SelectedCurves.Count - 1
                If _SelectedCurves(i).IsValid = False Then
                    Exit Try
                End If
            Next i

            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    Public Function Repair(ivTolerance As Double) As Boolean
        Try
            If _SelectedCurves Is Nothing OrElse
                _SelectedCurves.Count = 0 Then
                Return False
            End If

            'Try repair alone curve
            If _SelectedCurves.Count = 1 And _SelectedCurves(0) IsNot Nothing Then
                ' A single curve that is already closed is duplicated as it is. Otherwise
                ' MakeClosed moves its end onto its start when the gap is within ivTolerance, for
                ' example a 0.005 gap with tolerance 0.01. If that also fails, the dialog below is
                ' still tried.
                Dim singleCurve As Curve = lib_Cast.Curve(_SelectedCurves(0))
                If singleCurve.IsClosed = True Then
                    _ClosedCurve = singleCurve.DuplicateCurve
                    Return True
                ElseIf singleCurve.MakeClosed(ivTolerance) = True Then
                    _ClosedCurve = singleCurve.DuplicateCurve
                    Return True
                End If
            End If


            'Try join curve segments
            Dim WF As New wf_RepairCurves_Process(Me, ivTolerance)
            ' ShowDialog blocks until the dialog closes. OK means success and Cancel means
            ' failure; any other non-empty flag also counts as success, while an empty one counts
            ' as failure. The dialog is disposed in each branch.
            WF.ShowDialog()

            If WF.OutputFlag = "OK" Then
                WF.Dispose()
                Return True

            ElseIf WF.OutputFlag = "Cancel" Then
                WF.Dispose()
                Return False

            Else
                Dim flag As String = WF.OutputFlag
                WF.Dispose()

                Return (flag.Length > 0)
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function


    Private Sub InitializeMe()
        On Error Resume Next

        ' The default maximum tolerance is ten times the active document's absolute tolerance, so
        ' 0.01 gives 0.1.
        _MaxTolerance = RhinoDoc.ActiveDoc.ModelAbsoluteTolerance * 10
        _SelectedCurves = New List(Of RhinoObject)
        _ClosedCurve = Nothing
    End Sub

End Class
