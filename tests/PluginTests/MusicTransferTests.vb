Imports Galsato.Mark.Springfield.Plugins.MusicTransferPlugin

''' <summary>
''' xUnit builds a new instance for each test, so every test gets a fresh device folder and a fresh,
''' empty destination folder.
''' </summary>
Public Class MusicTransferTests
    Private ReadOnly Drive As String = TestDevice.Create()
    ''' <summary>
    ''' NewTempFolder ends its path with a separator, so it is trimmed here. Otherwise expectations
    ''' built as Destination &amp; "\..." would hold a doubled separator.
    ''' </summary>
    Private ReadOnly Destination As String = TestDevice.NewTempFolder().TrimEnd(Path.DirectorySeparatorChar)

    ' The plug-in on a form, as the host joins it to the device folder, with the given songs chosen in its browser.
    Private Function Open(ByVal ParamArray Chosen() As Integer) As MusicTransfer
        Dim transfer As New MusicTransfer With {.iPodDrive = Drive, .iPodMounted = True, .iPod = New SharePodLib.IPod(Drive)}
        Dim form As New Form
        form.Controls.Add(transfer)
        ' The form is left open after return. Only EncodePathFileNameRules disposes it, through
        ' FindForm.
        form.Show()
        ' This takes the first child of the control named sbcBrowser, searched at any depth, as
        ' the song list; the cast throws if that child is not a ListView. Going by the asserts,
        ' items 0, 1 and 2 are Song One, Song Two and Song Three.
        Dim list As ListView = CType(transfer.Controls.Find("sbcBrowser", True)(0).Controls(0), ListView)
        For Each i As Integer In Chosen
            list.Items(i).Selected = True
        Next
        Return transfer
    End Function

    ''' <summary>
    ''' The plug-in reads these five settings under "Export Music". The flag and the size are stored
    ''' as text, for example "True" and "2500".
    ''' </summary>
    Private Sub Configure(ByVal Filename As String, ByVal Directory As String, Optional ByVal OrgBySize As Boolean = False, Optional ByVal OrgSize As Integer = 681984000)
        Dim settings As New SettingsDB
        settings.SetSetting("Export Music", "TransferDestination", Destination)
        settings.SetSetting("Export Music", "TransferCustomFilename", Filename)
        settings.SetSetting("Export Music", "TransferCustomDirectory", Directory)
        settings.SetSetting("Export Music", "TransferOrgBySize", OrgBySize.ToString)
        settings.SetSetting("Export Music", "TransferOrgSize", OrgSize.ToString)
    End Sub

    ''' <summary>
    ''' Returns the byte length of the copy, or -1 if it is absent. TestDevice gives each song its
    ''' own size (1000, 2000, 3000), so one assert checks both that a file exists and which song it
    ''' came from.
    ''' </summary>
    Private Function Copied(ByVal ParamArray Parts() As String) As Long
        Dim file As String = Path.Combine(Destination, Path.Combine(Parts))
        Return If(IO.File.Exists(file), New FileInfo(file).Length, -1)
    End Function

    <Fact>
    Public Sub TransferSongsCopiesTheChosenSongsToThePatternPaths()
        ' Song Two has an empty genre, so its folder is expected as "Unknown Genre".
        Configure("%a - %s", "%g\%a\%b")
        Open(0, 1).TransferSongs()
        Assert.Equal(1000, Copied("Rock", "Artist A", "Album X", "Artist A - Song One.mp3"))
        Assert.Equal(2000, Copied("Unknown Genre", "Artist B", "Album Y", "Artist B - Song Two.mp3"))
        ' Song Three was not chosen, so no copy of it may appear.
        Assert.Equal(-1, Copied("Rock", "Artist A", "Album X", "Artist A - Song Three.mp3"))
    End Sub

    <Fact>
    Public Sub TransferSongsBySizeFillsOneDiskFolderAfterAnother()
        ' With a 2500-byte limit, Song One (1000) fits in Disk 1. Adding Song Two would make 3000,
        ' so it starts Disk 2. The empty directory pattern puts the files straight into the disk
        ' folders.
        Configure("%s", "", OrgBySize:=True, OrgSize:=2500)
        Open(0, 1).TransferSongs()
        Assert.Equal(1000, Copied("Disk 1", "Song One.mp3"))
        Assert.Equal(2000, Copied("Disk 2", "Song Two.mp3"))
    End Sub

    <Fact>
    Public Sub ATakenNameGetsACounterAndAFailedSongIsListed()
        Configure("%s", "")
        ' The 4-byte file takes the target name. The expected 1000-byte "_0001" copy shows the
        ' song was renamed rather than written over it.
        File.WriteAllText(Path.Combine(Destination, "Song One.mp3"), "mine")
        ' Drive ends with a separator. Removing Song Two's source makes its copy fail, while Song
        ' Three is still copied afterwards.
        File.Delete(Drive & "iPod_Control/Music/F01/BBBB.mp3")
        Dim transfer As MusicTransfer = Open(0, 1, 2)
        ' The default answer of No to the question keeps the failure list from opening.
        Assert.Equal({"Some songs could not be copied. Show the list?"}, Dialogs.Run(AddressOf transfer.TransferSongs))
        Assert.Equal(1000, Copied("Song One_0001.mp3"))
        Assert.Equal(-1, Copied("Song Two.mp3"))
        Assert.Equal(3000, Copied("Song Three.mp3"))
    End Sub

    <Fact>
    Public Sub CancelStopsTheRun()
        Configure("%s", "")
        Dim transfer As MusicTransfer = Open(0, 1, 2)
        ' The first progress report sets the cancel flag. The asserts only require that Song One
        ' was copied and Song Two was not.
        AddHandler transfer.ProgressUpdate, Sub() transfer.ProgressCancelled = True
        transfer.TransferSongs()
        Assert.Equal(1000, Copied("Song One.mp3"))
        Assert.Equal(-1, Copied("Song Two.mp3"))
    End Sub

    <Fact>
    Public Sub EncodePathFileNameRules()
        Dim transfer As MusicTransfer = Open()
        Dim songs As DataTable = New iTunesDB(Drive).GetSongDataTable
        ' Index 102 is Song Two: track 7, year 2002, bitrate 192, empty genre.
        Dim song As DataRow = songs.Select("index = 102")(0)
        ' Traced: %t gives 7, %T gives 07, %a Artist B, %s Song Two, %y 2002, %r 192, and the
        ' empty genre gives "Unknown Genre". The extension comes from the device file.
        Assert.Equal("D:\Out\Unknown Genre\7-07 Artist B Song Two 2002 192.mp3", transfer.EncodePathFileName(song, "D:\Out", "%t-%T %a %s %y %r", "%g", True))
        ' With both patterns empty, the device file name BBBB.mp3 is used, directly under the
        ' destination.
        Assert.Equal("D:\Out\BBBB.mp3", transfer.EncodePathFileName(song, "D:\Out", "", "", True))
        Dim untagged As DataRow = songs.NewRow
        untagged("path") = ":iPod_Control:Music:F01:DDDD.mp3"
        ' This row carries only a path. The missing track comes out as "__", and the missing
        ' artist and album as "Unknown Artist" and "Unknown Album".
        Assert.Equal("D:\Out\Unknown Artist\__ Unknown Album.mp3", transfer.EncodePathFileName(untagged, "D:\Out", "%T %b", "%a", True))
        ' Past 247 characters the folder becomes "Directory Too Long"; past 259 the name is cut to fit.
        Dim longDestination As String = "D:\" & New String("d"c, 237)
        ' "D:\" plus 237 characters is 240. Adding "\Unknown Genre" makes 254, which is past 247.
        Assert.Equal(longDestination & "\Directory Too Long\Artist B - Song Two.mp3", transfer.EncodePathFileName(song, longDestination, "%a - %s", "%g", True))
        song("title") = New String("t"c, 100)
        ' The uncut path would be 200 + 1 + 100 + 4 = 305 characters. The expectation keeps 49
        ' title characters, 254 in all.
        Dim cut As String = transfer.EncodePathFileName(song, "D:\" & New String("d"c, 197), "%s", "", True)
        Assert.Equal("D:\" & New String("d"c, 197) & "\" & New String("t"c, 49) & ".mp3", cut)
        transfer.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub TheCustomButtonKeepsTheLicenceRules()
        Configure("%s", "")
        Dim transfer As MusicTransfer = Open()
        ' No song is chosen here.
        Assert.Equal({"Please select the songs to copy."}, Dialogs.Run(AddressOf transfer.CustomButton1Clicked))
        transfer = Open(0, 1)
        ' Two songs are chosen, not as a trial, and the test expects the registration message.
        Assert.Matches("^Copying songs needs a registered copy of .+\.$", Dialogs.Run(AddressOf transfer.CustomButton1Clicked).Single)
        transfer.IsTrialVersion = True
        ' As a trial, two songs exceed the one-song limit.
        Assert.Matches("^The trial version of .+ copies 1 song at a time\.", Dialogs.Run(AddressOf transfer.CustomButton1Clicked).Single)
        ' None of the refused clicks may have copied anything.
        Assert.Empty(Directory.GetFileSystemEntries(Destination))
        transfer.iPodMounted = False
        Assert.Equal({"Please connect an iPod first."}, Dialogs.Run(AddressOf transfer.CustomButton1Clicked))
        ' Within the trial limit: the Parameters dialog, then the transfer on OK.
        transfer = Open(2)
        transfer.IsTrialVersion = True
        Dim seen As List(Of String) = Dialogs.Run(AddressOf transfer.CustomButton1Clicked,
            Sub(dialog)
                ' BeginInvoke posts the click so it runs after this timer tick returns. Every
                ' other dialog, here the free-space question, is answered Yes.
                If TypeOf dialog Is Parameters Then dialog.BeginInvoke(New Action(Sub() Dialogs.Click(dialog, "btnTransfer"))) Else dialog.DialogResult = DialogResult.Yes
            End Sub)
        Assert.Equal({"Parameters", "There may not be enough free space at the destination." & Environment.NewLine & "Copy the songs anyway?"}, seen)
        Assert.Equal(3000, Copied("Song Three.mp3"))
    End Sub

    <Fact>
    Public Sub ParametersShowsTheSpaceAndSavesTheSettings()
        Configure("%a - %s", "%g")
        Dim transfer As MusicTransfer = Open(0, 1)
        Dim required As String = Nothing
        Dim sample As String = Nothing
        ' Parameters is opened directly, fed with the songs chosen in the browser.
        Dim parameters As New Parameters With {.SongTable = CType(transfer.Controls.Find("sbcBrowser", True)(0), SongBrowserControl).SelectedSongs}
        Dim seen As List(Of String) = Dialogs.Run(
            Sub() parameters.ShowDialog(),
            Sub(dialog)
                If TypeOf dialog Is Parameters Then
                    dialog.BeginInvoke(New Action(
                        Sub()
                            ' The required space is read before anything changes. 1000 + 2000
                            ' bytes shows as 0.00 MB.
                            required = dialog.Controls.Find("lblRequiredSpace", True)(0).Text
                            Dim destination As Control = dialog.Controls.Find("txtDestination", True)(0)
                            ' A blank destination makes Transfer show the destination message,
                            ' which the Else branch answers, and the dialog stays open for the
                            ' next clicks.
                            destination.Text = ""
                            Dialogs.Click(dialog, "btnTransfer")
                            Dialogs.Click(dialog, "btnAdvanced")
                            destination.Text = "C:\Music"
                            CType(dialog.Controls.Find("chkTransferToiTunes", True)(0), CheckBox).Checked = False
                            Dialogs.Click(dialog, "btnTransfer")
                        End Sub))
                ElseIf TypeOf dialog Is Advanced Then
                    dialog.BeginInvoke(New Action(
                        Sub()
                            ' The sample is read before the filename pattern changes.
                            sample = dialog.Controls.Find("lblSample", True)(0).Text
                            dialog.Controls.Find("txtFilename", True)(0).Text = "%t %s"
                            Dialogs.Click(dialog, "btnOK")
                        End Sub))
                Else
                    dialog.DialogResult = DialogResult.OK
                End If
            End Sub)
        Assert.Equal("0.00 MB (2 songs)", required)
        ' The order shows that the empty-destination message came before Advanced opened.
        Assert.Equal({"Parameters", "Please choose a destination folder.", "Advanced"}, seen)
        Assert.Equal(Destination & "\Unknown Genre\Unknown Artist - ", sample)
        Dim settings As New SettingsDB
        ' All three edits made inside the dialogs must reach the stored settings.
        Assert.Equal("%t %s", settings.GetSetting("Export Music", "TransferCustomFilename", ""))
        Assert.Equal("C:\Music", settings.GetSetting("Export Music", "TransferDestination", ""))
        Assert.Equal("False", settings.GetSetting("Export Music", "TransferToiTunes", ""))
    End Sub
End Class
