' Converts between line-broken text, string arrays, List(Of String) and StringCollection, and
' between characters, character codes and two-digit hex text. The array, list and collection
' converters trim each entry against LineChars, write the trimmed value back into the caller's
' input, and then copy it into a new container. Each method wraps its work in a Try block and
' reports any failure, null input included, as Nothing, or -1 for toASCII, so callers test the
' result instead of catching exceptions.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Public NotInheritable Class lib_Convert

    Private Shared _SystemChars() As Char = Nothing
    ''' <summary>
    ''' Return all ASCII-Chars below 32
    ''' </summary>
    Public Shared ReadOnly Property SystemChars() As Char()
        Get
            If _SystemChars Is Nothing Then
                Dim lvCount As Integer = 31
                ' ReDim takes an upper bound, so 31 gives 32 slots for codes 0 through 31; the
                ' array is built on first read and reused afterwards.
                ReDim _SystemChars(lvCount)
                For lvi As Integer = 0 To lvCount
                    _SystemChars(lvi) = ChrW(lvi)
                Next
            End If
            Return _SystemChars
        End Get
    End Property

    Private Shared _LineChars() As Char = Nothing
    ''' <summary>
    ''' Return all chars used for moving lines
    ''' </summary>
    Public Shared ReadOnly Property LineChars() As Char()
        Get
            If _LineChars Is Nothing Then
                ' Every Trim in this class uses these six characters; tab and space are not among
                ' them, so they survive trimming.
                ReDim _LineChars(5)
                _LineChars(0) = vbNullChar
                _LineChars(1) = vbBack
                _LineChars(2) = vbLf
                _LineChars(3) = vbVerticalTab
                _LineChars(4) = vbFormFeed
                _LineChars(5) = vbCr
            End If
            Return _LineChars
        End Get
    End Property

#Region "String to ..."

    Public Shared Function ToStringList(ivString As String) As List(Of String)
        Dim lvLines() As String = Nothing
        Dim lvReturn As List(Of String)
        Try
            ' Null, empty or whitespace-only text goes to the Catch and gives Nothing, not an
            ' empty list.
            If String.IsNullOrWhiteSpace(ivString) Then
                Throw New Exception
            End If
            ' Only one separator is used, the first found in this order: the first character of
            ' Environment.NewLine, then line feed, then carriage return. On Windows "a" CR LF "b"
            ' splits at the CR into "a" and LF "b", and the trim below removes the leftover LF;
            ' empty lines stay as empty strings.
            If ivString.IndexOf(Environment.NewLine) >= 0 Then
                lvLines = ivString.Split(CChar(Environment.NewLine))
            ElseIf ivString.IndexOf(vbLf) >= 0 Then
                lvLines = ivString.Split(vbLf)
            ElseIf ivString.IndexOf(vbCr) >= 0 Then
                lvLines = ivString.Split(vbCr)
            Else
                ReDim lvLines(0)
                lvLines(0) = ivString
            End If

            lvReturn = New List(Of String)
            If Not lvLines Is Nothing AndAlso lvLines.Length > 0 Then
                For lvi As Integer = 0 To lvLines.Length - 1
                    lvLines(lvi) = lvLines(lvi).Trim(LineChars)
                    lvReturn.Add(lvLines(lvi))
                Next
            End If
            Return lvReturn
        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

    Public Shared Function ToStringList(ivStringCollection As Specialized.StringCollection) As List(Of String)
        Dim lvReturn As List(Of String)
        Try
            ' Null gives Nothing; an empty collection gives an empty list.
            If ivStringCollection Is Nothing Then
                Throw New Exception
            End If

            lvReturn = New List(Of String)
            If ivStringCollection.Count > 0 Then
                For lvi As Integer = 0 To ivStringCollection.Count - 1
                    ' The caller's collection receives the trimmed text too; a Nothing item makes
                    ' Trim throw, so the whole call returns Nothing.
                    ivStringCollection.Item(lvi) = ivStringCollection.Item(lvi).Trim(LineChars)
                    lvReturn.Add(ivStringCollection.Item(lvi))
                Next
            End If

            Return lvReturn

        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

    Public Shared Function ToStringList(ivStringArray As String()) As List(Of String)
        Dim lvReturn As List(Of String)
        Try
            ' Unlike the StringCollection overload, an empty array also gives Nothing rather than
            ' an empty list.
            If ivStringArray Is Nothing OrElse ivStringArray.Length = 0 Then
                Throw New Exception
            End If

            lvReturn = New List(Of String)
            If ivStringArray.Length > 0 Then
                For lvi As Integer = 0 To ivStringArray.Length - 1
                    ivStringArray(lvi) = ivStringArray(lvi).Trim(LineChars)
                    lvReturn.Add(ivStringArray(lvi))
                Next
            End If

            Return lvReturn

        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

    Public Shared Function ToStringCollection(ivStringList As List(Of String)) As Specialized.StringCollection
        Dim lvReturn As Specialized.StringCollection
        Try
            If ivStringList Is Nothing Then
                Throw New Exception
            End If

            lvReturn = New Specialized.StringCollection
            If ivStringList.Count > 0 Then
                For lvi As Integer = 0 To ivStringList.Count - 1
                    ivStringList(lvi) = ivStringList(lvi).Trim(LineChars)
                    lvReturn.Add(ivStringList(lvi))
                Next
            End If
            Return lvReturn
        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

    Public Shared Function ToStringCollection(ivStringArray As String()) As Specialized.StringCollection
        Dim lvReturn As Specialized.StringCollection
        Try
            ' An empty array gives an empty collection here, whereas ToStringList returns Nothing
            ' for one.
            If ivStringArray Is Nothing Then
                Throw New Exception
            End If
            lvReturn = New Specialized.StringCollection

            If ivStringArray.Length > 0 Then
                For lvi As Integer = 0 To ivStringArray.Length - 1
                    ivStringArray(lvi) = ivStringArray(lvi).Trim(LineChars)
                    lvReturn.Add(ivStringArray(lvi))
                Next
            End If

            Return lvReturn

        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the XML that XmlSerializer writes for a StringCollection, without trimming entries.
    ''' Null text, malformed XML or another root element all end in the Catch and give Nothing.
    ''' </summary>
    Public Shared Function ToStringCollection(ivXMLString As String) As Specialized.StringCollection
        Try
            Dim lovSerializer As New XmlSerializer(GetType(Specialized.StringCollection))
            Using lovStream As Stream = New MemoryStream(Encoding.Unicode.GetBytes(ivXMLString))
                Return CType(lovSerializer.Deserialize(lovStream), Specialized.StringCollection)
            End Using
        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

