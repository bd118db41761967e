' Tests several Windows Forms dialogs of the plug-in against a site started for each test, driving
' them with clicks and the helpers AnswerMessage, AnswerDialog and WaitFor. The field initializers
' start the site and load the plug-in each time the class is constructed. xUnit constructs it once
' per test and calls Dispose afterwards, which disposes the site and resets both settings stores.
' That reset keeps stored values written by one test, such as the login error counter or the news
' update time, from reaching the next.
Imports torleRex
Imports xPoints4Rhino_Common

Public Class WebFormTests
    Implements IDisposable

    Private ReadOnly _Site As WebSite.obj_WebSite = StartSite()
    Private ReadOnly _PlugIn As obj_PlugIn = LoadCommon()

    Public Sub Dispose() Implements IDisposable.Dispose
        _Site.Dispose()
        torleRex.My.MySettings.Default.Reset()
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
    End Sub

    <Fact>
    Public Sub OptionsCheckUpdatesShowsTheServedAnswer()
        Using lvForm As New wf_Options(_PlugIn, MyOptions)
            lvForm.Show()
            Dim lvMessage As String = AnswerMessage(Sub()
                                                        lvForm.btCheckUpdates.PerformClick()
                                                        ' The click runs inside AnswerMessage, which returns
                                                        ' the text of the message it answers. The wait keeps
                                                        ' the action open until the button is enabled again
                                                        ' and only one form is open, which the test treats
                                                        ' as the end of the check.
                                                        WaitFor(Function() lvForm.btCheckUpdates.Enabled AndAlso Application.OpenForms.Count = 1)
                                                    End Sub)
            Assert.Equal("There is a new SR available." & Environment.NewLine & "Do you want to download it?", lvMessage)
        End Using
    End Sub

    <Fact>
    Public Sub AboutFetchesTheNewsAndShowsItsLinks()
        ' Removing the stored news page makes the first About form start without it, so its own
        ' fetch is what sets the news update time awaited below.
        Dim lvNews As New FileInfo(Path.Combine(_PlugIn.AppInfo.AppData.FullName, "Web", "news.html"))
        If lvNews.Exists Then lvNews.Delete()
        Using lvForm As New wf_About(_PlugIn)
            lvForm.Show()
            ' WaitFor's result is asserted, so the test fails if the news time stays empty or the
            ' licence text keeps its placeholder.
            Assert.True(WaitFor(Function() xPoints4Rhino_Common.My.MySettings.Default.wf_About_LastNewsUpdate <> "" AndAlso lvForm.lbLicenseInfo.Text <> "Please wait..."))
        End Using
        Using lvForm As New wf_About(_PlugIn)
            lvForm.Show()
            ' Each link is read as its text and its Tag joined by a space, in the order the panel
            ' holds the controls, and the list is joined with semicolons for one comparison.
            Dim lvLinks = lvForm.scMain.Panel2.Controls.OfType(Of LinkLabel)().Select(Function(l) l.Text & " " & CStr(l.Tag))
            Assert.Equal("Import help http://127.0.0.1:8765/xpoints4rhinoimport/1/help/;Export help http://127.0.0.1:8765/xpoints4rhinoexport/1/help/", String.Join(";", lvLinks))
            WaitFor(Function() lvForm.lbLicenseInfo.Text <> "Please wait...")
        End Using
    End Sub

    <Fact>
    Public Sub LicenceRequestsNeedAMailAddress()
        Using lvForm As New wf_LicenseRequest_Evaluation(_PlugIn.License, obj_PlugIn.UsageList())
            lvForm.Show()
            ' Submit stays disabled for an empty address and for text that is not a mail address,
            ' and is enabled only once a full address is typed.
            Assert.False(lvForm.btSubmit.Enabled)
            lvForm.tbEmail.Text = "not a mail"
            Assert.False(lvForm.btSubmit.Enabled)
            lvForm.tbEmail.Text = "user@example.com"
            Assert.True(lvForm.btSubmit.Enabled)
        End Using

        Using lvAbout As New wf_About(_PlugIn)
            lvAbout.Show()
            WaitFor(Function() lvAbout.lbLicenseInfo.Text <> "Please wait...")
            ' The button click opens the commercial request form. The handler checks its caption,
            ' shows that an address ending in @ still leaves submit disabled, and cancels.
            AnswerDialog(Of wf_LicenseRequest_Commercial)(Sub() lvAbout.btBuyLicense.PerformClick(),
                                                          Sub(lvForm)
                                                              Assert.Equal("Commercial License Request", lvForm.Text)
                                                              lvForm.tbEmail.Text = "user@"
                                                              Assert.False(lvForm.btSubmit.Enabled)
                                                              lvForm.btCancel.PerformClick()
                                                          End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AdministratorLoginRefusesAWrongPasswordAndOpensTheTools()
        Using lvForm As New wf_Options(_PlugIn, MyOptions)
            lvForm.Show()
            ' Clicks the login control by invoking the non-public Control.OnClick through
            ' reflection, which raises Click without needing PerformClick, then fills in and
            ' confirms the login dialog with the given password.
            Dim lvLogin = Sub(ivPassword As String) AnswerDialog(Of wf_AdministratorLogin)(
                Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lvForm.pbAdminLogin, {EventArgs.Empty}),
                Sub(lvDialog)
                    lvDialog.tbUsername.Text = "admin"
                    lvDialog.tbPassword.Text = ivPassword
                    lvDialog.btOK.PerformClick()
                End Sub)

            Assert.Equal("Invalid access", AnswerMessage(Sub() lvLogin("wrong")))
            Assert.Equal(1, torleRex.My.MySettings.Default.sys_LoginErrorCounter)

            Dim lvTools As String = Nothing
            ' With the accepted password the dialog that opens is wf_LicenseTools, picked out by
            ' type name because it is handled as a plain Form. The successful login sets the
            ' counter back to 0.
            AnswerDialog(Of Form)(Sub() lvLogin("<ADMIN_PASSWORD>"),
                                  Sub(lvDialog)
                                      lvTools = lvDialog.GetType().Name
                                      lvDialog.Close()
                                  End Sub,
                                  Function(lvDialog) lvDialog.GetType().Name = "wf_LicenseTools")
            Assert.Equal("wf_LicenseTools", lvTools)
            Assert.Equal(0, torleRex.My.MySettings.Default.sys_LoginErrorCounter)

            ' After three wrong logins even the right password is refused.
            torleRex.My.MySettings.Default.sys_LoginErrorCounter = 3
            ' Cleared so that the check after this step only sees a tools form opened by the
            ' locked login.
            lvTools = Nothing
            ' The locked login is answered inside the outer AnswerDialog, so any tools form opened
            ' despite the lock would be recorded in lvTools.
            AnswerDialog(Of Form)(Sub() Assert.Equal("The access is locked", AnswerMessage(Sub() lvLogin("<ADMIN_PASSWORD>"))),
                                  Sub(lvDialog)
                                      lvTools = lvDialog.GetType().Name
                                      lvDialog.Close()
                                  End Sub,
                                  Function(lvDialog) lvDialog.GetType().Name = "wf_LicenseTools")
            Assert.Null(lvTools)
        End Using
    End Sub

End Class
