' Shared helpers for checking connectivity, probing a remote file, running a download in a
' separate process, reading the time from NTP servers, decoding HTML numeric entities and
' formatting byte sizes. Every public method catches its own exceptions and returns a fallback
' value instead: False, Nothing, Date.MinValue, NaN or eDownloadResult.Error. DownloadFile and
' GetServerTime both call NetworkPing first and stop early when it fails. GetServerTime depends on
' SwapEndianness to read the NTP reply, and BytesToWord depends on ByteFunc_ThreeNonZeroDigits to
' format the scaled number.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Public NotInheritable Class lib_Web

#Region " CONNECTION METHODS "

    ''' <summary>
    ''' Returns False for a blank host, when no network adapter is available, when the ping gets no
    ''' reply within 1000 ms, or when anything throws. The availability check comes first so that no
    ''' ping is tried when there is no network.
    ''' </summary>
    Public Overloads Shared Function NetworkPing(Optional ByVal optPingURL As String = "www.google.com") As Boolean
        Try
            If String.IsNullOrWhiteSpace(optPingURL) Then GoTo Err

            If Not My.Computer.Network.IsAvailable Then
                Return False
            End If

            Dim lvConnected As Boolean = My.Computer.Network.Ping(optPingURL, 1000) '1000 = timeout; adjust as needed.
            Return lvConnected
        Catch ex As Exception

        End Try
Err:
        Return False
    End Function

#End Region


#Region " REMOTE FILE METHODS "

    Public Overloads Shared Function RemoteFileExists(ByVal ivRemoteFileURL As String) As Boolean
        Return RemoteFileExists(ivRemoteFileURL, 10000)
    End Function

    ''' <summary>
    ''' Sends a HEAD request, so only headers come back. The result is True only when the status
    ''' name is "OK". Error statuses make GetResponse throw, and a response that is not HTTP fails
    ''' the cast. Both are caught and give False.
    ''' </summary>
    Public Overloads Shared Function RemoteFileExists(ByVal ivRemoteFileURL As String, ByVal ivTimeout As Integer) As Boolean
        Try

            If String.IsNullOrWhiteSpace(ivRemoteFileURL) Then GoTo Err

            Dim request As System.Net.WebRequest = WebRequest.Create(ivRemoteFileURL)
            request.Method = "HEAD"
            request.Timeout = ivTimeout
            Using Response = CType(request.GetResponse(), System.Net.HttpWebResponse)

            If Response.StatusCode.ToString = "OK" Then
                Return True
            Else
                Return False
            End If
            End Using

        Catch ex As Exception
        End Try
Err:
        Return False
    End Function

    Public Overloads Shared Function DownloadFile(ByVal ivRemoteFile As String,
                                                  ByVal ivLocalFolder As DirectoryInfo,
                                                  ByVal ivAppDataFolder As DirectoryInfo,
                                                  ByVal ivDictionary As obj_Dictionary) As eDownloadResult

        Try
            ' A blank path gives Error, and no connection gives NoConnection, both before any
            ' process is started.
            If String.IsNullOrWhiteSpace(ivRemoteFile) Then GoTo Err
            If Not NetworkPing() Then Return eDownloadResult.NoConnection

            Using lvProcess As New Process
            ' Runs this same executable as the helper, which must print an eDownloadResult value
            ' as its only output. Path.Combine keeps the helper's own folder as its base folder
            ' under Mono too, where its libraries are found.
            lvProcess.StartInfo.FileName = IO.Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & ".exe")
            lvProcess.StartInfo.WorkingDirectory = My.Application.Info.DirectoryPath
            Dim lvArguments As String = " RemoteFile='" & ivRemoteFile & "'"
            lvArguments &= " LocalFolder='" & ivLocalFolder.FullName & "'"
            lvArguments &= " AppDataFolder='" & ivAppDataFolder.FullName & "'"
            lvArguments &= " LanguageLCID=" & ivDictionary.ActiveLCID.ToString

            lvProcess.StartInfo.Arguments = lvArguments
            lvProcess.StartInfo.UseShellExecute = False
            lvProcess.StartInfo.RedirectStandardOutput = True

            lvProcess.Start()
            ' All of standard output is read before waiting, so the helper cannot block on a full
            ' output pipe while this process waits for it to exit.
            Dim lvReturn As String = lvProcess.StandardOutput.ReadToEnd
            lvProcess.WaitForExit()
            If Not lvProcess.HasExited Then lvProcess.Kill()

            Dim lvResult As String = lvReturn.Trim()
            Dim lvDownloadResult As eDownloadResult = eDownloadResult.Unset

            ' Enum.TryParse accepts a member name such as "Success" as well as a number. Output
            ' that cannot be parsed gives Unset, which keeps it apart from Error, the value
            ' returned when this method itself throws.
            If Not System.Enum.TryParse(lvResult, lvDownloadResult) Then
                lvDownloadResult = eDownloadResult.Unset
            End If

            Return lvDownloadResult
            End Using

        Catch ex As Exception
        End Try
