''' <summary>
''' Lists the songs of the mounted device (title, artist, album); the songs the user selects are
''' SelectedSongs, with the columns of iTunesDB's song table.
''' </summary>
Public Class SongBrowserControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised only while iPodChanged reads the database, so a host can show a status line during
    ''' the read.
    ''' </summary>
    Public Event MessageStart(ByVal Title As String, ByVal Message As String, ByVal DisplayCancelButton As Boolean)
    Public Event MessageUpdate(ByVal Message As String)
    Public Event MessageStop()

    Public Property iPod As SharePodLib.IPod
    Public Property iPodDrive As String
    Public Property iPodMounted As Boolean
    Public Property isTouch As Boolean

    ''' <summary>
    ''' Replaced by each iPodChanged; its rows are the Tag of the list items, which SelectedSongs
    ''' copies.
    ''' </summary>
    Private Songs As New DataTable
    Private ReadOnly lvwSongs As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}

    Public Sub New()
        lvwSongs.Columns.Add("Title", 200)
        lvwSongs.Columns.Add("Artist", 150)
        lvwSongs.Columns.Add("Album", 150)
        Controls.Add(lvwSongs)
    End Sub

    ''' <summary>Lists the songs of the mounted device again; an empty list when none is mounted.</summary>
    Public Sub iPodChanged()
        lvwSongs.Items.Clear()
        ' A fresh table with no columns, so SelectedSongs gives an empty table with no columns
        ' when no device is mounted.
        Songs = New DataTable
        If iPodMounted Then
            RaiseEvent MessageStart("Reading iTunesDB", "Getting the songs from the iPod...", False)
            Try
                ' Any failure while reading or parsing the file is logged and shown, and the list
                ' keeps the items added before it.
                Songs = New iTunesDB(iPodDrive).GetSongDataTable
                RaiseEvent MessageUpdate("Listing " & Songs.Rows.Count.ToString & " songs...")
                For Each song As DataRow In Songs.Rows
                    Dim item As New ListViewItem(New String() {song("title").ToString, song("artist").ToString, song("album").ToString})
                    item.Tag = song
                    lvwSongs.Items.Add(item)
                Next
            Catch ex As Exception
                LogFile.WriteLog("PluginLibrary.SongBrowserControl.iPodChanged", ex.Message, True, True)
            Finally
                ' In Finally so that the host's status line is cleared even after a failure.
                RaiseEvent MessageStop()
            End Try
        End If
    End Sub

    Public ReadOnly Property SelectedSongs As DataTable
        Get
            ' Clone copies only the columns, and ImportRow then copies each selected row, so edits
            ' to the result leave the listed rows alone. Rows come in list order: selecting items
            ' 0 and 2 gives songs 101 and 103.
            Dim selected As DataTable = Songs.Clone
            For Each item As ListViewItem In lvwSongs.SelectedItems
                selected.ImportRow(CType(item.Tag, DataRow))
            Next
            Return selected
        End Get
    End Property
End Class
