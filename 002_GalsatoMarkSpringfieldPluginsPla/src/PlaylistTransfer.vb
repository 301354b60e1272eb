' Lists the playlists stored in the device's song database as checkable items, and copies the
' checked ones into the PC's iTunes library through the iTunes COM interface. The list is rebuilt
' on load and whenever the device changes state, and each item keeps its playlist index as a
' second sub-item. The custom button passes the checked items to ExportPlaylists, which uses
' GetPlaylistSongs to turn each index into song rows. For each song, it adds the matching iTunes
' library track to a playlist of the same name. Each long step runs between OnMessageStart and
' OnMessageStop, and a Finally block makes sure the stop call happens.
Imports Microsoft.VisualBasic
Imports System.Environment
Imports System.ComponentModel
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports Manzana
Imports System.Data.OleDb

Partial Public Class PlaylistTransfer

#Region "Controls and variables"

    ''' <summary>
    ''' Looks up the user-facing message texts by key, such as MSG_NO_PLAYLISTS_SELECTED, from the
    ''' resource set embedded in this assembly.
    ''' </summary>
    Private textRes As New Resources.ResourceManager("Galsato.Mark.Springfield.Plugins.PlaylistTransferPlugin.AppText", _
                                                 System.Reflection.Assembly.GetExecutingAssembly)

#End Region

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "User interface methods"

    Private Sub PlaylistTransfer_Load(ByVal sender As Object, _
                                      ByVal e As System.EventArgs) Handles MyBase.Load

        ' Fills the list as soon as the control loads, so it is never shown empty while a device
        ' is mounted.
        GetiPodPlaylists()

    End Sub

    Private Sub lvwPlaylist_Resize(ByVal sender As Object, _
                                   ByVal e As System.EventArgs) Handles lvwPlaylist.Resize

        ' Stretches the name column to the control width less 20 pixels, so long playlist names
        ' stay visible after a resize.
        lvwPlaylist.Columns(0).Width = lvwPlaylist.Width - 20

    End Sub

    Private Sub btnSelectAll_Click(ByVal sender As Object, _
                                   ByVal e As System.EventArgs) Handles btnSelectAll.Click

        Dim LvwItem As System.Windows.Forms.ListViewItem

        ' Only changes the check state; nothing is exported until the custom button is pressed.
        For Each LvwItem In lvwPlaylist.Items
            LvwItem.Checked = True
        Next

    End Sub

    Private Sub btnUnselectAll_Click(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) Handles btnUnselectAll.Click

        Dim LvwItem As System.Windows.Forms.ListViewItem

        For Each LvwItem In lvwPlaylist.Items
            LvwItem.Checked = False
        Next

    End Sub

#End Region

#Region "Custom button click methods"

    Public Overrides Sub CustomButton1Clicked()

        ' Export runs only when at least one playlist is checked, otherwise the user gets a
        ' localized notice instead.
        If lvwPlaylist.CheckedItems.Count > 0 Then
            ExportPlaylists()
        Else
            MessageBox.Show(textRes.GetString("MSG_NO_PLAYLISTS_SELECTED"), _
                            Application.ProductName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)
        End If

    End Sub

#End Region

