''' <summary>
''' Reads the plain element text that the ToXML functions write: no attributes, no escaping.
''' </summary>
Public NotInheritable Class lib_XML

    ''' <summary>
    ''' Returns the inner text of the first element named ivTag ("Version" or "&lt;Version&gt;")
    ''' at or after iovIndex, and moves iovIndex past its closing tag. The text may hold child
    ''' elements; an element of the same name inside it is skipped with its own closing tag.
    ''' Returns Nothing when the element or the content is missing.
    ''' </summary>
    Public Shared Function GetElement(ByRef iovIndex As Integer, ByVal ivTag As String, ByVal ivContent As String) As String
        Try
            If ivContent Is Nothing OrElse String.IsNullOrWhiteSpace(ivTag) Then Return Nothing
            Dim lvName As String = ivTag.Trim.TrimStart("<"c).TrimEnd(">"c)
            Dim lvOpen As String = "<" & lvName & ">"
            Dim lvClose As String = "</" & lvName & ">"

            If iovIndex < 0 Then iovIndex = 0
            If iovIndex > ivContent.Length Then Return Nothing
            Dim lvStart As Integer = ivContent.IndexOf(lvOpen, iovIndex, StringComparison.Ordinal)
            If lvStart < 0 Then Return Nothing
            lvStart += lvOpen.Length

            Dim lvDepth As Integer = 1
            Dim lvPos As Integer = lvStart
            Do
                Dim lvNextClose As Integer = ivContent.IndexOf(lvClose, lvPos, StringComparison.Ordinal)
                If lvNextClose < 0 Then Return Nothing
                Dim lvNextOpen As Integer = ivContent.IndexOf(lvOpen, lvPos, lvNextClose - lvPos, StringComparison.Ordinal)
                If lvNextOpen >= 0 Then
                    lvDepth += 1
                    lvPos = lvNextOpen + lvOpen.Length
                Else
                    lvDepth -= 1
                    lvPos = lvNextClose + lvClose.Length
                    If lvDepth = 0 Then
                        iovIndex = lvPos
                        Return ivContent.Substring(lvStart, lvNextClose - lvStart)
                    End If
                End If
            Loop
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

End Class
