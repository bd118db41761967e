' Shared helpers for reading and writing text files, taking paths apart, checking names and paths,
' reading a drive serial number and doing string find-and-replace. Overloads that take a FileInfo
' or leave out the encoding pass FullName and Encoding.Default on to the full overload. The
' writers also default to appending. Errors are reported in three ways: the readers return Nothing
' and put the message in iovErrorDescription; the writers return Nothing on success or the
' exception message on failure; the remaining helpers catch exceptions and return Nothing or
' False.
Option Explicit On

Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Permissions
Imports System.Text
Public NotInheritable Class lib_IO

#Region "IO - Read Text File"

    Public Shared Function ReadTextFile(ByVal ivFilePath As FileInfo,
                               ByRef iovErrorDescription As String) As String
        Return ReadTextFile(ivFilePath.FullName, Encoding.Default, iovErrorDescription)
    End Function

    Public Shared Function ReadTextFile(ByVal ivFilePath As String,
                               ByRef iovErrorDescription As String) As String
        Return ReadTextFile(ivFilePath, Encoding.Default, iovErrorDescription)
    End Function

    Public Shared Function ReadTextFile(ByVal ivFilePath As String,
                                        ByVal ivEncoding As Encoding,
                                        ByRef iovErrorDescription As String) As String

        ' Cleared before the read so a message left over from an earlier call cannot make a
        ' successful read look failed.
        iovErrorDescription = Nothing

        Try
            ' The whole file comes back as one string, so an empty file gives "" while any failure
            ' (missing file, access denied, bad path) gives Nothing with the message set.
            Dim rvStreamReader As New StreamReader(ivFilePath, ivEncoding)
            Dim rvFileContent As String = rvStreamReader.ReadToEnd
            rvStreamReader.Close()
            Return rvFileContent

        Catch ex As Exception
            iovErrorDescription = ex.Message
        End Try

        Return Nothing

    End Function

    Public Shared Function ReadTextFileByLine(ByVal ivFilePath As FileInfo,
                                              ByRef iovErrorDescription As String) As List(Of String)
        Return ReadTextFileByLine(ivFilePath.FullName, Encoding.Default, iovErrorDescription)
    End Function

    Public Shared Function ReadTextFileByLine(ByVal ivFilePath As String,
                                              ByRef iovErrorDescription As String) As List(Of String)
        Return ReadTextFileByLine(ivFilePath, Encoding.Default, iovErrorDescription)
    End Function

    Public Shared Function ReadTextFileByLine(ByVal ivFilePath As String,
                                              ByVal ivEncoding As Encoding,
                                              ByRef iovErrorDescription As String) As List(Of String)

        iovErrorDescription = Nothing

        Try
            Dim rvListString As New List(Of String)

            ' ReadLine strips the line terminators and returns Nothing at end of file, which ends
            ' the loop; an empty file yields an empty list, not Nothing.
            Using inputFile As New StreamReader(ivFilePath, ivEncoding)
                Dim inputData As String = inputFile.ReadLine
                While inputData IsNot Nothing
                    rvListString.Add(inputData)
                    inputData = inputFile.ReadLine
                End While
            End Using

            Return rvListString

        Catch ex As Exception
            iovErrorDescription = ex.Message
        End Try

        Return Nothing

    End Function

#End Region

