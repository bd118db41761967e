Imports Rhino.PlugIns
Imports xPoints4Rhino_Common

' The parts share global state (settings, the loaded plug-in), so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: PlugInDescription(DescriptionType.WebSite, "http://127.0.0.1:8765/")>

''' <summary>
''' Rhino's part in the tests: a plug-in of this assembly, loaded as the Common part's obj_PlugIn.
''' </summary>
Public Class TestPlugIn
    Inherits PlugIn
End Class

Module TestHost

    Public Function LoadCommon() As obj_PlugIn
        Rhino.RhinoDoc.ActiveDoc = New Rhino.RhinoDoc()
        MyOptions = New obj_Options()
        MyPlugin = New obj_PlugIn(New TestPlugIn(), New ApplicationServices.AssemblyInfo(GetType(TestPlugIn).Assembly))
        Return MyPlugin
    End Function

    ''' <summary>
    ''' Pumps the form's messages until the condition holds or ten seconds pass.
    ''' </summary>
    Public Function WaitFor(ByVal ivCondition As Func(Of Boolean)) As Boolean
        Dim lvUntil As Date = Now.AddSeconds(10)
        Do Until ivCondition() OrElse Now > lvUntil
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return ivCondition()
    End Function

    ''' <summary>
    ''' Answers the next modal dialog of type T, which the action opens, with ivAnswer.
    ''' </summary>
    Public Sub AnswerDialog(Of T As Form)(ByVal ivAction As Action, ByVal ivAnswer As Action(Of T))
        Dim lvFailure As Exception = Nothing
        Dim lvTimer As New Timer() With {.Interval = 50}
        AddHandler lvTimer.Tick, Sub()
                                     Dim lvDialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                     If lvDialog Is Nothing OrElse Not lvDialog.Visible Then Return
                                     lvTimer.Stop()
                                     Try
                                         ivAnswer(lvDialog)
                                     Catch ex As Exception
                                         lvFailure = ex
                                         lvDialog.Close()
                                     End Try
                                 End Sub
        lvTimer.Start()
        ivAction()
        lvTimer.Dispose()
        If lvFailure IsNot Nothing Then Throw lvFailure
    End Sub

End Module
