Imports Galsato.Mark.Springfield.Plugins.MusicTransferPlugin

Public Class HostTests
    <Fact>
    Public Sub TheHostShowsThePluginItsButtonAndItsProgress()
        Dim drive As String = TestDevice.Create()
        ' The folder is passed without its trailing separator, which the host must add back for
        ' the iPodDrive check below.
        Using window As Form = PluginHost.PluginHost.CreateWindow({GetType(MusicTransfer).Assembly.Location, drive.TrimEnd(Path.DirectorySeparatorChar)})
            window.Show()
            Dim plugin As MusicTransfer = window.Controls.OfType(Of MusicTransfer).Single
            Assert.Equal("Test iPod", window.Text)
            Assert.Equal(drive, plugin.iPodDrive)
            Assert.True(plugin.iPodMounted)
            ' The host sets no licence flag, so the plug-in runs as neither a trial, a registered
            ' copy nor a beta.
            Assert.False(plugin.IsTrialVersion OrElse plugin.IsRegisteredVersion OrElse plugin.IsBeta)
            Dim list As ListView = CType(plugin.Controls.Find("sbcBrowser", True)(0).Controls(0), ListView)
            Assert.Equal(3, list.Items.Count)
            list.Items(0).Selected = True
            ' Unpaid, as the host leaves it: the custom button refuses.
            Dim button As Button = window.Controls.OfType(Of Button).Single
            ' The click shows exactly one dialog, and its text must mention a registered copy.
            Assert.Matches("registered copy", Dialogs.Run(AddressOf button.PerformClick).Single)

            Call New SettingsDB().SetSetting("Export Music", "TransferDestination", TestDevice.NewTempFolder())
            Dim status As Control = window.Controls.OfType(Of Panel).Single
            Dim shown As String = Nothing
            ' Controls(0) and Controls(1) are the status label and the progress bar, in the host's
            ' AddRange order; this records what the last update showed.
            AddHandler plugin.ProgressUpdate, Sub() shown = status.Controls(0).Text & "|" & status.Controls(1).Visible.ToString
            plugin.TransferSongs()
            Assert.Equal("Copying from the iPod:" & Environment.NewLine & "Song One|True", shown)
            ' ProgressStop hid the bar again once the transfer ended.
            Assert.False(status.Controls(1).Visible)
        End Using
    End Sub
End Class