#Region "IO - Write Text File"

    Public Shared Function WriteTextFile(ByVal ivFileContent As String,
                                         ByVal ivFilePath As FileInfo) As String
        Return WriteTextFile(ivFileContent,
                             ivFilePath.FullName)
    End Function

    Public Shared Function WriteTextFile(ByVal ivFileContent As String,
                                          ByVal ivFilePath As String) As String
        ' Defaults to append mode, so repeated calls with the same path add to the file instead of
        ' replacing it.
        Return WriteTextFile(ivFileContent,
                             ivFilePath, True, Encoding.Default)
    End Function

    Public Shared Function WriteTextFile(ByVal ivFileContent As String,
                                         ByVal ivFilePath As String,
                                         ByVal ivAppend As Boolean,
                                         ByVal ivEncoding As Encoding) As String

        Try
            ' With ivAppend False the file is created or truncated; with True it is created if
            ' missing and written at its end.
            Dim writer As New StreamWriter(ivFilePath, ivAppend, ivEncoding)
            writer.Write(ivFileContent)
            writer.Close()
            Return Nothing
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    Public Shared Function WriteTextFileByLine(ByVal ivFileContent As ArrayList,
                                               ByVal ivFilePath As String) As String
        Return WriteTextFileByLine(ivFileContent,
                                   ivFilePath, True, Encoding.Default)
    End Function

    Public Shared Function WriteTextFileByLine(ByVal ivFileContent As ArrayList,
                                               ByVal ivFilePath As String,
                                               ByVal ivAppend As Boolean,
                                               ByVal ivEncoding As Encoding) As String
        Try

            Dim rvSw As New StreamWriter(ivFilePath, ivAppend, ivEncoding)

            For rvItem As Integer = 0 To ivFileContent.Count - 1
                ' ArrayList elements are Objects, so each line is the element's ToString text.
                rvSw.WriteLine(ivFileContent(rvItem))
            Next

            rvSw.Close()
            Return Nothing

        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    Public Shared Function WriteTextFileByLine(ByVal ivFileContent As List(Of String),
                                               ByVal ivFilePath As String) As String
        Return WriteTextFileByLine(ivFileContent,
                                   ivFilePath, True, Encoding.Default)
    End Function

    Public Shared Function WriteTextFileByLine(ByVal ivFileContent As List(Of String),
                                               ByVal ivFilePath As FileInfo) As String
        Return WriteTextFileByLine(ivFileContent,
                                   ivFilePath.FullName, True, Encoding.Default)
    End Function

    Public Shared Function WriteTextFileByLine(ByVal ivFileContent As List(Of String),
                                               ByVal ivFilePath As String,
                                               ByVal ivAppend As Boolean,
                                               ByVal ivEncoding As Encoding) As String
        Try

            Dim rvSw As New StreamWriter(ivFilePath, ivAppend, ivEncoding)

            For rvItem As Integer = 0 To ivFileContent.Count - 1
                rvSw.WriteLine(ivFileContent.Item(rvItem))
            Next

            rvSw.Close()
            Return Nothing

        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

#End Region

