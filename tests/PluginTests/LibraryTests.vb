''' <summary>
''' Checks the shared library against sample device folders. It covers how the database is parsed
''' into songs, playlists and playlist entries, how the device type and name are found, how settings
''' are kept, how file names are cleaned, and how the song browser lists and returns songs. The
''' settings test writes to the real Settings.xml, so it uses a fresh key each run.
''' </summary>
Public Class LibraryTests
    <Fact>
    Public Sub iTunesDBReadsSongsPlaylistsAndEntries()
        Dim db As New iTunesDB(TestDevice.Create())
        Dim songs As DataTable = db.GetSongDataTable
        Assert.Equal(3, songs.Rows.Count)
        ' index is the mhit track id, not a row number.
        Dim song As DataRow = songs.Select("index = 102")(0)
        Assert.Equal({"Song Two", "Artist B", "Album Y", "", ":iPod_Control:Music:F01:BBBB.mp3"},
                     {song("title"), song("artist"), song("album"), song("genre"), song("path")})
        Assert.Equal(2000L, song("size"))
        Assert.Equal({7, 2002, 192}, {song("track"), song("year"), song("bitrate")})
        Dim playlists As DataTable = db.GetPlaylistTable
        ' Playlist 0, the master playlist, carries the device's name, which GetiPodName falls back
        ' to below.
        Assert.Equal({"Test iPod", "Road Trip", "Second Song"}, playlists.Rows.Cast(Of DataRow).Select(Function(r) r("name")))
        Assert.Equal({0, 1, 2}, playlists.Rows.Cast(Of DataRow).Select(Function(r) r("index")))
        Assert.Equal({101, 103}, db.GetPlaylistSongTable.Select("playlistindex = 1").Select(Function(r) r("songindex")))
    End Sub

    <Fact>
    Public Sub iPodTypeComesFromSysInfoTheniTunesSD()
        Dim drive As String = TestDevice.NewTempFolder()
        ' No Windows service manager here: the service counts as not running, and its lookup finds no type.
        Assert.False(iPod.IsiPodServiceRunning())
        Assert.Equal(iPod.iPodTypes.iPodUnknown, New iPod(drive).iPodType)
        Directory.CreateDirectory(drive & "iPod_Control/iTunes")
        File.WriteAllBytes(drive & "iPod_Control/iTunes/iTunesSD", New Byte(3) {})
        ' An iTunesSD file alone is enough for a shuffle while no SysInfo exists.
        Assert.Equal(iPod.iPodTypes.iPodshuffle, New iPod(drive).iPodType)
        Directory.CreateDirectory(drive & "iPod_Control/Device")
        ' Once SysInfo exists, it decides the type over iTunesSD, and its ModelNumStr value
        ' becomes ModelNumber.
        File.WriteAllText(drive & "iPod_Control/Device/SysInfo", "BoardHwName: iPod Q98" & vbLf & "ModelNumStr: xA350" & vbLf)
        Dim nano As New iPod(drive)
        Assert.Equal(iPod.iPodTypes.iPodnanoWhite, nano.iPodType)
        Assert.Equal("xA350", nano.ModelNumber)
    End Sub

    <Fact>
    Public Sub GetiPodNameTakesDeviceInfoElseTheMasterPlaylist()
        Dim drive As String = TestDevice.Create()
        Assert.Equal("Test iPod", iPod.GetiPodName(drive))
        ' A DeviceInfo file, when present, wins over the master playlist's name.
        File.WriteAllBytes(drive & "iPod_Control/iTunes/DeviceInfo", {3, 0, 65, 0, 66, 0, 67, 0})
        Assert.Equal("ABC", iPod.GetiPodName(drive))
    End Sub

    <Fact>
    Public Sub SettingsDBKeepsAValueAcrossInstances()
        Dim key As String = Guid.NewGuid.ToString
        Assert.Equal("default", New SettingsDB().GetSetting("Tests", key, "default"))
        ' Separate instances force the value through the file, which SetSetting saves on every
        ' call.
        Call New SettingsDB().SetSetting("Tests", key, "kept")
        Assert.Equal("kept", New SettingsDB().GetSetting("Tests", key, "default"))
    End Sub

    <Fact>
    Public Sub MakeValidFileSystemNameKeepsBackslashOnlyInAPath()
        ' Each of / : ? < > becomes "_" while spaces stay.
        Assert.Equal("AC_DC_ Live_ _1_", Utilities.MakeValidFileSystemName("AC/DC: Live? <1>", False))
        ' The tab is a control character, and "\" is not allowed outside a path, so both become
        ' "_".
        Assert.Equal("a_b_c", Utilities.MakeValidFileSystemName("a\b" & vbTab & "c", False))
        Assert.Equal("Rock\AC_DC\Live_", Utilities.MakeValidFileSystemName("Rock\AC/DC\Live*", True))
    End Sub

    <Fact>
    Public Sub SongBrowserListsTheSongsAndReturnsTheSelectedRows()
        Dim browser As New SongBrowserControl With {.iPodDrive = TestDevice.Create(), .iPodMounted = True}
        Using form As New Form
            form.Controls.Add(browser)
            form.Show()
            browser.iPodChanged()
            Dim list As ListView = CType(browser.Controls(0), ListView)
            Assert.Equal({"Song One", "Song Two", "Song Three"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
            list.Items(0).Selected = True
            list.Items(2).Selected = True
            Dim selected As DataTable = browser.SelectedSongs
            ' SelectedSongs keeps list order, and its index column holds the track id.
            Assert.Equal({101, 103}, selected.Rows.Cast(Of DataRow).Select(Function(r) r("index")))
            Assert.Equal("Artist A", selected.Rows(1)("artist"))
            browser.iPodMounted = False
            browser.iPodChanged()
            ' Calling iPodChanged again while unmounted clears the list.
            Assert.Empty(list.Items)
        End Using
    End Sub
End Class