#End Region


#Region "StringCollection To..."

    Public Shared Function ToStringArray(ivStringCollection As System.Collections.Specialized.StringCollection) As String()
        Dim lvReturn() As String
        Try
            If ivStringCollection Is Nothing Then
                Throw New Exception
            End If

            ' Count - 1 as upper bound sizes the array to Count, so an empty collection yields a
            ' zero-length array.
            ReDim lvReturn(ivStringCollection.Count - 1)
            For lvi As Integer = 0 To ivStringCollection.Count - 1
                ivStringCollection.Item(lvi) = ivStringCollection.Item(lvi).Trim(LineChars)
                ' Entries that trim to empty leave their slot as Nothing, so positions still match
                ' the collection.
                If ivStringCollection.Item(lvi).Length > 0 Then
                    lvReturn(lvi) = ivStringCollection.Item(lvi)
                End If
            Next
            Return lvReturn
        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

#End Region

    Public Shared Function ToText(ivStringList As List(Of String)) As String
        ' Starting from Nothing means an empty list, or one whose entries all trim to empty,
        ' returns Nothing, not an empty string.
        Dim lvReturn As String = Nothing
        Try
            If ivStringList Is Nothing Then
                Throw New Exception
            End If

            If ivStringList.Count > 0 Then
                For lvi As Integer = 0 To ivStringList.Count - 1
                    ivStringList(lvi) = ivStringList(lvi).Trim(LineChars)
                    If ivStringList(lvi).Length > 0 Then
                        ' Every kept line, the last one included, gets Environment.NewLine: "a",
                        ' "", "b" gives "a" NL "b" NL.
                        lvReturn &= ivStringList(lvi) & Environment.NewLine
                    End If
                Next
            End If
            Return lvReturn
        Catch ex As Exception
            'ignore
            Return Nothing
        End Try
    End Function

    Public Shared Function toASCII(ivChar As String) As Integer
        Try
            ' A single space counts as whitespace, so it gives -1 like null or empty text; text
            ' longer than one character also gives -1.
            If String.IsNullOrWhiteSpace(ivChar) Then
                Throw New Exception
            End If
            If ivChar.Length <> 1 Then
                Throw New Exception
            End If
            ' Asc, unlike AscW, maps characters above 127 through the current culture's ANSI code
            ' page.
            Return Asc(ivChar)
        Catch ex As Exception
            'ignore
        End Try
        Return -1
    End Function

    Public Shared Function ToChar(ivASCII As Integer) As Char
        Try
            ' ChrW throws outside -32768 to 65535, and the fallback Nothing is the Char with code
            ' 0, the same value ToChar(0) returns.
            Return Convert.ToString(ChrW(ivASCII))
        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

    Public Shared Function bin2hex(ivString As String) As String
        Try
            Dim lvResult As String = Nothing
            Dim lvTmp As String
            Dim lvUni As Byte
            For lvi = 0 To ivString.Length - 1
                ' Convert.ToByte overflows for codes above 255, so any such character turns the
                ' whole result into Nothing.
                lvUni = Convert.ToByte(Char.Parse(ivString(lvi)))
                ' Hex omits leading zeros, so PadLeft keeps two digits per character: "A" (65)
                ' gives "41", line feed (10) gives "0A". Empty input skips the loop and returns
                ' Nothing.
                lvTmp = Hex(lvUni).PadLeft(2, "0"c)
                lvResult &= lvTmp
            Next
            Return lvResult
        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

    Public Shared Function hex2bin(ivString As String) As String
        Try
            Dim lvResult As String = Nothing
            Dim lvChar As Char
            ' Two hex digits per step, so "4142" gives "AB"; an odd length makes the last
            ' Substring throw and the result Nothing. Chr maps codes above 127 through the current
            ' culture's ANSI code page.
            For lvi = 0 To ivString.Length - 1 Step 2
                lvChar = Chr(Int32.Parse(ivString.Substring(lvi, 2), System.Globalization.NumberStyles.HexNumber))
                lvResult &= lvChar
            Next
            Return lvResult
        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

End Class
