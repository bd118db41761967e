' Startup entry point for a tray downloader that is driven entirely by command-line arguments.
' Main joins the arguments, splits them into key=value sections, validates the remote URI and the
' local folder, picks a log folder and a language, and then runs obj_DownloadTray as the
' application context. Every step appends to the shared pAppLog. Any failure is routed to
' ExitApplication, which writes that log to disk and ends the application.
Imports System.Windows.Forms
Imports System.IO

Module md_App

    Friend pAppContext As obj_DownloadTray
    Friend pAppDataFolder As DirectoryInfo
    ''' <summary>
    ''' Startup trace lines, each indented by the aAppInfo prefix. It lives at module level so that
    ''' ExitApplication can flush it from any caller.
    ''' </summary>
    Friend pAppLog As New List(Of String)

    <STAThread()> _
    Public Sub Main(ByVal cmdArgs() As String)

        Dim aAppInfo As String = ""

        pAppLog.Add(aAppInfo & "> Main")
        ' Later entries are indented two spaces deeper; writing aAppInfo twice gives a second
        ' level.
        aAppInfo &= "  "

        Application.EnableVisualStyles()

        Dim aDefaultLanguageLCID As Integer = 1033

        Try

            ' Every exception raised inside this Try lands in the Catch below, which logs the
            ' message and exits.
            If cmdArgs Is Nothing OrElse cmdArgs.Count = 0 Then Throw New Exception("cmdArgs Is Nothing")

            Dim aCmdLineConcat As String = Nothing
            For Idx As Integer = 0 To cmdArgs.Length - 1
                ' The trailing space after the last argument forces the final section to be
                ' flushed by the split loop below.
                aCmdLineConcat &= cmdArgs(Idx) & " "
            Next
            pAppLog.Add(aAppInfo & "Args: " & aCmdLineConcat)

            'BREAK Args by '
            Dim aTickCharFlag As Boolean = False
            Dim aArgSectionConcat As String = Nothing
            Dim aArgSectionList As New List(Of String)
            For Idx As Integer = 0 To aCmdLineConcat.Length - 1

                Dim aBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(aCmdLineConcat.Substring(Idx, 1))

                If aBytes(0) = 39 Then aTickCharFlag = Not aTickCharFlag

                If aBytes(0) = 32 AndAlso Not aTickCharFlag Then

                    If aArgSectionConcat IsNot Nothing AndAlso aArgSectionConcat.Length > 0 Then
                        ' The separating space is appended to the start of the next section, and
                        ' Trim removes it here.
                        aArgSectionList.Add(aArgSectionConcat.Trim)
                        aArgSectionConcat = Nothing
                    End If

                End If

                If aBytes(0) <> 39 Then
                    aArgSectionConcat &= aCmdLineConcat.Substring(Idx, 1)
                End If

            Next

            pAppLog.Add(aAppInfo & "Arg List: ")
            For Idx = 0 To aArgSectionList.Count - 1
                pAppLog.Add(aAppInfo & aAppInfo & aArgSectionList.Item(Idx))
            Next

            Dim aRemoteFile As String = Nothing
            Dim aLocalFolder As String = Nothing
            Dim aAppDataFolder As String = Nothing
            Dim aLanguageLCID As String = Nothing

            ' Keys are matched case-insensitively, and each Substring length equals its prefix
            ' length. When a key repeats, the last occurrence wins.
            For Idx = 0 To aArgSectionList.Count - 1
                If aArgSectionList.Item(Idx).ToLower.StartsWith("remotefile=") Then
                    aRemoteFile = aArgSectionList.Item(Idx).Substring(11)
                ElseIf aArgSectionList.Item(Idx).ToLower.StartsWith("localfolder=") Then
                    aLocalFolder = aArgSectionList.Item(Idx).Substring(12)
                ElseIf aArgSectionList.Item(Idx).ToLower.StartsWith("appdatafolder=") Then
                    aAppDataFolder = aArgSectionList.Item(Idx).Substring(14)
                ElseIf aArgSectionList.Item(Idx).ToLower.StartsWith("languagelcid=") Then
                    aLanguageLCID = aArgSectionList.Item(Idx).Substring(13)
                End If
            Next

            If String.IsNullOrWhiteSpace(aRemoteFile) Then Throw New Exception("RemoteFile Is Nothing")
            If String.IsNullOrWhiteSpace(aLocalFolder) Then Throw New Exception("LocalFolder Is Nothing")

            pAppLog.Add(aAppInfo & "RemoteFile Uri Test")
            ' The Uri constructor throws on a malformed or relative address, which sends control
            ' to the Catch.
            Dim aUriRemoteFile As New Uri(aRemoteFile)
            pAppLog.Add(aAppInfo & aAppInfo & "RemoteFile: " & aUriRemoteFile.AbsoluteUri)

            Dim aLocalFolderInf As DirectoryInfo = Nothing
            pAppLog.Add(aAppInfo & "LocalFolder DirectoryInfo Test")
            aLocalFolderInf = New DirectoryInfo(aLocalFolder)
            If aLocalFolderInf.Exists = False Then
                aLocalFolderInf.Create()
            End If

            'INFO: because the DirectoryInfo is cached at instantiation and not updated later,we need to recreate the DirectoryInfo.
            '  Otherwise, LocalFolder Exists remains False after Create succeeded.

            aLocalFolderInf = New DirectoryInfo(aLocalFolderInf.FullName) 'refresh cache.

            If aLocalFolderInf.Exists = False Then Throw New Exception("LocalFolder Exists = False")
            pAppLog.Add(aAppInfo & aAppInfo & "LocalFolder: " & aLocalFolderInf.FullName)

            pAppDataFolder = Nothing
            pAppLog.Add(aAppInfo & "AppDataFolder DirectoryInfo Test")
            If Not aAppDataFolder Is Nothing Then
                pAppDataFolder = New DirectoryInfo(aAppDataFolder)
                If Not pAppDataFolder.Exists Then
                    pAppDataFolder.Create()
                End If
                If Not aLocalFolderInf.Exists Then
                    pAppLog.Add(aAppInfo & "AppDataFolder Exists = False")
                    pAppDataFolder = Nothing
                End If
            End If

            If pAppDataFolder Is Nothing Then
                ' Falls back to the executable's folder, so pAppDataFolder is set from here on.
                pAppDataFolder = New DirectoryInfo(My.Application.Info.DirectoryPath)
            End If

            pAppLog.Add(aAppInfo & aAppInfo & "AppDataFolder: " & pAppDataFolder.FullName)

            pAppLog.Add(aAppInfo & "LanguageLCID Test")
            ' TryParse writes straight into the default and leaves it at 0 when parsing fails, so
            ' it is reset to 1033. A missing or empty argument keeps 1033.
            If Not aLanguageLCID Is Nothing AndAlso aLanguageLCID.Length > 0 AndAlso Integer.TryParse(aLanguageLCID, aDefaultLanguageLCID) = False Then
                aDefaultLanguageLCID = 1033
            End If
            pAppLog.Add(aAppInfo & aAppInfo & "LanguageLCID: " & aDefaultLanguageLCID.ToString)

            Dim aDictionary As obj_Dictionary
            pAppLog.Add(aAppInfo & "obj_Dictionary Create")
            aDictionary = New obj_Dictionary(aDefaultLanguageLCID, My.Application.Info.DirectoryPath)

            pAppContext = New obj_DownloadTray(aRemoteFile, aLocalFolderInf, aDictionary)

            ' Blocks until the tray context ends its message loop. The Exit Sub below then skips
            ' the error exit.
            Application.Run(pAppContext)

        Catch ex As Exception

            pAppLog.Add(aAppInfo & "Error=" & ex.Message)
            ' Only the name of the Error member is written to the console; the message itself goes
            ' to the log.
            Console.WriteLine(lib_Web.eDownloadResult.Error.ToString())
            GoTo ExitAppLabel

        End Try

        Exit Sub

ExitAppLabel:
        ExitApplication()

    End Sub

    ''' <summary>
    ''' Writes pAppLog to download_&lt;ticks&gt;.log, where the ticks keep file names distinct
    ''' between runs. The file goes in pAppDataFolder, or in the executable's folder when startup
    ''' failed before that folder was chosen. The application exits afterwards either way.
    ''' </summary>
    Friend Sub ExitApplication()

        If Not pAppDataFolder Is Nothing AndAlso pAppLog.Count > 0 Then

            lib_IO.WriteTextFileByLine(pAppLog, pAppDataFolder.FullName & "\download_" & Now.Ticks.ToString & ".log", True, System.Text.Encoding.Default)

        ElseIf pAppLog.Count > 0 Then

            lib_IO.WriteTextFileByLine(pAppLog, My.Application.Info.DirectoryPath & "\download_" & Now.Ticks.ToString & ".log", True, System.Text.Encoding.Default)

        End If

        Application.Exit()

    End Sub

End Module