#Region "Methods called from the main form"

    Private Sub GetiPodPlaylists()

        ' Clearing before the mount check means an unmounted device leaves an empty list, not
        ' stale playlists from an earlier device.
        lvwPlaylist.Items.Clear()

        If iPodMounted = True Then

            OnMessageStart(textRes.GetString("MSG_READING_ITUNESDB"), _
                           textRes.GetString("MSG_GETTING_PLAYLISTS"), False)

            Try

                Dim iTDB As Libraries.PluginLibrary.iTunesDB
                ' A Touch is opened through its device object, while other models are opened from
                ' their drive.
                If iPodType = Libraries.PluginLibrary.iPod.iPodTypes.iPodTouch Then
                    iTDB = New Libraries.PluginLibrary.iTunesDB(iPodTouch)
                Else
                    iTDB = New Libraries.PluginLibrary.iTunesDB(iPodDrive)
                End If

                Dim dtiPodPlaylists As DataTable = iTDB.GetPlaylistTable

                Dim drPlaylist As DataRow
                Dim lvwItem As ListViewItem

                For Each drPlaylist In dtiPodPlaylists.Rows

                    ' The name becomes sub-item 0 and the index sub-item 1; ExportPlaylists reads
                    ' both back by those positions.
                    lvwItem = New ListViewItem(drPlaylist.Item("name").ToString)
                    lvwItem.SubItems.Add(drPlaylist.Item("index").ToString)
                    lvwPlaylist.Items.Add(lvwItem)

                Next

            Catch ex As Exception

                ' On failure the error is logged and the list keeps whatever rows were added
                ' before the exception.
                Libraries.PluginLibrary.LogFile.WriteLog("PlaylistPlugin.Playlist.GetiPodPlaylists", _
                                                         ex.Message, True, True)

            Finally

                OnMessageStop()

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds one playlist's songs in playlist order by joining the playlist-song table to the
    ''' song table on songindex.
    ''' </summary>
    Private Function GetPlaylistSongs(ByVal PlaylistIndex As Integer) As DataTable

        Try

            Dim iTDB As Libraries.PluginLibrary.iTunesDB
            If iPodType = Libraries.PluginLibrary.iPod.iPodTypes.iPodTouch Then
                iTDB = New Libraries.PluginLibrary.iTunesDB(iPodTouch)
            Else
                iTDB = New Libraries.PluginLibrary.iTunesDB(iPodDrive)
            End If

            Dim dtSongs As DataTable = iTDB.GetSongDataTable()

            ' Clone copies only the columns, so the result has the song table's schema but starts
            ' with no rows.
            Dim dtNewSongs As DataTable = dtSongs.Clone

            'first, get the list of songs
            Dim dtPlaylist As DataTable = iTDB.GetPlaylistSongTable

            'get proper playlist
            Dim drPlaylists() As DataRow = _
                dtPlaylist.Select("playlistindex = " & PlaylistIndex.ToString)

            Dim drPlaylist As DataRow
            Dim drSongs() As DataRow
            Dim drSong As DataRow

            ' Each membership row points at one song; for example, rows with songindex 12 and then
            ' 40 add song 12 and then song 40. A song listed twice is added twice.
            For Each drPlaylist In drPlaylists
                drSongs = dtSongs.Select("index = " & drPlaylist.Item("songindex").ToString)

                ' Membership rows whose song index is missing from the song table are skipped
                ' rather than failing.
                If drSongs.Length > 0 Then
                    drSong = drSongs(0)
                    ' ItemArray copies the field values, because a row that already belongs to
                    ' dtSongs cannot be added to another table.
                    dtNewSongs.Rows.Add(drSong.ItemArray)
                End If
            Next

            Return dtNewSongs

        Catch ex As Exception

            ' The empty table returned here has no rows, so the export loop simply adds nothing
            ' for this playlist.
            Libraries.PluginLibrary.LogFile.WriteLog("ExportPlaylist.GetPlayllistSongs", _
                                                         ex.Message, True, True)

            ' No songs, so the export goes on with the next playlist.
            Return New DataTable

        End Try

    End Function

    Public Overrides Sub iPodChanged()

        'When the iPod changes state (mounted/unmounted), refresh the playlists so
        'you're not sending playlist information from one device to the next by accident.

        If Me.FindForm Is Nothing = False Then
            ' The refresh is skipped while the control is not hosted on a form.
            GetiPodPlaylists()
        End If

    End Sub

#End Region