Err:
        Return eDownloadResult.Error
    End Function

    ''' <summary>
    ''' Unset is the default value and is also the result when the helper prints nothing that can be
    ''' parsed.
    ''' </summary>
    Public Enum eDownloadResult
        Unset
        [Error]
        Cancel
        NoConnection
        FileNotFound
        DownloadFailed
        Success
    End Enum


#End Region

#Region "TIME RELATED METHODS"

    ''' <summary>
    ''' Servers are tried in list order, and each resolved address of a server in turn. The first
    ''' reply that parses is returned. A failure at any one address or server only moves on to the
    ''' next, and Date.MinValue means none of them answered.
    ''' </summary>
    Public Shared Function GetServerTime(Optional ByVal optNTPServers As List(Of String) = Nothing) As Date
        Try

            ' First test Google because that is the most likely to be alive.
            If Not NetworkPing("www.google.com") Then
                Return Date.MinValue
            End If

            If optNTPServers Is Nothing Then
                optNTPServers = New List(Of String) From {"time.windows.com", "pool.ntp.org", "time.google.com"}
            End If

            For i = 0 To optNTPServers.Count - 1
                Try
                    ' A 48-byte buffer, the size of a basic NTP packet. It is sent as the request
                    ' and then overwritten by the reply.
                    Dim lvNTPData(47) As Byte
                    lvNTPData(0) = &H1B


                    Dim ipAddresses() As IPAddress = Dns.GetHostEntry(optNTPServers.Item(i)).AddressList
                    If ipAddresses IsNot Nothing AndAlso
                       ipAddresses.Length > 0 Then

                        For IPix = 0 To ipAddresses.Length - 1
                            Try
                                Dim lvEndPoint As New IPEndPoint(ipAddresses(IPix), 123)

                                ' The socket is IPv4 only, so an IPv6 address from DNS makes
                                ' Connect throw, and the next address is tried.
                                Using soc As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                                    soc.Connect(lvEndPoint)
                                    ' The timeout is set before Receive, so a lost reply throws
                                    ' after 3 seconds and the loop moves on.
                                    soc.ReceiveTimeout = 3000   ' Set the receive timeout to 3 seconds.
                                    soc.Send(lvNTPData)
                                    soc.Receive(lvNTPData)
                                    soc.Close()
                                End Using
                                Dim intPart As ULong, fractPart As ULong
                                ' The 32-bit words at byte 40 and byte 44 are the whole seconds
                                ' and the binary fraction of a second, as the arithmetic below
                                ' treats them.
                                intPart = BitConverter.ToUInt32(lvNTPData, 40)
                                fractPart = BitConverter.ToUInt32(lvNTPData, 44)

                                ' NTP stores these words big-endian, while BitConverter reads them
                                ' in the machine's byte order. The swap therefore assumes a
                                ' little-endian host.
                                Dim lvIntPart As ULong = SwapEndianness(intPart)
                                Dim lvFractPart As ULong = SwapEndianness(fractPart)

                                ' The fraction counts units of 1/2^32 of a second. For example,
                                ' seconds = 1 and fraction = &H80000000 give 1000 + 2147483648 ×
                                ' 1000 / 4294967296 = 1500 ms.
                                Dim milliseconds As Decimal = (CDec(lvIntPart) * 1000D) + ((CDec(lvFractPart) * 1000D) / &H100000000L)
                                Dim lvTime As DateTime = New DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Local).AddMilliseconds(Convert.ToInt64(milliseconds))
                                ' Drops the milliseconds. The new Date has an unspecified
                                ' DateTimeKind.
                                Return New Date(lvTime.Year, lvTime.Month, lvTime.Day, lvTime.Hour, lvTime.Minute, lvTime.Second)
                            Catch ex As Exception

                            End Try

                        Next
                    End If


                Catch ex As Exception

                End Try
            Next

        Catch ex As Exception
        End Try
        ' if we got here, we couldn't connect to any of our NTP servers, so we fail.
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Reverses the order of the low four bytes and ignores any higher bits. For example,
    ''' &amp;H11223344 becomes &amp;H44332211.
    ''' </summary>
    Private Shared Function SwapEndianness(ByVal x As ULong) As UInt32
        Return CType(((x And &HFF) << 24) +
                     ((x And &HFF00) << 8) +
                     ((x And &HFF0000) >> 8) +
                     ((x And &HFF000000UL) >> 24), UInt32)
    End Function

#End Region

#Region " DATA HANDLING "
    ''' <summary>
    ''' Returns Nothing for null or blank input. For example, "A&amp;#66;&amp;#009;" becomes "AB"
    ''' followed by a tab. VB's Chr maps codes 128 to 255 through the system ANSI code page, so
    ''' those results depend on that setting.
    ''' </summary>
    Public Shared Function HTMLNumberToSymbol(ByVal ivText As String) As String
        Try

            If String.IsNullOrWhiteSpace(ivText) Then GoTo Err

            ' Codes 0 to 31 match only in three-digit form, e.g. "&#009;", not "&#9;".
            For i = 0 To 31
                Dim lvSearch As String = i.ToString
                If lvSearch.Length = 1 Then lvSearch = "00" & lvSearch
                If lvSearch.Length = 2 Then lvSearch = "0" & lvSearch
                lvSearch = "&#" & lvSearch & ";"
                If ivText.IndexOf(lvSearch) >= 0 Then
                    ivText = ivText.Replace(lvSearch, Chr(i))
                End If
            Next

            ' Codes 32 to 255 match only without padding, e.g. "&#65;"; codes above 255 are left
            ' as they are.
            For i = 32 To 255
                Dim lvSearch As String = "&#" & i.ToString & ";"
                If ivText.IndexOf(lvSearch) >= 0 Then
                    ivText = ivText.Replace(lvSearch, Chr(i).ToString)
                End If
            Next

            Return ivText
        Catch ex As Exception

        End Try
