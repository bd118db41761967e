Imports Rhino.PlugIns
Imports xPoints4Rhino_Common

' The parts share global state (settings, the loaded plug-in), so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestHost

    ''' <summary>
    ''' Rhino's part in the tests: loads the import plug-in as Rhino does, which sets the Common
    ''' part's MyOptions and MyPlugin.
    ''' </summary>
    Public Function LoadCommon() As obj_PlugIn
        Rhino.RhinoDoc.ActiveDoc = New Rhino.RhinoDoc()
        Dim lvError As String = Nothing
        If New xPoints4Rhino_Import.xPoints4RhinoPlugin().Load(lvError) <> LoadReturnCode.Success Then Throw New Exception(lvError)
        Return MyPlugin
    End Function

    ''' <summary>
    ''' Starts the site stand-in (stubs/WebSite/site) at the address the plug-ins name.
    ''' </summary>
    Public Function StartSite() As WebSite.obj_WebSite
        Return New WebSite.obj_WebSite(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/WebSite/site"), 8765)
    End Function

    ''' <summary>
    ''' Runs the action, which opens a message box, and answers it; returns the message.
    ''' </summary>
    Public Function AnswerMessage(ByVal ivAction As Action) As String
        Dim lvText As String = Nothing
        AnswerDialog(Of Form)(ivAction,
                              Sub(lvMessage)
                                  lvText = CStr(lvMessage.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(lvMessage))
                                  lvMessage.Close()
                              End Sub,
                              Function(lvMessage) lvMessage.GetType().DeclaringType Is GetType(MessageBox))
        Return lvText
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
    ''' Answers the next modal dialog of type T (the first that ivWhich accepts), which the action
    ''' opens, with ivAnswer.
    ''' </summary>
    Public Sub AnswerDialog(Of T As Form)(ByVal ivAction As Action, ByVal ivAnswer As Action(Of T), Optional ByVal ivWhich As Func(Of T, Boolean) = Nothing)
        Dim lvFailure As Exception = Nothing
        Dim lvTimer As New Timer() With {.Interval = 50}
        AddHandler lvTimer.Tick, Sub()
                                     Dim lvDialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(If(ivWhich, Function(f) True))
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

    ''' <summary>
    ''' Answers the next Open or Save file dialog, which the action opens, with the file name. Mono
    ''' shows a file dialog as a form of its own that holds the dialog's name box and OK button.
    ''' </summary>
    Public Sub AnswerFileDialog(ByVal ivAction As Action, ByVal ivFileName As String)
        Const lvFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        AnswerDialog(Of Form)(ivAction,
                              Sub(lvForm)
                                  Dim lvDialog As FileDialog = lvForm.GetType().GetField("owner", lvFlags).GetValue(lvForm)
                                  CType(GetType(FileDialog).GetField("fileNameComboBox", lvFlags).GetValue(lvDialog), ComboBox).Text = ivFileName
                                  CType(GetType(FileDialog).GetField("openSaveButton", lvFlags).GetValue(lvDialog), Button).PerformClick()
                              End Sub,
                              Function(lvForm) TypeOf lvForm.GetType().GetField("owner", lvFlags)?.GetValue(lvForm) Is FileDialog)
    End Sub

End Module