#Region "Playlist export via iTunes"

    Private Sub ExportPlaylists()

        OnMessageStart(textRes.GetString("MSG_TRANSFERRING_PLAYLISTS"), "", False)

        Try

            ' Creating the COM object starts or attaches to iTunes. If iTunes is not registered,
            ' this throws, and the Catch below recognizes that case.
            Dim iTunes As New iTunesLib.iTunesAppClass()

            'get the PC's Music library (main area)
            Dim MusicLibrary As iTunesLib.IITLibraryPlaylist = iTunes.LibraryPlaylist
            Dim UserPlaylist As iTunesLib.IITUserPlaylist
            Dim MusicSource As iTunesLib.IITSource = iTunes.LibrarySource
            Dim iPlaylists As iTunesLib.IITPlaylistCollection = MusicSource.Playlists

            For Each lvwItem As ListViewItem In lvwPlaylist.CheckedItems

                Dim strPlaylistName As String = lvwItem.SubItems(0).Text
                ' Reads back the index stored as sub-item 1 when the list was filled.
                Dim iPlaylistIndex As Integer = Convert.ToInt32(lvwItem.SubItems(1).Text)
                OnMessageUpdate(strPlaylistName)

                'Make a new playlist with the name
                '(or use one already with that name)
                UserPlaylist = iPlaylists.ItemByName(strPlaylistName)
                ' When no iTunes playlist has this name, one is created, so existing playlists are
                ' added to rather than replaced. Smart playlists found by name are left untouched.
                If UserPlaylist Is Nothing Then
                    UserPlaylist = iTunes.CreatePlaylist(strPlaylistName)
                End If

                'make it so only non-smart playlists are being transfered
                If UserPlaylist.Smart = False Then

                    'get all the songs in the playlist on the device
                    Dim dataPlaylist As DataTable = GetPlaylistSongs(iPlaylistIndex)

                    'get the tracks from the new list
                    For Each drPlaylist As DataRow In dataPlaylist.Rows

                        ' These three fields are the only key used to match device songs against
                        ' iTunes tracks.
                        Dim strTrack As String = drPlaylist.Item("title").ToString
                        Dim strAlbum As String = drPlaylist.Item("album").ToString
                        Dim strArtist As String = drPlaylist.Item("artist").ToString

                        OnMessageUpdate(strPlaylistName & Environment.NewLine & strTrack)

                        'see if the track is already in the playlist
                        'if it is, don't re-add it

                        'find a track in the old playlist that matches correctly
                        'if not, add it from the new list
                        Dim AddTrack As Boolean = True

                        ' The name search can return Nothing or partial hits, so each result is
                        ' compared exactly on title, album and artist.
                        Dim iTracks As iTunesLib.IITTrackCollection = _
                            UserPlaylist.Search(strTrack, iTunesLib.ITPlaylistSearchField.ITPlaylistSearchFieldSongNames)

                        If iTracks Is Nothing = False Then

                            For Each NewTrack As iTunesLib.IITTrack In iTracks

                                If NewTrack.Name = strTrack AndAlso _
                                    NewTrack.Album = strAlbum AndAlso _
                                    NewTrack.Artist = strArtist Then
                                    ' An exact match already in the playlist means the song is not
                                    ' added again, so repeating an export does not create
                                    ' duplicates.
                                    AddTrack = False
                                    Exit For
                                End If

                            Next

                        End If

                        'this part adds the track to the playlist if it doesn't match exactly.
                        If AddTrack = True Then

                            ' Candidates come from the whole library; if no exact title, album and
                            ' artist match exists there, the song is skipped without notice.
                            iTracks = MusicLibrary.Search(strTrack, iTunesLib.ITPlaylistSearchField.ITPlaylistSearchFieldSongNames)
                            If iTracks Is Nothing = False Then

                                For Each NewTrack As iTunesLib.IITTrack In iTracks

                                    If NewTrack.Name = strTrack AndAlso _
                                        NewTrack.Album = strAlbum AndAlso _
                                        NewTrack.Artist = strArtist Then
                                        ' Only the first exact library match is added, even if the
                                        ' library holds duplicate copies.
                                        UserPlaylist.AddTrack(NewTrack)
                                        Exit For
                                    End If

                                Next

                            End If

                        End If

                    Next

                End If

            Next

        Catch ex As Exception

            ' A COM registration failure is spotted from the exception text and shown as the
            ' no-iTunes message; any other error is only logged.
            If ex.Message.IndexOf("not valid or not registered") > -1 Then
                MessageBox.Show(textRes.GetString("MSG_NO_ITUNES"))
            Else
                Libraries.PluginLibrary.LogFile.WriteLog("PlaylistPlugin.Playlist.ExportPlaylists", _
                                                         ex.Message, True, True)
            End If

        Finally

            ' Always ends the progress message, including after an error partway through the
            ' playlists.
            OnMessageStop()

        End Try

    End Sub

#End Region

End Class
