Imports System.Windows.Forms
Imports System.ComponentModel

Imports Rhino
Imports Rhino.Geometry
Imports Rhino.DocObjects
Imports Rhino.Commands

Imports torleRex


Friend Class wf_RepairCurves_Process

    '' INTERFACE
    '' OUTPUT
    Private _d As obj_RepairCurves
    Friend ReadOnly Property Data() As obj_RepairCurves
        Get
            Return _d
        End Get
    End Property
    ''' <summary>
    ''' Starts as "Cancel", so a dialog closed before the worker finishes reports a cancel. Callers
    ''' get "OK", "Cancel" or an error description.
    ''' </summary>
    Private _OutputFlag As String = "Cancel"
    Friend ReadOnly Property OutputFlag() As String
        Get
            Return _OutputFlag
        End Get
    End Property

    '' Private Variables
    Private _Tolerance As Double
    ''' <summary>
    ''' Must hold exactly two entries. Entry 0 becomes the caption and entry 1 the Cancel button
    ''' text. A passed list replaces them only when it has exactly two items.
    ''' </summary>
    Private _DialogText As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String) _
    (New String() {"'Computing...", "'Cancel"})

    '' Delegates
    '' ProgressBar /Label
    Public Delegate Sub lbProgress_Text_Delegate(ByVal iText As String)
    Public Delegate Sub pbProgress_Maximum_Delegate(ByVal iMaximum As Integer)
    Public Delegate Sub pbProgress_Value_Delegate(ByVal iValue As Integer)
    Public Delegate Sub pbProgress_Style_Delegate(ByVal iProgressBarStyle As ProgressBarStyle)


#Region " Contructors"

    ''' <summary>
    ''' Object Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal ivUD As obj_RepairCurves, ByVal ivTolerance As Double, ByVal ivDialogText As System.Collections.Generic.List(Of String))
        InitializeComponent()
        _d = ivUD
        _Tolerance = ivTolerance
        If ivDialogText IsNot Nothing AndAlso ivDialogText.Count = 2 Then
            _DialogText.Clear()
            _DialogText.AddRange(ivDialogText)
        End If
    End Sub
    ''' <summary>
    ''' Object Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal ivUD As obj_RepairCurves, ByVal ivTolerance As Double)
        InitializeComponent()
        _d = ivUD
        _Tolerance = ivTolerance
    End Sub

#End Region


#Region " EventHandlers"

    Private Sub wf_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Text = _DialogText(0)
        btCancel.Text = _DialogText(1)
        ' The worker starts on Load, so the join runs only while this dialog is shown.
        bkWorker.RunWorkerAsync()
    End Sub

    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btCancel.Click
        _OutputFlag = "Cancel"
        ' CancelAsync only requests cancellation. The form closes at once without waiting for the
        ' worker.
        If bkWorker.IsBusy Then bkWorker.CancelAsync()
        Me.Close()
    End Sub

#End Region


#Region " LoadProgressReport"

    ''  ===== LoadProgressReport =====
    Private Sub lbProgress_Text(ByVal iText As String)
        ' These setters touch controls directly, so a worker thread must reach them through Invoke
        ' with the matching delegate.
        lbProgress.Text = iText
        Me.Refresh()
    End Sub

    Private Sub pbProgress_Maximum(ByVal iMaximum As Integer)
        pbProgress.Maximum = iMaximum
    End Sub

    Private Sub pbProgress_Value(ByVal iValue As Integer)
        pbProgress.Value = iValue
        Me.Refresh()
    End Sub

    Private Sub pbProgress_Style(ByVal iProgressBarStyle As ProgressBarStyle)
        pbProgress.Style = iProgressBarStyle
        Me.Refresh()
    End Sub

#End Region