#Region "IO - Path/File"

    Public Shared Function GetFileName(ByVal ivFilePath As String) As String

        Try
            ' Splits on backslash first and tries forward slash only when there is no backslash,
            ' e.g. "C:\dir\a.txt" and "dir/a.txt" both give "a.txt"; a path ending in a separator
            ' gives "", and on an exception the message text is returned instead of a name.
            Dim rvArray As String() = ivFilePath.Split(Char.Parse("\"))
            If rvArray.Length = 1 Then
                rvArray = ivFilePath.Split(Char.Parse("/"))
            End If
            Return CType(rvArray.GetValue(rvArray.Length - 1), String)
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    Public Shared Function GetPath(ByVal ivFilePath As String) As String

        Try
            Dim rvArray As String()

            'The path could be "/" or "\", then split it with this char
            Dim rvSplitChar As String
            ' Forward slash is checked first, so a path that mixes both separators is split only
            ' on "/".
            If ivFilePath.IndexOf("/") >= 0 Then
                rvSplitChar = "/"
                rvArray = ivFilePath.Split(Char.Parse(rvSplitChar))
            ElseIf ivFilePath.IndexOf("\") >= 0 Then
                rvSplitChar = "\"
                rvArray = ivFilePath.Split(Char.Parse(rvSplitChar))
            Else
                rvSplitChar = "\"
                ReDim rvArray(0)
                rvArray(0) = ivFilePath
            End If

            Dim rvPath As String = ""
            ' Every segment, the last one included, gets the separator appended, e.g.
            ' "C:\dir\a.txt" becomes "C:\dir\a.txt\". A first segment holding "%" in a backslash
            ' path is treated as an environment variable name: "%TEMP%\x" becomes the TEMP value,
            ' then "\x\". A lone "%TEMP%" returns the bare value with no separator.
            For rvCnt As Integer = 0 To rvArray.Length - 1
                If rvCnt = 0 And rvSplitChar = "\" And rvArray(rvCnt).IndexOf("%") >= 0 Then
                    rvPath = Environment.GetEnvironmentVariable(rvArray(rvCnt).Replace("%", ""))
                    If rvArray.Length = 1 Then
                        Return rvPath
                    End If
                Else
                    rvPath += rvArray(rvCnt)
                End If
                rvPath += rvSplitChar
            Next
            ' Collapses the doubled separators this produces when an expanded variable already
            ' ends with one or the input had empty segments.
            rvPath = rvPath.Replace("//", "/")
            rvPath = rvPath.Replace("\\", "\")

            Return rvPath

        Catch ex As Exception
        End Try
        Return Nothing

    End Function

    Public Shared Function IsValidPath(ByVal ivFilePath As String) As Boolean

        Try
            ' Constructing FileInfo only checks the path's syntax and never touches the disk, so
            ' True says nothing about whether the file or folder exists.
            Dim rvFileInfo As New FileInfo(ivFilePath)
            Return True
        Catch ex As Exception
        End Try
        Return False

    End Function

    Public Shared Function IsValidFileName(ByVal ivFileName As String) As Boolean

        Try
            ' Null, empty or whitespace-only names are rejected before the character scan.
            ' GetInvalidFileNameChars includes the path separators, so any name containing a
            ' folder part fails.
            If String.IsNullOrWhiteSpace(ivFileName) Then Return False
            For Each rvItem As Char In Path.GetInvalidFileNameChars
                If ivFileName.IndexOf(rvItem) >= 0 Then Return False
            Next
            Return True
        Catch ex As Exception
        End Try
        Return False

    End Function

    Public Shared Function StringToFileInfo(ByVal ivFileName As String) As FileInfo

        Try
            Return New FileInfo(ivFileName)
        Catch ex As Exception
        End Try
        Return Nothing

    End Function

    Public Shared Function GetDriveSerialNumber(ByVal ivDrive As String) As String

        Try
            ' The FileSystemObject is late-bound through COM. GetDriveName reduces the path to its
            ' drive part. A drive that is not ready gives -1, which formats as "FFFFFFFF" because
            ' X2 sets only a minimum of two hex digits. Any COM or lookup failure returns Nothing.
            Const rcFSO As String = "Scripting.FileSystemObject"
            Dim rvSerial As Integer
            With CreateObject(rcFSO)
                With .GetDrive(.GetDriveName(ivDrive))
                    rvSerial = If(.IsReady, .SerialNumber, -1)
                End With
            End With
            Return rvSerial.ToString("X2")
        Catch ex As Exception
        End Try
        Return Nothing

    End Function

#End Region

#Region "IO - FindAndReplace"

    Public Shared Function FindAndReplace(ByVal ivTextToSearch As List(Of String),
                                          ByVal ivFindReplace As List(Of obj_FindReplace)) As List(Of String)
        Try
            ' Copies the input first so the caller's list is left untouched.
            Dim rvNewText As New List(Of String)
            For iX As Integer = 0 To ivTextToSearch.Count - 1
                rvNewText.Add(ivTextToSearch.Item(iX))
            Next
            For iX As Integer = 0 To rvNewText.Count - 1
                ' The pairs are applied in list order to each line, so later pairs see the output
                ' of earlier ones: with ("a","b") then ("b","c") the line "a" ends as "c". An
                ' empty Find makes String.Replace throw, which returns Nothing for the whole call.
                For iY As Integer = 0 To ivFindReplace.Count - 1
                    rvNewText.Item(iX) = rvNewText.Item(iX).Replace(ivFindReplace.Item(iY).Find, ivFindReplace.Item(iY).Replace)
                Next
            Next

            Return rvNewText

        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function FindAndReplace(ByVal ivTextToSearch As String,
                                          ByVal ivFindReplace As List(Of obj_FindReplace)) As String
        Try
            Dim rvNewText As String = ivTextToSearch

' A full pass of all pairs repeats until none of the Find strings is left in the text. For
' example, Find "aa" with Replace "a" on "aaaa" gives "aa" after pass one and "a" after pass two.
ReDo:

            For iY As Integer = 0 To ivFindReplace.Count - 1
                rvNewText = rvNewText.Replace(ivFindReplace.Item(iY).Find, ivFindReplace.Item(iY).Replace)
            Next

            For iY As Integer = 0 To ivFindReplace.Count - 1
                If rvNewText.IndexOf(ivFindReplace.Item(iY).Find) >= 0 Then GoTo ReDo
            Next

            Return rvNewText

        Catch ex As Exception
        End Try
        Return Nothing
    End Function

#End Region

End Class
