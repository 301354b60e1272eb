''' <summary>
''' Reads the device's music database. All numbers are little-endian. Every chunk starts with a
''' 4-letter tag, its header length (+4) and its total length (+8; for the lists mhlt and mhlp the
''' number of children). The children of a chunk follow its header: mhbd holds mhsd (type 1 tracks,
''' 2 playlists), each holding one list: mhlt of mhit tracks, or mhlp of mhyp playlists, each with
''' mhod strings and, for playlists, mhip entries.
''' </summary>
Public Class iTunesDB
    ' Column of each mhod string type: 1 title, 2 location, 3 album, 4 artist, 5 genre.
    Private Shared ReadOnly SongColumns() As String = {Nothing, "title", "path", "album", "artist", "genre"}
    Private ReadOnly Data As Byte()
    Private ReadOnly Songs As New DataTable
    Private ReadOnly Playlists As New DataTable
    Private ReadOnly PlaylistSongs As New DataTable

    Public Sub New(ByVal iPodDrive As String)
        Me.New(IO.File.ReadAllBytes(iPodDrive & "iPod_Control\iTunes\iTunesDB"))
    End Sub

    Public Sub New(ByVal iPodTouch As Manzana.iPhone)
        Me.New(iPodTouch.ReadFile("/iTunes_Control/iTunes/iTunesDB"))
    End Sub

    Private Sub New(ByVal Data As Byte())
        Me.Data = Data
        Songs.Columns.Add("index", GetType(Integer))
        For Each name As String In {"title", "artist", "album", "genre", "path"}
            Songs.Columns.Add(name)
        Next
        Songs.Columns.Add("size", GetType(Long))
        For Each name As String In {"track", "year", "bitrate"}
            Songs.Columns.Add(name, GetType(Integer))
        Next
        Playlists.Columns.Add("name")
        Playlists.Columns.Add("index", GetType(Integer))
        PlaylistSongs.Columns.Add("playlistindex", GetType(Integer))
        PlaylistSongs.Columns.Add("songindex", GetType(Integer))

        Dim dataSet As Integer = Number(4)
        For i As Integer = 1 To Number(20)
            Dim dataSetType As Integer = Number(dataSet + 12)
            If dataSetType = 1 OrElse dataSetType = 2 Then
                Dim list As Integer = dataSet + Number(dataSet + 4)
                Dim child As Integer = list + Number(list + 4)
                For position As Integer = 0 To Number(list + 8) - 1
                    If dataSetType = 1 Then ReadTrack(child) Else ReadPlaylist(child, position)
                    child += Number(child + 8)
                Next
            End If
            dataSet += Number(dataSet + 8)
        Next
    End Sub

    Private Function Number(ByVal Offset As Integer) As Integer
        Return BitConverter.ToInt32(Data, Offset)
    End Function

    Private Function Tag(ByVal Offset As Integer) As String
        Return System.Text.Encoding.ASCII.GetString(Data, Offset, 4)
    End Function

    ' An mhod string: its byte length at +28, UTF-16LE text from +40.
    Private Function Text(ByVal Offset As Integer) As String
        Return System.Text.Encoding.Unicode.GetString(Data, Offset + 40, Number(Offset + 28))
    End Function

    ' mhit: +12 number of mhod, +16 track id, +36 size, +44 track number, +52 year, +56 bitrate.
    Private Sub ReadTrack(ByVal Offset As Integer)
        Dim song As DataRow = Songs.NewRow
        song("index") = Number(Offset + 16)
        song("size") = BitConverter.ToUInt32(Data, Offset + 36)
        song("track") = Number(Offset + 44)
        song("year") = Number(Offset + 52)
        song("bitrate") = Number(Offset + 56)
        Dim child As Integer = Offset + Number(Offset + 4)
        For i As Integer = 1 To Number(Offset + 12)
            Dim stringType As Integer = Number(child + 12)
            If Tag(child) = "mhod" AndAlso stringType >= 1 AndAlso stringType <= 5 Then
                song(SongColumns(stringType)) = Text(child)
            End If
            child += Number(child + 8)
        Next
        Songs.Rows.Add(song)
    End Sub

    ' mhyp: +12 number of mhod (the name is type 1), +16 number of mhip (track id at +24).
    Private Sub ReadPlaylist(ByVal Offset As Integer, ByVal Position As Integer)
        Dim name As String = ""
        Dim child As Integer = Offset + Number(Offset + 4)
        For i As Integer = 1 To Number(Offset + 12) + Number(Offset + 16)
            If Tag(child) = "mhod" AndAlso Number(child + 12) = 1 Then
                name = Text(child)
            ElseIf Tag(child) = "mhip" Then
                PlaylistSongs.Rows.Add(Position, Number(child + 24))
            End If
            child += Number(child + 8)
        Next
        Playlists.Rows.Add(name, Position)
    End Sub

    ''' <summary>One row a track: index (track id), title, artist, album, genre, path (as stored), size, track, year, bitrate.</summary>
    Public Function GetSongDataTable() As DataTable
        Return Songs
    End Function

    ''' <summary>One row a playlist: name, index (its position; 0 is the master playlist).</summary>
    Public Function GetPlaylistTable() As DataTable
        Return Playlists
    End Function

    ''' <summary>One row a playlist entry: playlistindex, songindex (the song's index).</summary>
    Public Function GetPlaylistSongTable() As DataTable
        Return PlaylistSongs
    End Function
End Class
