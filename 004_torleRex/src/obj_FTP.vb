''' <summary>
''' Holds connection settings for one FTP server and runs transfers with them. Transfer methods
''' return Nothing on success and an error message otherwise, rather than throwing.
''' </summary>
Public NotInheritable Class obj_FTP
    Implements IDisposable

#Region "Constructors/Destructors"
    ''' <summary>
    ''' Creates a default instance.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Try
            InitializeMe()
        Catch ex As Exception

            GoTo InvalidObjectCreated
        End Try

        Exit Sub

' InitializeMe has already set Enabled to True here, so a Nothing host makes IsValid return False.
InvalidObjectCreated:
        ' Blank the host so it gets flagged as an invalid object.
        Me._FTPHost = Nothing
    End Sub

    ''' <summary>
    ''' Creates a copy of an existing obj_FTP object.
    ''' Note: the original is verified as valid.
    ''' </summary>
    ''' <param name="item">Existing obj_FTP to copy from.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal item As obj_FTP)
        Try
            ' Only create a copy if the original was valid.
            If item IsNot Nothing AndAlso item.IsValid Then
                InitializeMe()

                Me._Enabled = item.Enabled
                Me._FTPHost = item.FTPHost
                Me._User = item.User
                Me._Password = item.Password

                Me._Timeout = item.Timeout
                Me._Port = item.Port
            Else
                ' A Nothing or invalid source is not copied; the new object gets only a Nothing
                ' host.
                GoTo InvalidObjectCreated
            End If
        Catch ex As Exception

            GoTo InvalidObjectCreated
        End Try

        Exit Sub

InvalidObjectCreated:
        ' Blank the host so it gets flagged as an invalid object.
        Me._FTPHost = Nothing
    End Sub

    Public Sub New(ByVal ivFTPHost As String, ByVal ivUser As String, ByVal ivPassword As String)
        Try
            If String.IsNullOrWhiteSpace(ivFTPHost) = False Then
                InitializeMe()

                Me._FTPHost = ivFTPHost
                Me._User = ivUser
                Me._Password = ivPassword

            Else
                GoTo InvalidObjectCreated
            End If
        Catch ex As Exception

            GoTo InvalidObjectCreated
        End Try

        Exit Sub

InvalidObjectCreated:
        ' Blank the host so it gets flagged as an invalid object.
        Me._FTPHost = Nothing

    End Sub

    Public Overrides Function ToString() As String
        Try
            ' Fields are joined with an apostrophe. If host, user or password is Nothing, calling
            ' ToString on it throws and the method returns Nothing.
            Return Me._Enabled.ToString & "'" & Me._FTPHost.ToString & "'" & Me._User.ToString & "'" & Me._Password.ToString & "'" & Me._Timeout.ToString & "'" & Me._Port.ToString
        Catch ex As Exception

        End Try

        Return (Nothing)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(ByVal disposing As Boolean)
        If Me._disposed = False Then
            If disposing Then
                ' _disposed ensures the handle is closed only once, however often Dispose is
                ' called.
                Me._handle.Dispose() ' close handle
            End If
            Me._disposed = True
        End If
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets whether the FTP connection is enabled.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Value As Boolean)
            _Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the FTPHost.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FTPHost() As String
        Get
            Return _FTPHost
        End Get
        Set(ByVal Value As String)
            _FTPHost = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the User.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property User() As String
        Get
            Return _User
        End Get
        Set(ByVal Value As String)
            _User = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Password.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the timeout.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Timeout() As Integer
        Get
            Return _Timeout
        End Get
        Set(ByVal Value As Integer)
            _Timeout = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the system port (default 21).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Port() As Integer
        Get
            Return _Port
        End Get
        Set(ByVal Value As Integer)
            _Port = Value
        End Set
    End Property

#End Region


#Region "Functions"
    ''' <summary>
    ''' Never throws; an exception during the checks also counts as invalid.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ' A disabled object is always valid, whatever its fields hold.
            If Enabled Then
                ' The host is required.
                If String.IsNullOrWhiteSpace(_FTPHost) Then
                    GoTo InvalidObject
                End If

                ' Verify that there are no invalid characters.
                If _FTPHost.IndexOf("'") >= 0 Then
                    GoTo InvalidObject
                End If
                If _FTPHost.IndexOf("<") >= 0 OrElse _FTPHost.IndexOf(">") >= 0 Then
                    GoTo InvalidObject
                End If


                ' User are not require.
                If _User IsNot Nothing AndAlso _User.IndexOf("'") >= 0 Then
                    GoTo InvalidObject
                End If
                If _User IsNot Nothing AndAlso (_User.IndexOf("<") >= 0 OrElse _User.IndexOf(">") >= 0) Then
                    GoTo InvalidObject
                End If

                ' Password are not require.
                If _Password IsNot Nothing AndAlso _Password.IndexOf("'") >= 0 Then
                    GoTo InvalidObject
                End If
                If _Password IsNot Nothing AndAlso (_Password.IndexOf("<") >= 0 OrElse _Password.IndexOf(">") >= 0) Then
                    GoTo InvalidObject
                End If


                ' Timeout is in milliseconds and must be positive. No upper bound is enforced,
                ' here or for the port below.
                If _Timeout <= 0 Then
                    GoTo InvalidObject
                End If


                If _Port <= 0 Then
                    GoTo InvalidObject
                End If
            End If

            ' if we made it this far without exception, then everything must be fine.
            Return (True)

        Catch ex As Exception

        End Try

InvalidObject:
        Return (False)
    End Function

    ''' <summary>
    ''' Returns an XML file to represent this configuration file.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToXML() As String
        Try
            Dim iv_XML As String

            ' XML identification of the class and version.
            ' Track the version of the XML file under the version of the application.
            Dim iv_Class As String = Me.GetType.Name
            iv_XML = "<" & iv_Class & ">" & Environment.NewLine

            Dim IV_Version As String = My.Application.Info.Version.ToString
            iv_XML &= "<Version>" & IV_Version & "</Version>" & Environment.NewLine

            Dim iv_tagName As String

            iv_tagName = "Enabled"
            iv_XML &= "<" & iv_tagName & ">" & _Enabled.ToString & "</" & iv_tagName & ">" & Environment.NewLine

            iv_tagName = "FTPHost"
            ' Values are written without escaping, so the output stays well-formed only for
            ' objects that pass IsValid. A Nothing field gives an empty element.
            iv_XML &= "<" & iv_tagName & ">" & _FTPHost & "</" & iv_tagName & ">" & Environment.NewLine

            iv_tagName = "User"
            iv_XML &= "<" & iv_tagName & ">" & _User & "</" & iv_tagName & ">" & Environment.NewLine

            iv_tagName = "Password"
            iv_XML &= "<" & iv_tagName & ">" & _Password & "</" & iv_tagName & ">" & Environment.NewLine

            iv_tagName = "Timeout"
            iv_XML &= "<" & iv_tagName & ">" & _Timeout & "</" & iv_tagName & ">" & Environment.NewLine

            iv_tagName = "Port"
            iv_XML &= "<" & iv_tagName & ">" & _Port & "</" & iv_tagName & ">" & Environment.NewLine

            ' Close the XML element.
            iv_XML &= "</" & iv_Class & ">"

            Return (iv_XML)
        Catch ex As Exception

        End Try

        Return (Nothing)
    End Function


    Public Shared Function ParseXML(ByVal ivXMLContent As String,
                                    ByRef item As obj_FTP) As Boolean
        Try
            ' Create a default item to use throughout the process for comparison.
            Dim defItem As New obj_FTP()

            item = New obj_FTP()

            'NOTE:  Backward compatibility MUST BE SUPPORTED.
            'Pseudo logic:
            '   Create lookups for everything.
            '     Create a lookup for the version number.
            '       If version number is found, 
            '         Then Force the correct version to update.
            '       If version is not found,
            '         Then use the original version of the XML file (first update version).
            '     Create a lookup for everyting listed.
            '     Create a lookup for everything that could be listed.
            '   Based upon the values found, force the value to the correct version.
            '     If a particular tag is not found, then the default value is used.

            ' Initialize the lookup for the version number.
            Dim iv_Version As Version = Nothing
            ' Each lookup resets the index to 0, so every tag is searched from the start of the
            ' content whatever the tag order.
            Dim iv_index As Integer = 0

            ' Check the version number first.
            Dim iv_strVersion As String = lib_XML.GetElement(iv_index, "<Version>", ivXMLContent)

            ' Variables to track the version of the file.
            iv_Version = Nothing

            ' Only process the file if it matches the appropriate version.
            If Version.TryParse(iv_strVersion, iv_Version) Then
                ' Only content stamped with a major version of 7 loads. ToXML stamps the running
                ' application's version, so a change of major version makes every saved file fail
                ' to parse, new ones included.
                If iv_Version.Major = 7 Then 'This is fixed app version that should only be changed if App is changed to version 7.x
                    '-----------------------------------------------------------------------------
                    '       7  0  0
                    '     / -  -  \
                    '     |  |  |  |
                    '     |  |  |  Bug Nr.
                    '     |  |  \- less significant number: additional Features
                    '     |  \--- most significant number: replace changes
                    '     \------ major version indicating a complete new PVCS Project
                    '- 2009.10.30  Version 7.0.0 first version with correct Version Numbering
                    '-----------------------------------------------------------------------------

                    iv_index = 0
                    Dim iv_Item As String = lib_XML.GetElement(iv_index, "Enabled", ivXMLContent)
                    ' Passing a property ByRef copies the result back even when parsing fails,
                    ' which leaves False in Enabled, so the default must be reassigned.
                    If Boolean.TryParse(iv_Item, item.Enabled) = False Then
                        item.Enabled = defItem.Enabled
                    End If

                    iv_index = 0
                    iv_Item = lib_XML.GetElement(iv_index, "FTPHost", ivXMLContent)
                    item.FTPHost = iv_Item

                    iv_index = 0
                    iv_Item = lib_XML.GetElement(iv_index, "User", ivXMLContent)
                    item.User = iv_Item

                    iv_index = 0
                    iv_Item = lib_XML.GetElement(iv_index, "Password", ivXMLContent)
                    item.Password = iv_Item

                    iv_index = 0
                    iv_Item = lib_XML.GetElement(iv_index, "Timeout", ivXMLContent)
                    ' The same copy-back applies here: a failed parse writes 0, which IsValid
                    ' would reject, so the default 2500 is restored.
                    If Integer.TryParse(iv_Item, item.Timeout) = False Then
                        item.Timeout = defItem.Timeout
                    End If

                    iv_index = 0
                    iv_Item = lib_XML.GetElement(iv_index, "Port", ivXMLContent)
                    ' A failed parse writes 0 into Port, so the default 21 is restored.
                    If Integer.TryParse(iv_Item, item.Port) = False Then
                        item.Port = defItem.Port
                    End If

                    Return (True)
                End If
            End If

        Catch ex As Exception
            ' There was some XML exception here.  Receiving function will throw it.
        End Try

        ' Any failure, including an unknown version, leaves item as Nothing. Callers must check
        ' the return value before using it.
        item = Nothing

        Return (False)
    End Function

    ''' <summary>
    ''' Sets all root class parameters to the default value.  Initializes the control properties.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeMe()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Setup all parameters in the root class.
        'Initialize all parameters to their default value.

        On Error Resume Next

        ' Default to enabled.
        _Enabled = True
        _FTPHost = Nothing

        _User = Nothing
        _Password = Nothing

        ' ParseXML falls back to these defaults, 2500 ms and port 21, for values it cannot read.
        _Timeout = 2500
        ' Default port is 21.
        _Port = 21
    End Sub


    Private Function SendCommandToServer(ByVal _IPAddress As String, ByVal ivCommand As String) As String
        Try
            Dim iv_Success As Boolean = False
            Dim iv_TCPClient As New System.Net.Sockets.TcpClient()

            iv_TCPClient.Connect(_FTPHost, _Port)

            ' The server greeting must be consumed before USER is sent, otherwise the first reply
            ' read would be the greeting and not the answer to USER.
            If Flush(iv_TCPClient) IsNot Nothing Then
                GoTo Rejected
            End If

            ' 331 asks for a password, 230 confirms login and 200 accepts the command. AndAlso
            ' stops at the first mismatch, so no later command is sent after a failed step.
            If TransmitCommand(iv_TCPClient, "user " & _User).IndexOf("331") >= 0 AndAlso
               TransmitCommand(iv_TCPClient, "pass " & _Password).IndexOf("230") >= 0 AndAlso
               TransmitCommand(iv_TCPClient, ivCommand).IndexOf("200") >= 0 Then
                'ok
                iv_Success = True
            End If

            iv_TCPClient.Close()

            ' Returns Nothing on success, "Failed" when the greeting read fails, or the exception
            ' message.
            If iv_Success Then
                Return (Nothing)
            End If

        Catch ex As Exception
            Return (ex.Message)
        End Try

Rejected:

        Return ("Failed")
    End Function

    Private Function TransmitCommand(ByVal ivTCPClient As System.Net.Sockets.TcpClient, ByVal ivCmd As String) As String
        Try
            Dim iv_NetStream As Net.Sockets.NetworkStream = ivTCPClient.GetStream()
            Dim iv_Rsp As String

            If iv_NetStream.CanWrite And iv_NetStream.CanRead Then
                'write command.
                Dim iv_Byte As Byte() = System.Text.Encoding.ASCII.GetBytes(ivCmd & Environment.NewLine)
                iv_NetStream.Write(iv_Byte, 0, iv_Byte.Length)

                'Response from server.
                Dim iv_StreamReader As New IO.StreamReader(iv_NetStream)
                ' Only the first reply line is read and returned for the code check.
                iv_Rsp = iv_StreamReader.ReadLine()
                Return (iv_Rsp)
            End If

        Catch ex As Exception
            Return (ex.Message)
        End Try

        Return (Nothing)
    End Function

    Private Function Flush(ByVal ivTCPClient As System.Net.Sockets.TcpClient) As String
        Try
            Dim iv_NetStream As Net.Sockets.NetworkStream = ivTCPClient.GetStream()

            If iv_NetStream.CanWrite And iv_NetStream.CanRead Then
                'Response from server
                Dim iv_bytes(ivTCPClient.ReceiveBufferSize) As Byte

                'Read response from server in the byte format.
                iv_NetStream.ReadTimeout = 10000 '10 second read timeout
                ' One read consumes whatever greeting bytes have arrived. The text is not
                ' examined, and success is reported as Nothing.
                iv_NetStream.Read(iv_bytes, 0, CInt(ivTCPClient.ReceiveBufferSize))
                'Convert received byte in the string format. that string is your server response.
                Dim iv_strResponse As String = System.Text.Encoding.ASCII.GetString(iv_bytes)

                Return (Nothing)
            Else
                Return ("Failed")
            End If

        Catch ex As Exception
            Return (ex.Message)
        End Try
    End Function
#End Region

#Region "Variables"
    ' Default variables: connection data structure
    Private _disposed As Boolean = False
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    Private _Enabled As Boolean
    Private _FTPHost As String

    Private _User As String
    Private _Password As String


    ' All values are in milliseconds
    Private _Timeout As Integer

    ' FTP file variables:
    Private _Port As Integer

#End Region

#Region "Subroutines"
    Public Function UploadFile(ByVal ivLocalFile As IO.FileInfo,
                               ByVal ivRemoteFile As Uri) As String
        Try
            If ivLocalFile.Exists = False Then
                Throw New Exception(String.Format("File {0} not found.", ivLocalFile.FullName))
            End If

            If _FTPHost.EndsWith("/") = False Then
                _FTPHost &= "/"
            End If
            If _FTPHost.StartsWith("ftp://") = False Then
                _FTPHost = "ftp://" & _FTPHost
            End If

            ' LocalPath requires an absolute Uri; a relative one throws, and its message is
            ' returned.
            Dim iv_Remote As String = ivRemoteFile.LocalPath
            If iv_Remote.StartsWith("/") Then
                iv_Remote = iv_Remote.Substring(1, iv_Remote.Length - 1)
            End If
            Dim iv_FTPW As Net.FtpWebRequest = System.Net.WebRequest.Create((New UriBuilder(_FTPHost & iv_Remote) With {.Port = _Port}).Uri)
            iv_FTPW.Credentials = New Net.NetworkCredential(_User, _Password)
            iv_FTPW.Method = Net.WebRequestMethods.Ftp.UploadFile
            ' FtpWebRequest.Timeout is also in milliseconds, so the stored value passes straight
            ' through.
            iv_FTPW.Timeout = _Timeout

            ' Copy the contents of the file to the request stream
            Dim buffer() As Byte = IO.File.ReadAllBytes(ivLocalFile.FullName)

            ' Upload the data to the server
            Dim iv_stream As IO.Stream = iv_FTPW.GetRequestStream()
            iv_stream.Write(buffer, 0, buffer.Length)
            iv_stream.Close()
            iv_stream.Dispose()

            Return (Nothing)
        Catch ex As Exception
            Return (ex.Message)
        End Try
    End Function

    Public Function DownloadFile(ByVal ivLocalFolder As IO.DirectoryInfo,
                                 ByVal ivRemoteFile As Uri) As String
        Try
            If _FTPHost.EndsWith("/") = False Then
                _FTPHost &= "/"
            End If
            If _FTPHost.StartsWith("ftp://") = False Then
                _FTPHost = "ftp://" & _FTPHost
            End If

            Dim iv_Remote As String = ivRemoteFile.LocalPath
            If iv_Remote.StartsWith("/") Then
                iv_Remote = iv_Remote.Substring(1, iv_Remote.Length - 1)
            End If
            Dim iv_FTPW As Net.FtpWebRequest = System.Net.WebRequest.Create((New UriBuilder(_FTPHost & iv_Remote) With {.Port = _Port}).Uri)
            iv_FTPW.Credentials = New Net.NetworkCredential(_User, _Password)
            iv_FTPW.Method = Net.WebRequestMethods.Ftp.DownloadFile
            iv_FTPW.Timeout = _Timeout

            Dim iv_FTPResponse As Net.FtpWebResponse = iv_FTPW.GetResponse()
            Dim iv_Stream As IO.Stream = iv_FTPResponse.GetResponseStream()

            ' Write the file as the bytes received.
            Dim iv_FileData As New IO.MemoryStream
            iv_Stream.CopyTo(iv_FileData)

            ' The local name is the last segment of the remote Uri, placed in the given folder.
            Dim iv_LocalFile As New IO.FileInfo(ivLocalFolder.FullName & "\" & ivRemoteFile.Segments(ivRemoteFile.Segments.Length - 1))
            IO.File.WriteAllBytes(iv_LocalFile.FullName, iv_FileData.ToArray)

            iv_Stream.Close()
            iv_FTPResponse.Close()

            Return (Nothing)
        Catch ex As Exception
            Return (ex.Message)
        End Try
    End Function


    Public Function DeleteFile(ByVal ivRemoteFile As Uri) As String
        Try
            If _FTPHost.EndsWith("/") = False Then
                _FTPHost &= "/"
            End If
            If _FTPHost.StartsWith("ftp://") = False Then
                _FTPHost = "ftp://" & _FTPHost
            End If

            Dim iv_Remote As String = ivRemoteFile.LocalPath
            If iv_Remote.StartsWith("/") Then
                iv_Remote = iv_Remote.Substring(1, iv_Remote.Length - 1)
            End If
            Dim iv_FTPW As Net.FtpWebRequest = System.Net.WebRequest.Create((New UriBuilder(_FTPHost & iv_Remote) With {.Port = _Port}).Uri)
            iv_FTPW.Credentials = New Net.NetworkCredential(_User, _Password)
            iv_FTPW.Method = Net.WebRequestMethods.Ftp.DeleteFile
            iv_FTPW.Timeout = _Timeout


            Dim iv_FTPResponse As Net.FtpWebResponse = iv_FTPW.GetResponse

            Dim iv_statusDesc As String = iv_FTPResponse.StatusDescription
            Dim iv_StatusCode As Net.FtpStatusCode = iv_FTPResponse.StatusCode

            iv_FTPResponse.Close()

            ' Only FileActionOK counts as success; any other status returns the server's
            ' description, read before Close.
            If iv_StatusCode <> Net.FtpStatusCode.FileActionOK Then
                Return (iv_statusDesc)
            End If

            Return (Nothing)
        Catch ex As Exception
            Return (ex.Message)
        End Try
    End Function

    Public Function RenameFile(ByVal ivRemoteOldFile As String,
                               ByVal ivRemoteNewFile As String) As String
        Try
            ' An empty host makes Substring throw, so the call returns that exception's message
            ' without contacting a server.
            If Me._FTPHost.Substring(_FTPHost.Length - 1) <> "/" Then
                Me._FTPHost &= "/"
            End If
            If Me._FTPHost.StartsWith("ftp://") = False Then
                Me._FTPHost = "ftp://" & Me._FTPHost
            End If

            ' The old name is appended as given, without the leading-slash removal used by the
            ' Uri-based methods.
            Dim iv_FTPW As Net.FtpWebRequest = System.Net.WebRequest.Create((New UriBuilder(_FTPHost & ivRemoteOldFile) With {.Port = _Port}).Uri)
            iv_FTPW.Credentials = New Net.NetworkCredential(_User, _Password)
            iv_FTPW.Method = Net.WebRequestMethods.Ftp.Rename

            iv_FTPW.Timeout = _Timeout

            iv_FTPW.RenameTo = ivRemoteNewFile

            Dim iv_FTPResponse As Net.FtpWebResponse = iv_FTPW.GetResponse

            Dim iv_statusDesc As String = iv_FTPResponse.StatusDescription
            Dim iv_StatusCode As Net.FtpStatusCode = iv_FTPResponse.StatusCode

            iv_FTPResponse.Close()

            If iv_StatusCode <> Net.FtpStatusCode.FileActionOK Then
                Return (iv_statusDesc)
            End If

            Return (Nothing)
        Catch ex As Exception
            Return (ex.Message)
        End Try
    End Function

    Public Function PathList() As String
        Try
            If Me._FTPHost.Substring(_FTPHost.Length - 1) <> "/" Then
                Me._FTPHost &= "/"
            End If
            If Me._FTPHost.StartsWith("ftp://") = False Then
                Me._FTPHost = "ftp://" & Me._FTPHost
            End If

            Dim iv_FTPW As Net.FtpWebRequest = System.Net.WebRequest.Create((New UriBuilder(_FTPHost) With {.Port = _Port}).Uri)
            iv_FTPW.Credentials = New Net.NetworkCredential(_User, _Password)
            iv_FTPW.Method = Net.WebRequestMethods.Ftp.ListDirectory

            ' The second assignment wins, so the request always asks for the detailed listing.
            iv_FTPW.Method = Net.WebRequestMethods.Ftp.ListDirectoryDetails

            iv_FTPW.Timeout = _Timeout

            Dim iv_stream As New IO.StreamReader(iv_FTPW.GetResponse.GetResponseStream)

            Dim iv_response As String = iv_stream.ReadToEnd
            ' The listing is returned; an empty one returns Nothing.
            If String.IsNullOrWhiteSpace(iv_response) Then
                Exit Function
            End If

            ' Environment.NewLine is narrowed to its first character, so lines are split on
            ' carriage return only. The Trim below strips the leftover line feed from each entry.
            Dim iv_temp() As String = iv_response.Split(Environment.NewLine)
            For Each val As String In iv_temp
                val = val.Trim

                ' Str(32) yields " 32", and Split uses only its first character here, so each line
                ' is split on single spaces. Trim plus the empty-token filter below collapses runs
                ' of spaces.
                Dim iv_temp2() As String = val.Split(Str(32))
                Dim iv_List As New List(Of String)

                For Each val2 As String In iv_temp2
                    val2 = val2.Trim

                    If val2.Length > 0 Then
                        iv_List.Add(val2)
                    End If
                Next

                ' A detailed Unix-style listing line has nine space-separated fields. Stop pauses
                ' in an attached debugger on any line that doesn't match.
                If iv_List.Count <> 9 AndAlso System.Diagnostics.Debugger.IsAttached Then
                    Stop
                End If
            Next

            iv_stream.Close()


            Return (iv_response)
        Catch ex As Exception
            Return (ex.Message)
        End Try
    End Function

    Public Function FilePermissions(ByVal ivRemoteFile As String, ByVal ivPermission As Integer) As String
        Return (Nothing)
    End Function

    Public Function FilePermissions(ByVal ivRemoteFile As String, ByVal ivPermission As String) As String
        Return (Nothing)
    End Function
#End Region

End Class
