' The example host. Rhino can't run here, so this program does Rhino's part for both plug-ins
' through the stand-in: it creates the document, loads the plug-ins, offers their file types, reads,
' writes and opens their options, then shuts them down. It is also the libraries' example: the
' Common part's Options and About dialogs and a lanbeRex grading table. Nobody can click under
' Xvfb, so each dialog the program opens is printed and closed after a few seconds.
Imports System.IO
Imports Rhino
Imports Rhino.FileIO
Imports Rhino.PlugIns
Imports xPoints4Rhino_Common

Module md_Example

    Private Const cUsage As String = "Usage: Example.exe [import FILE | export FILE [selected] | import-options | export-options | options | about | grading FILE]"

    Public Function Main(ByVal ivArgs() As String) As Integer
        Dim lvDoc As New RhinoDoc()
        Dim lvImport As New xPoints4Rhino_Import.xPoints4RhinoPlugin()
        Dim lvExport As New xPoints4Rhino_Export.xPoints4RhinoPlugin()
        For Each lvPlugIn As PlugIn In {lvImport, lvExport}
            Dim lvError As String = Nothing
            If lvPlugIn.Load(lvError) <> LoadReturnCode.Success Then
                Console.WriteLine(lvPlugIn.Assembly.GetName().Name & " failed to load: " & lvError)
                Return 1
            End If
        Next
        PrintFileTypes("Import", lvImport.GetFileTypes(New FileReadOptions()))
        PrintFileTypes("Export", lvExport.GetFileTypes(New FileWriteOptions()))

        Dim lvCommand As String = If(ivArgs.Length > 0, ivArgs(0), "")
        Dim lvFile As String = If(ivArgs.Length > 1, Path.GetFullPath(ivArgs(1)), Nothing)
        Dim lvResult As Integer = 0
        Dim lvTimer As New Timer() With {.Interval = 3000}
        AddHandler lvTimer.Tick, AddressOf CloseDialogs
        lvTimer.Start()
        Select Case lvCommand
            Case ""
            Case "import"
                Console.WriteLine("ReadFile " & lvFile & ": " & lvImport.Read(lvFile, 0, lvDoc, New FileReadOptions()).ToString)
                Console.WriteLine("Objects in the document: " & lvDoc.Objects.GetObjectList(DocObjects.ObjectType.AnyObject).Count())
            Case "export"
                Dim lvOptions As New FileWriteOptions() With {.WriteSelectedObjectsOnly = ivArgs.Length > 2 AndAlso ivArgs(2) = "selected"}
                Console.WriteLine("WriteFile " & lvFile & ": " & lvExport.Write(lvFile, 0, lvDoc, lvOptions).ToString)
            Case "import-options"
                lvImport.ShowOptionsDialog(IntPtr.Zero, Nothing, Nothing)
            Case "export-options"
                lvExport.ShowOptionsDialog(IntPtr.Zero, Nothing, Nothing)
            Case "options"
                Using lvForm As New wf_Options(MyPlugin, MyOptions)
                    lvForm.ShowDialog()
                End Using
            Case "about"
                go_About.ShowLicenseInfo(MyPlugin)
            Case "grading"
                Dim lvTable As lanbeRex.obj_GradingIO = Nothing
                If lanbeRex.obj_GradingIO.ParseCSV(File.ReadAllText(lvFile), lvTable) Then
                    For lvI As Integer = 0 To lvTable.SizeList.Count - 1
                        Dim lvSize As lanbeRex.obj_SizeItem = lvTable.SizeList(lvI)
                        Console.WriteLine("Size " & lvSize.Size & ": " & lvSize.Dimensions.ToString(2) & If(lvSize.Enabled, "", " (reference)"))
                    Next
                Else
                    Console.WriteLine("Not a grading table: " & lvFile)
                    lvResult = 1
                End If
            Case Else
                Console.WriteLine(cUsage)
                lvResult = 2
        End Select
        lvTimer.Dispose()

        lvExport.Shutdown()
        lvImport.Shutdown()
        Return lvResult
    End Function

    Private Sub PrintFileTypes(ByVal ivPlugIn As String, ByVal ivTypes As FileTypeList)
        For lvI As Integer = 0 To ivTypes.Descriptions.Count - 1
            Console.WriteLine(ivPlugIn & " file type: " & ivTypes.Descriptions(lvI) & " -> " & String.Join(", ", ivTypes.Extensions(lvI)))
        Next
    End Sub

    ''' <summary>
    ''' Prints each open dialog's title and visible label texts, then closes it.
    ''' </summary>
    Private Sub CloseDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each lvForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            Console.WriteLine("[" & lvForm.Text & "] " & String.Join(" | ", Texts(lvForm)))
            lvForm.Close()
        Next
    End Sub

    Private Function Texts(ByVal ivControl As Control) As IEnumerable(Of String)
        Return ivControl.Controls.Cast(Of Control).SelectMany(
            Function(c) If(TypeOf c Is Label AndAlso c.Visible, {c.Text}, Texts(c))).Where(Function(t) Not String.IsNullOrWhiteSpace(t))
    End Function

End Module
