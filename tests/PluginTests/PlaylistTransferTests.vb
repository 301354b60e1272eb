Imports System.Xml.Linq
Imports Galsato.Mark.Springfield.Plugins.PlaylistTransferPlugin

''' <summary>
''' Each export test writes the library file before opening the plug-in, and reads it back
''' afterwards.
''' </summary>
Public Class PlaylistTransferTests
    ' The plug-in on a form, as the host joins it to a device folder.
    Private Shared Function Open(ByVal Drive As String, Optional ByVal Touch As Boolean = False) As PlaylistTransfer
        Dim plugin As New PlaylistTransfer With {.iPodDrive = Drive, .iPodMounted = True, .iPod = New SharePodLib.IPod(Drive), .Dock = DockStyle.Fill}
        If Touch Then
            ' A touch is given its type and a Manzana device object. Other devices take their type
            ' from the folder.
            plugin.iPodType = iPod.iPodTypes.iPodTouch
            plugin.iPodTouch = New Manzana.iPhone(Drive)
        Else
            plugin.iPodType = New iPod(Drive).iPodType
        End If
        Dim form As New Form
        form.Controls.Add(plugin)
        form.Show()
        Return plugin
    End Function

    Private Shared Function Playlists(ByVal Plugin As PlaylistTransfer) As ListView
        ' Indexing Controls by name looks only at direct children, unlike Controls.Find.
        Return CType(Plugin.Controls("lvwPlaylist"), ListView)
    End Function

    ' Writes the iTunes stand-in's library: the given tracks (name, album, artist) and playlists.
    Private Shared Sub WriteLibrary(ByVal ParamArray Items() As XElement)
        ' Creating the folder first lets Save succeed where the library folder does not yet exist.
        Directory.CreateDirectory(Path.GetDirectoryName(iTunesLib.iTunesApp.LibraryFile))
        Call New XElement("library", Items).Save(iTunesLib.iTunesApp.LibraryFile)
    End Sub

    Private Shared Function Track(ByVal Name As String, ByVal Album As String, ByVal Artist As String) As XElement
        Return <track name=<%= Name %> album=<%= Album %> artist=<%= Artist %> location=<%= "/music/" & Name & ".mp3" %>/>
    End Function

    ' The tracks of each user playlist in the library file, as "playlist: track, track".
    Private Shared Function LibraryPlaylists() As String()
        ' Only top-level playlist elements are read. Tracks show as name/album, and an empty
        ' playlist ends in ": ".
        Return XElement.Load(iTunesLib.iTunesApp.LibraryFile).Elements("playlist").Select(
            Function(p) p.@name & ": " & String.Join(", ", p.Elements("track").Select(Function(t) t.@name & "/" & t.@album))).ToArray
    End Function

    Private Shared Sub Check(ByVal Plugin As PlaylistTransfer, ByVal ParamArray Names() As String)
        For Each item As ListViewItem In Playlists(Plugin).Items
            ' Every named playlist is checked and every other one is unchecked.
            item.Checked = Names.Contains(item.Text)
        Next
    End Sub

    <Fact>
    Public Sub ListsThePlaylistsWithTheirIndexAndSelectsAll()
        Dim plugin As PlaylistTransfer = Open(TestDevice.Create())
        Dim list As ListView = Playlists(plugin)
        ' Sub-item 1 holds the playlist's index, with the master list at 0.
        Assert.Equal({"Test iPod:0", "Road Trip:1", "Second Song:2"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & ":" & i.SubItems(1).Text))
        Dialogs.Click(plugin, "btnSelectAll")
        Assert.Equal(3, list.CheckedItems.Count)
        Dialogs.Click(plugin, "btnUnselectAll")
        Assert.Equal(0, list.CheckedItems.Count)
        plugin.iPodMounted = False
        ' After unmounting, iPodChanged must empty the list.
        plugin.iPodChanged()
        Assert.Empty(list.Items)
        plugin.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub ExportAddsTheLibrarysMatchingTracksOnce()
        ' "Song Three" is in the library twice, only once from the device's album; "Song Two" not at all.
        WriteLibrary(Track("Song One", "Album X", "Artist A"), Track("Song Three", "Other Album", "Artist A"), Track("Song Three", "Album X", "Artist A"))
        Dim plugin As PlaylistTransfer = Open(TestDevice.Create())
        Check(plugin, "Road Trip", "Second Song")
        Assert.Empty(Dialogs.Run(AddressOf plugin.CustomButton1Clicked))
        ' Only the Album X copy of Song Three matches. Song Two is not in the library, so Second
        ' Song stays empty.
        Dim expected As String() = {"Road Trip: Song One/Album X, Song Three/Album X", "Second Song: "}
        Assert.Equal(expected, LibraryPlaylists())
        ' A second export must leave the same tracks, none added twice.
        Assert.Empty(Dialogs.Run(AddressOf plugin.CustomButton1Clicked))
        Assert.Equal(expected, LibraryPlaylists())
        plugin.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub ExportLeavesASmartPlaylistAlone()
        ' A smart playlist with the checked name already exists.
        WriteLibrary(Track("Song One", "Album X", "Artist A"), <playlist name="Road Trip" smart="true"/>)
        Dim plugin As PlaylistTransfer = Open(TestDevice.Create())
        Check(plugin, "Road Trip")
        plugin.CustomButton1Clicked()
        Assert.Equal({"Road Trip: "}, LibraryPlaylists())
        plugin.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub NothingCheckedAsksForAPlaylistAndChangesNothing()
        WriteLibrary(Track("Song One", "Album X", "Artist A"))
        Dim plugin As PlaylistTransfer = Open(TestDevice.Create())
        Assert.Equal({"Please check the playlists to export."}, Dialogs.Run(AddressOf plugin.CustomButton1Clicked))
        ' Nothing checked means no playlist element is written.
        Assert.Empty(LibraryPlaylists())
        plugin.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub ATouchIsReadThroughItsDeviceObject()
        WriteLibrary(Track("Song Two", "Album Y", "Artist B"))
        ' The touch device keeps its database under iTunes_Control.
        Dim plugin As PlaylistTransfer = Open(TestDevice.Create(Touch:=True), Touch:=True)
        Assert.Equal({"Test iPod", "Road Trip", "Second Song"}, Playlists(plugin).Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Check(plugin, "Second Song")
        plugin.CustomButton1Clicked()
        ' Only the checked playlist is written, and its one track is found in the library.
        Assert.Equal({"Second Song: Song Two/Album Y"}, LibraryPlaylists())
        plugin.FindForm.Dispose()
    End Sub
End Class
