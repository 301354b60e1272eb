Public Class Utilities
    ''' <summary>
    ''' Replaces each character that Windows refuses in a file name (\ / : * ? " &lt; &gt; | and control
    ''' characters) with "_". With IsPath True a "\" stays, as it separates the folders of a path.
    ''' </summary>
    Public Shared Function MakeValidFileSystemName(ByVal Name As String, ByVal IsPath As Boolean) As String
        Dim result As New System.Text.StringBuilder(Name.Length)
        For Each c As Char In Name
            If Char.IsControl(c) OrElse ("/:*?""<>|".IndexOf(c) > -1) OrElse (c = "\"c AndAlso Not IsPath) Then
                result.Append("_"c)
            Else
                result.Append(c)
            End If
        Next
        Return result.ToString
    End Function
End Class