Err:
        Return Nothing
    End Function
#End Region

#Region " NUMERIC-STRING CONVERSION METHODS "

    Public Shared Function BytesToMegabytes(ByVal ivBytes As Double) As Double
        Dim lvResult As Double
        Try

            ' Dividing by 1024 twice and formatting rounds the value to two decimals, which is
            ' then parsed back. For example, 1572864 becomes "1.50", which becomes 1.5. If
            ' lib_Math.DoubleTryParse reports failure, NaN is returned.
            If lib_Math.DoubleTryParse(Format(ivBytes / 1024 / 1024, "###,###,##0.00"), lvResult) Then
                Return lvResult
            End If
        Catch ex As Exception

        End Try
        Return Double.NaN
    End Function
    Public Shared Function BytesToKBytes(ByVal ivBytes As Double) As Double
        Dim lvResult As Double
        Try

            ' Works the same way as BytesToMegabytes with one division. For example, 1536 becomes
            ' 1.5.
            If lib_Math.DoubleTryParse(Format(ivBytes / 1024, "###,###,##0.00"), lvResult) Then
                Return lvResult
            End If

        Catch ex As Exception
        End Try
        Return Double.NaN
    End Function

    Public Shared Function BytesToWord(ByVal ivBytes As Double) As String
        Try

            Dim sizes() As String = {"Bytes", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"}
            ' Scans from the largest unit down and picks the first power of 1024 that does not
            ' exceed the value. For example, 1536 matches 1024^1 and gives "1.50 KB". Values below
            ' 1, including zero and negatives, match no unit and return Nothing.
            For i As Integer = UBound(sizes) To 0 Step -1
                If ivBytes >= (1024 ^ i) Then
                    Return ByteFunc_ThreeNonZeroDigits(ivBytes / (1024 ^ i)) & " " & sizes(i)
                End If
            Next
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Shared Function ByteFunc_ThreeNonZeroDigits(ByVal ivValue As Double) As String
        Try

            If ivValue >= 100 Then
                ' Assigning the Double to an Integer rounds it, so 150.6 becomes 151. A value of
                ' 10 to 99.99 keeps one decimal, as in 12.34 → "12.3". Anything lower keeps two,
                ' as in 1.5 → "1.50".
                Dim lvInt As Integer = ivValue

                Return Format(lvInt, "")
                '100 and above                      = No Decimals
            ElseIf ivValue >= 10 Then
                '10 and above (but less than 100)   = 1 Decimal
                Return Format(ivValue, "0.0")
            Else
                '1 and above (but less than 10)     = 2 Decimals
                Return Format(ivValue, "0.00")
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

#End Region


End Class
