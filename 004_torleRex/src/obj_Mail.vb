Imports System.Net.Mail

''' <summary>
''' Mail address helpers.
''' </summary>
Public NotInheritable Class obj_Mail

    ''' <summary>
    ''' True when the text is one plain address such as "name@host.tld".
    ''' </summary>
    Public Shared Function ValidateMailAddress(ByVal ivAddress As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivAddress) Then Return False
            Dim lvAddress As New MailAddress(ivAddress.Trim)
            Return lvAddress.Address = ivAddress.Trim AndAlso lvAddress.Host.Contains(".")
        Catch ex As Exception
        End Try
        Return False
    End Function

End Class
