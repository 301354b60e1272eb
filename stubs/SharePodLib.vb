' Stand-in for the iPod file library (SharePodLib), which no package registry serves: a device
' object for a mounted iPod whose files lie under a local folder, with the one member the plug-ins call.
Namespace SharePodLib
    Public Class IPod
        Public ReadOnly FileSystem As IPodFileSystem

        Public Sub New(ByVal DriveFolder As String)
            FileSystem = New IPodFileSystem(DriveFolder)
        End Sub
    End Class

    Public Class IPodFileSystem
        Private ReadOnly DriveFolder As String

        Public Sub New(ByVal DriveFolder As String)
            Me.DriveFolder = DriveFolder
        End Sub

        ''' <summary>Copies a file of the device (a full path, or one relative to the device folder).</summary>
        Public Sub CopyFileFromDevice(ByVal SourcePath As String, ByVal DestinationPath As String)
            System.IO.File.Copy(System.IO.Path.Combine(DriveFolder, SourcePath), DestinationPath)
        End Sub
    End Class
End Namespace
