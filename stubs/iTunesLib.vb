' Stand-in for the iTunes COM library (iTunesLib): iTunes is a host program these machines lack.
' Its library is one XML file, iTunesApp.LibraryFile (<application data>/iTunes/iTunes Library.xml):
'   <library>
'     <track name="..." album="..." artist="..." location="..."/>      (the library's tracks)
'     <playlist name="..." smart="false"> <track .../> </playlist>      (user playlists and their tracks)
'   </library>
' It is loaded when the class is created and saved on each change.
Imports System.Xml.Linq

Namespace iTunesLib
    Public Enum ITPlaylistSearchField
        ITPlaylistSearchFieldSongNames
    End Enum

    Public Class iTunesApp
        Friend ReadOnly Library As XElement

        Public Shared ReadOnly Property LibraryFile As String
            Get
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "iTunes", "iTunes Library.xml")
            End Get
        End Property

        Public Sub New()
            Library = If(IO.File.Exists(LibraryFile), XElement.Load(LibraryFile), <library/>)
        End Sub

        Friend Sub Save()
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(LibraryFile))
            Library.Save(LibraryFile)
        End Sub

        Public ReadOnly Property LibraryPlaylist As IITLibraryPlaylist
            Get
                Return New IITLibraryPlaylist(Me, Library)
            End Get
        End Property

        Public ReadOnly Property LibrarySource As IITSource
            Get
                Return New IITSource(Me)
            End Get
        End Property

        Public Function CreatePlaylist(ByVal Name As String) As IITUserPlaylist
            Dim playlist As XElement = <playlist name=<%= Name %> smart="false"/>
            Library.Add(playlist)
            Save()
            Return New IITUserPlaylist(Me, playlist)
        End Function
    End Class

    Public Class iTunesAppClass
        Inherits iTunesApp
    End Class

    Public Class IITSource
        Public ReadOnly Playlists As IITPlaylistCollection

        Friend Sub New(ByVal App As iTunesApp)
            Playlists = New IITPlaylistCollection(App)
        End Sub
    End Class

    Public Class IITPlaylistCollection
        Private ReadOnly App As iTunesApp

        Friend Sub New(ByVal App As iTunesApp)
            Me.App = App
        End Sub

        ''' <summary>The user playlist of that name, or Nothing.</summary>
        Public Function ItemByName(ByVal Name As String) As IITUserPlaylist
            For Each playlist As XElement In App.Library.Elements("playlist")
                If playlist.@name = Name Then Return New IITUserPlaylist(App, playlist)
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>A list of tracks: the library itself, or a user playlist.</summary>
    Public MustInherit Class IITPlaylist
        Protected ReadOnly App As iTunesApp
        Protected ReadOnly Node As XElement

        Friend Sub New(ByVal App As iTunesApp, ByVal Node As XElement)
            Me.App = App
            Me.Node = Node
        End Sub

        ''' <summary>The tracks whose name contains the text, or Nothing when none does.</summary>
        Public Function Search(ByVal Text As String, ByVal Field As ITPlaylistSearchField) As IITTrackCollection
            Dim found As New IITTrackCollection
            For Each track As XElement In Node.Elements("track")
                If track.@name.IndexOf(Text, StringComparison.OrdinalIgnoreCase) > -1 Then found.Add(New IITFileOrCDTrack(App, track))
            Next
            Return If(found.Count > 0, found, Nothing)
        End Function

        ''' <summary>Adds a file to the library (and to this playlist) as a track named after the file.</summary>
        Public Function AddFile(ByVal Path As String) As IITOperationStatus
            ' Names the track after the file and leaves album and artist empty, unlike iTunes,
            ' which fills them from the file's tags.
            Dim track As XElement = <track name=<%= IO.Path.GetFileNameWithoutExtension(Path) %> album="" artist="" location=<%= Path %>/>
            If Node IsNot App.Library Then App.Library.Add(New XElement(track))
            Node.Add(track)
            App.Save()
            Dim status As New IITOperationStatus
            status.Tracks.Add(New IITFileOrCDTrack(App, track))
            Return status
        End Function
    End Class

    Public Class IITLibraryPlaylist
        Inherits IITPlaylist

        Friend Sub New(ByVal App As iTunesApp, ByVal Node As XElement)
            MyBase.New(App, Node)
        End Sub
    End Class

    Public Class IITUserPlaylist
        Inherits IITPlaylist

        Friend Sub New(ByVal App As iTunesApp, ByVal Node As XElement)
            MyBase.New(App, Node)
        End Sub

        Public ReadOnly Property Smart As Boolean
            Get
                Return Node.@smart = "true"
            End Get
        End Property

        Public Sub AddTrack(ByVal Track As IITTrack)
            Node.Add(New XElement(Track.Node))
            App.Save()
        End Sub
    End Class

    Public Class IITTrackCollection
        Inherits List(Of IITTrack)
    End Class

    Public Class IITOperationStatus
        ''' <summary>
        ''' Always False here, so every add is complete on return; in iTunes an add can still be in
        ''' progress.
        ''' </summary>
        Public ReadOnly InProgress As Boolean = False
        Public ReadOnly Tracks As New IITTrackCollection
    End Class

    Public Class IITTrack
        Private ReadOnly App As iTunesApp
        Friend ReadOnly Node As XElement

        Friend Sub New(ByVal App As iTunesApp, ByVal Node As XElement)
            Me.App = App
            Me.Node = Node
        End Sub

        Private Sub SetValue(ByVal Name As String, ByVal Value As String)
            Node.SetAttributeValue(Name, Value)
            App.Save()
        End Sub

        Public Property Name As String
            Get
                Return Node.@name
            End Get
            Set(ByVal Value As String)
                SetValue("name", Value)
            End Set
        End Property

        Public Property Album As String
            Get
                Return Node.@album
            End Get
            Set(ByVal Value As String)
                SetValue("album", Value)
            End Set
        End Property

        Public Property Artist As String
            Get
                Return Node.@artist
            End Get
            Set(ByVal Value As String)
                SetValue("artist", Value)
            End Set
        End Property
    End Class

    ''' <summary>A track of a file; only name, album, artist and location are kept in the library file.</summary>
    Public Class IITFileOrCDTrack
        Inherits IITTrack

        Friend Sub New(ByVal App As iTunesApp, ByVal Node As XElement)
            MyBase.New(App, Node)
        End Sub

        ''' <summary>
        ''' Plain properties: a value set here stays in this object and never reaches the library
        ''' file, unlike iTunes, where setting one changes the track.
        ''' </summary>
        Public Property Rating As Integer
        Public Property PlayedCount As Integer
        Public Property PlayedDate As Date
        Public Property DiscCount As Integer
        Public Property DiscNumber As Integer
        Public Property Genre As String
        Public Property TrackCount As Integer
        Public Property TrackNumber As Integer
        Public Property VolumeAdjustment As Integer
        Public Property Year As Integer
        Public Property Start As Integer
        Public Property Finish As Integer
        Public Property ExcludeFromShuffle As Boolean
        Public Property RememberBookmark As Boolean
        Public Property Category As String
        Public Property Comment As String
        Public Property Compilation As Boolean
        Public Property Composer As String
        Public Property Grouping As String
    End Class
End Namespace