#Region " BackgroundReport"

    ''' <summary>
    ''' Runs on the worker thread. Any error jumps to ErrHandler, and its description becomes
    ''' OutputFlag.
    ''' </summary>
    Private Sub bkWorker_RunCommand_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles bkWorker.DoWork
        On Error GoTo ErrHandler

        Dim lTolerance As Double = _Tolerance

        Dim lCrv As Curve
        Dim lJoinedCurves() As Curve

        Dim lListOfOpenCrv As System.Collections.Generic.List(Of Curve) = New System.Collections.Generic.List(Of Curve)

        ' Geometry 
        Dim BoundBox As BoundingBox
        Dim BoundBox2 As BoundingBox
        Dim ObjAttr As ObjectAttributes = Nothing

        ' Collect all the Open Curves Selected
        For ix As Integer = 0 To _d.SelectedCurves.Count - 1

            lCrv = lib_Cast.Curve(_d.SelectedCurves(ix))

            If ix = 0 Then
                BoundBox = lCrv.GetBoundingBox(True)
            Else
                BoundBox2 = lCrv.GetBoundingBox(True)
                BoundBox.Union(BoundBox2)
            End If

            ' Open Curves
            lCrv = lib_Cast.Curve(_d.SelectedCurves(ix))
            ' Closed curves are left out of the join and never reach the output.
            If Not lCrv.IsClosed Then lListOfOpenCrv.Add(lCrv)

        Next

        ' NO Open Curve Found
        If lListOfOpenCrv.Count = 0 Then GoTo Finish

        ' Single Open Curve Found: nothing to join
        If lListOfOpenCrv.Count > 1 Then

            ' Multiple Open Curve Found

            Do

                ' Join
                lJoinedCurves = Rhino.Geometry.Curve.JoinCurves(lListOfOpenCrv, lTolerance)

                ' Joined Curves
                If lJoinedCurves IsNot Nothing AndAlso lJoinedCurves.Length > 0 Then

                    ' The next pass rejoins the pieces from this pass. If the join returns
                    ' nothing, the previous list is kept.
                    lListOfOpenCrv = New System.Collections.Generic.List(Of Curve)
                    For ixJ As Integer = 0 To lJoinedCurves.Length - 1
                        lListOfOpenCrv.Add(lJoinedCurves(ixJ))
                    Next

                End If

                ' Increase Tolerance
                lTolerance += _Tolerance

                ' Check if the tolerance reached the max
                If lTolerance > _d.MaxTolerance Then Exit Do

            Loop

        End If

        ' NO Curves where joined
        If lListOfOpenCrv.Count = 0 Then GoTo Finish

        ' Single Open Curve found
        If lListOfOpenCrv.Count = 1 Then
            If Not lListOfOpenCrv(0).IsClosed Then

                ' One open curve whose end gap is within MaxTolerance is closed. A failed close,
                ' or a wider gap, ends as Cancel.
                Dim lDistance As Double = lListOfOpenCrv(0).PointAtStart.DistanceTo(lListOfOpenCrv(0).PointAtEnd)
                If lDistance <= _d.MaxTolerance Then
                    If Not lListOfOpenCrv(0).MakeClosed(_d.MaxTolerance) Then GoTo Finish
                End If

            End If
        End If

        ' Output
        If lListOfOpenCrv.Count = 1 And Not bkWorker.CancellationPending Then

            ' OK only when exactly one closed curve remains and Cancel was not pressed. Several
            ' pieces, or a single open one, fall through to Cancel.
            If lListOfOpenCrv(0).IsClosed Then

                ' the first curve becomes a CLOSED Curve;
                ' following the others (as openCurves) will be Projected on the DeconstructionPlane and divided by the new Curve;
                ' following these one the not-Divided OpenCurves will be joined and returned to the Output;

                _d.ClosedCurve = lListOfOpenCrv(0).DuplicateCurve
                _OutputFlag = "OK"
                Exit Sub

            End If

        End If

Finish:
        _OutputFlag = "Cancel"
        Exit Sub

ErrHandler:
        ' OutputFlag holds the error text here, so anything other than "OK" must be treated as
        ' failure.
        _OutputFlag = Err.Description
    End Sub

    Private Sub bkWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles bkWorker.RunWorkerCompleted
        Me.Close()
    End Sub

#End Region

End Class
