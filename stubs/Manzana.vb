' Stand-in for the iPhone library (Manzana), which no package registry serves: a connected iPod
' touch whose files lie under a local folder, with the one member that reads a file from it.
Namespace Manzana
    Public Class iPhone
        Private ReadOnly Folder As String

        Public Sub New(ByVal Folder As String)
            Me.Folder = Folder
        End Sub

        ''' <summary>Reads a whole file of the device, named from its root, e.g. "/iTunes_Control/iTunes/iTunesDB".</summary>
        Public Function ReadFile(ByVal DevicePath As String) As Byte()
            Return System.IO.File.ReadAllBytes(System.IO.Path.Combine(Folder, DevicePath.TrimStart("/"c)))
        End Function
    End Class
End Namespace
