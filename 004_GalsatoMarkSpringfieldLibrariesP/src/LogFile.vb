''' <summary>Appends to Log.txt beside the settings, in the user's application-data folder.</summary>
Public Class LogFile
    Private Shared ReadOnly LogPath As String = IO.Path.Combine(Application.UserAppDataPath, "Log.txt")

    Private Shared Sub Append(ByVal Text As String)
        IO.File.AppendAllText(LogPath, Date.Now.ToString("s") & " " & Text & Environment.NewLine)
    End Sub

    Public Shared Sub WriteDebugLog(ByVal Text As String)
        Append("DEBUG " & Text)
    End Sub

    ''' <summary>Logs the message and, when ShowMessage is True, shows it to the user.</summary>
    Public Shared Sub WriteLog(ByVal Source As String, ByVal Message As String, ByVal IsError As Boolean, ByVal ShowMessage As Boolean)
        Append(If(IsError, "ERROR ", "INFO ") & Source & ": " & Message)
        If ShowMessage Then
            MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OK, If(IsError, MessageBoxIcon.Error, MessageBoxIcon.Information))
        End If
    End Sub
End Class
