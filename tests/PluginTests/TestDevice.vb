Imports System.Text

' WinForms under Mono is driven from one thread at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Writes a small device folder for the tests: iPod_Control/iTunes/iTunesDB in the documented
''' format, and a music file of each song's size. Songs (id, title, artist, album, genre, file, size,
''' track, year, bitrate) and playlists (the master "Test iPod" holding all, "Road Trip" 101 and 103,
''' "Second Song" 102).
''' </summary>
Public Class TestDevice
    Public Shared ReadOnly Songs As Object()() = {
        New Object() {101, "Song One", "Artist A", "Album X", "Rock", "AAAA.mp3", 1000, 1, 2001, 128},
        New Object() {102, "Song Two", "Artist B", "Album Y", "", "BBBB.mp3", 2000, 7, 2002, 192},
        New Object() {103, "Song Three", "Artist A", "Album X", "Rock", "CCCC.mp3", 3000, 3, 2001, 128}}

    Public Shared Function NewTempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ipod-" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>A new device folder, ending with a separator; a touch keeps its database in iTunes_Control.</summary>
    Public Shared Function Create(Optional ByVal Touch As Boolean = False) As String
        Dim drive As String = NewTempFolder()
        Dim control As String = If(Touch, "iTunes_Control", "iPod_Control")
        Directory.CreateDirectory(Path.Combine(drive, control, "iTunes"))
        Directory.CreateDirectory(Path.Combine(drive, "iPod_Control", "Music", "F01"))
        For Each song As Object() In Songs
            File.WriteAllBytes(Path.Combine(drive, "iPod_Control", "Music", "F01", song(5)), New Byte(song(6) - 1) {})
        Next
        File.WriteAllBytes(Path.Combine(drive, control, "iTunes", "iTunesDB"), Database())
        Return drive
    End Function

    Public Shared Function Database() As Byte()
        Dim tracks As New List(Of Byte())
        For Each song As Object() In Songs
            tracks.Add(Chunk("mhit", 156, {Text(1, song(1)), Text(2, ":iPod_Control:Music:F01:" & song(5)), Text(3, song(3)), Text(4, song(2)), Text(5, song(4))},
                             12, 5, 16, song(0), 36, song(6), 44, song(7), 52, song(8), 56, song(9)))
        Next
        Dim playlists As New List(Of Byte()) From {Playlist("Test iPod", 101, 102, 103), Playlist("Road Trip", 101, 103), Playlist("Second Song", 102)}
        Return Chunk("mhbd", 104, {Chunk("mhsd", 96, {Chunk("mhlt", 92, tracks, 8, tracks.Count)}, 12, 1),
                                   Chunk("mhsd", 96, {Chunk("mhlp", 92, playlists, 8, playlists.Count)}, 12, 2)}, 20, 2)
    End Function

    Private Shared Function Playlist(ByVal Name As String, ByVal ParamArray TrackIds() As Integer) As Byte()
        Dim children As New List(Of Byte()) From {Text(1, Name)}
        children.AddRange(TrackIds.Select(Function(id) Chunk("mhip", 76, {}, 24, id)))
        Return Chunk("mhyp", 108, children, 12, 1, 16, TrackIds.Length)
    End Function

    ' A string mhod: +12 type, byte length at +28, UTF-16LE text from +40.
    Private Shared Function Text(ByVal Type As Integer, ByVal Value As String) As Byte()
        Dim chars As Byte() = Encoding.Unicode.GetBytes(Value)
        Dim body(15) As Byte
        BitConverter.GetBytes(chars.Length).CopyTo(body, 4)
        Return Chunk("mhod", 24, {body.Concat(chars).ToArray}, 12, Type)
    End Function

    ' Tag, header length, total length, then the pairs of offset and value in Fields.
    Private Shared Function Chunk(ByVal Tag As String, ByVal HeaderLength As Integer, ByVal Children As IEnumerable(Of Byte()), ByVal ParamArray Fields() As Integer) As Byte()
        Dim body As Byte() = Children.SelectMany(Function(c) c).ToArray
        Dim header(HeaderLength - 1) As Byte
        Encoding.ASCII.GetBytes(Tag).CopyTo(header, 0)
        BitConverter.GetBytes(HeaderLength).CopyTo(header, 4)
        BitConverter.GetBytes(HeaderLength + body.Length).CopyTo(header, 8)
        For i As Integer = 0 To Fields.Length - 1 Step 2
            BitConverter.GetBytes(Fields(i + 1)).CopyTo(header, Fields(i))
        Next
        Return header.Concat(body).ToArray
    End Function
End Class

''' <summary>Answers the modal dialogs (message boxes, forms) that a test's own call opens.</summary>
Public Class Dialogs
    ''' <summary>
    ''' Runs Action; each dialog it opens is recorded (a message box by its text, a form by its Name)
    ''' and handed to Respond, which by default answers No (a message box) or closes it.
    ''' </summary>
    Public Shared Function Run(ByVal Action As Action, Optional ByVal Respond As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim handled As New List(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList
                    If dialog.Modal AndAlso Not handled.Contains(dialog) Then
                        handled.Add(dialog)
                        Dim text As Reflection.FieldInfo = dialog.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        seen.Add(If(text Is Nothing, dialog.Name, CStr(text.GetValue(dialog))))
                        If Respond Is Nothing Then dialog.DialogResult = DialogResult.No Else Respond(dialog)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            Action()
        Finally
            timer.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>Clicks the named button anywhere on Parent.</summary>
    Public Shared Sub Click(ByVal Parent As Control, ByVal Name As String)
        CType(Parent.Controls.Find(Name, True)(0), Button).PerformClick()
    End Sub
End Class
