' Copies songs chosen in sbcBrowser from a mounted iPod into a folder on the computer, naming each
' file and subfolder from user-set placeholder formats and, if enabled, splitting the output into
' size-limited "Disk N" folders. CustomButton1Clicked checks the device, the selection and the
' licence, then shows the Parameters dialog; on OK, TransferSongs reads the "Export Music"
' settings and walks the selected rows. For each row it calls EncodePathFileName for a
' destination, picks a free file name and copies with iPod.FileSystem. A disabled-by-default
' branch also imports into iTunes and writes tag values through SetTrackData. iPodDrive,
' iPodMounted and iPod are pushed into sbcBrowser on Load and on every device change, and per-song
' failures are gathered into one text report at the end.
Imports Galsato.Mark.Springfield.Libraries.PluginLibrary

Public Class MusicTransfer
    Inherits Galsato.Mark.Springfield.Libraries.PluginLibrary.BasePlugin
#Region "   Translated Text Objects"
    ''' <summary>
    ''' Looks up every user-facing message and the placeholder texts for missing genre, album or
    ''' artist in the AppText resources of this assembly; a key that is not found comes back as
    ''' Nothing.
    ''' </summary>
    Private textRes As New System.Resources.ResourceManager("Galsato.Mark.Springfield.Plugins.MusicTransferPlugin.AppText", System.Reflection.Assembly.GetExecutingAssembly)
#End Region

    ''' <summary>
    ''' Event wiring in AfterInitialize refers to sbcBrowser, so it runs only after
    ''' InitializeComponent has built the designer controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        AfterInitialize()
    End Sub

    ''' <summary>
    ''' Relays the browser's status messages to the host through the base plugin's OnMessage
    ''' methods, so the host shows one message area for both.
    ''' </summary>
    Private Sub AfterInitialize()
        AddHandler sbcBrowser.MessageStart, AddressOf Control_MessageStart
        AddHandler sbcBrowser.MessageUpdate, AddressOf Control_MessageUpdate
        AddHandler sbcBrowser.MessageStop, AddressOf Control_MessageStop
    End Sub
    ''' <summary>
    ''' Hands the current device state to the browser once the control loads, because iPodChanged
    ''' below forwards nothing until the control sits on a form.
    ''' </summary>
    Private Sub MusicTransfer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        sbcBrowser.iPodDrive = iPodDrive
        sbcBrowser.iPodMounted = iPodMounted
        sbcBrowser.iPod = iPod
        sbcBrowser.iPodChanged()
    End Sub
    ''' <summary>
    ''' The host calls this when the selected iPod changes; the base implementation is always
    ''' called, whether or not the browser was updated.
    ''' </summary>
    Public Overrides Sub iPodChanged()
        ' Before the control is placed on a form, FindForm is Nothing and the browser is skipped;
        ' the Load handler then supplies the state later.
        If Not (MyBase.FindForm Is Nothing) Then
            sbcBrowser.iPodDrive = iPodDrive
            sbcBrowser.iPodMounted = iPodMounted
            sbcBrowser.iPod = iPod
            sbcBrowser.iPodChanged()
        End If
        MyBase.iPodChanged()
    End Sub
    ''' <summary>
    ''' Start, update and stop arrive from sbcBrowser in that order and are passed on unchanged,
    ''' keeping the host's message box in step with the browser.
    ''' </summary>
    Private Sub Control_MessageStart(ByVal Title As String, ByVal Message As String, ByVal DisplayCancelButton As Boolean)
        MyBase.OnMessageStart(Title, Message, DisplayCancelButton)
    End Sub
    Private Sub Control_MessageUpdate(ByVal Message As String)
        MyBase.OnMessageUpdate(Message)
    End Sub
    Private Sub Control_MessageStop()
        MyBase.OnMessageStop()
    End Sub
    ''' <summary>
    ''' Entry point for the plugin's button: checks mount state, selection and licence in turn, each
    ''' failure ending with its own message and no transfer.
    ''' </summary>
    Public Overrides Sub CustomButton1Clicked()
        If Me.iPodMounted = True Then
            Dim ps As Parameters
            ps = New Parameters
            ' Only the row count of this table is checked here; TransferSongs reads
            ' sbcBrowser.SelectedSongs again itself.
            ps.SongTable = sbcBrowser.SelectedSongs
            If ps.SongTable.Rows.Count > 0 Then
                'Add trial check - if trial and more than 1 selected, block and show message
                If Me.IsTrialVersion = True OrElse Me.IsRegisteredVersion = True OrElse Me.IsBeta Then
                    ' Trial, registered and beta builds may transfer, but a trial build is held to
                    ' a single song; for example, two selected rows in a trial build show
                    ' MSG_TRIAL_LIMIT_EXCEEDED with "1 song" as the second format argument, and
                    ' nothing is copied.
                    If Me.IsTrialVersion = True AndAlso ps.SongTable.Rows.Count > 1 Then
                        MessageBox.Show(String.Format(Me.textRes.GetString("MSG_TRIAL_LIMIT_EXCEEDED"), Application.ProductName, "1 song"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        ' Only an OK result from the Parameters dialog starts the copy; Cancel
                        ' leaves the selection as it is.
                        If ps.ShowDialog = Windows.Forms.DialogResult.OK Then
                            TransferSongs()
                        End If
                    End If
                Else
                    ' Reached only when none of the trial, registered or beta flags is set.
                    MessageBox.Show(String.Format(Me.textRes.GetString("MSG_UNREG_LIMIT_EXCEEDED"), Application.ProductName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show(Me.textRes.GetString("MSG_NO_SONGS_SELECTED"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' The dialog object is disposed on every branch taken while the iPod is mounted,
            ' whether or not it was shown.
            ps.Dispose()
        Else
            MessageBox.Show(Me.textRes.GetString("MSG_NO_IPOD_SELECTED"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Builds the full destination path for one song from DestinationPath plus the expanded
    ''' DirectoryFormat and FilenameFormat. Returns "" when no file name can be formed, and "ERROR:"
    ''' followed by the message on an exception; TransferSongs tests for both. With SampleOnly True
    ''' nothing is created on disk.
    ''' </summary>
    Public Function EncodePathFileName(ByVal Song As System.Data.DataRow, ByVal DestinationPath As String, ByVal FilenameFormat As String, ByVal DirectoryFormat As String, ByVal SampleOnly As Boolean) As String
        Dim ret As String = ""
        Try
            LogFile.WriteDebugLog("Start of EncodePathFileName")
            Dim thisDestinationPath As String = DestinationPath
            Dim thisFilenameFormat As String = FilenameFormat
            Dim thisDirectoryFormat As String = DirectoryFormat
            ' A DBNull column turns into an empty string here, which the checks below then replace
            ' with the placeholder texts.
            Dim thisGenre As String = Song.Item("genre").ToString
            Dim thisAlbum As String = Song.Item("album").ToString
            Dim thisArtist As String = Song.Item("artist").ToString
            LogFile.WriteDebugLog("song info:")
            LogFile.WriteDebugLog("dest=" & thisDestinationPath)
            LogFile.WriteDebugLog("filename=" & thisFilenameFormat)
            LogFile.WriteDebugLog("directoryname=" & thisDirectoryFormat)
            LogFile.WriteDebugLog("genre=" & thisGenre)
            LogFile.WriteDebugLog("album=" & thisAlbum)
            LogFile.WriteDebugLog("artist=" & thisArtist)

            ' The placeholder texts go into the file name and the directory alike, so a song with
            ' no artist still gets a non-empty folder for %a.
            If thisGenre.Length = 0 Then
                thisGenre = textRes.GetString("TXT_NO_GENRE_INFO")
            End If
            If thisAlbum.Length = 0 Then
                thisAlbum = textRes.GetString("TXT_NO_ALBUM_INFO")
            End If
            If thisArtist.Length = 0 Then
                thisArtist = textRes.GetString("TXT_NO_ARTIST_INFO")
            End If
            ' Placeholders are %a artist, %b album, %g genre, %s title, %t raw track, %y year, %r
            ' bitrate and %T two-digit track. String.Replace is case-sensitive, so replacing %t
            ' leaves %T for the step below. For example, "%a - %s" with artist "X" and title "Y"
            ' becomes "X - Y" before the extension is added.
            If thisFilenameFormat.Length > 0 Then
                thisFilenameFormat = thisFilenameFormat.Replace("%a", thisArtist)
                LogFile.WriteDebugLog("filename 1: " & thisFilenameFormat)
                thisFilenameFormat = thisFilenameFormat.Replace("%b", thisAlbum)
                LogFile.WriteDebugLog("filename 2: " & thisFilenameFormat)
                thisFilenameFormat = thisFilenameFormat.Replace("%g", thisGenre)
                LogFile.WriteDebugLog("filename 3: " & thisFilenameFormat)
                thisFilenameFormat = thisFilenameFormat.Replace("%s", Song.Item("title").ToString)
                LogFile.WriteDebugLog("filename 4: " & thisFilenameFormat)
                thisFilenameFormat = thisFilenameFormat.Replace("%t", Song.Item("track").ToString)
                LogFile.WriteDebugLog("filename 5: " & thisFilenameFormat)
                thisFilenameFormat = thisFilenameFormat.Replace("%y", Song.Item("year").ToString)
                LogFile.WriteDebugLog("filename 6: " & thisFilenameFormat)
                thisFilenameFormat = thisFilenameFormat.Replace("%r", Song.Item("bitrate").ToString)
                LogFile.WriteDebugLog("filename 7: " & thisFilenameFormat)
                ' %T is the track as two digits: track 7 gives "07", track 12 gives "12"; a track
                ' value that cannot convert to Int32, including DBNull, gives "??".
                Try
                    Dim tint As Integer = System.Convert.ToInt32(Song.Item("track"))
                    thisFilenameFormat = thisFilenameFormat.Replace("%T", tint.ToString("00"))
                Catch
                    thisFilenameFormat = thisFilenameFormat.Replace("%T", "??")
                End Try
                LogFile.WriteDebugLog("filename 8: " & thisFilenameFormat)
                ' The extension is taken from the song's device path; a path with no dot, or with
                ' its only dot at position 0, adds no extension.
                Dim ppos As Integer = Song.Item("path").ToString.LastIndexOf(".")
                If ppos > 0 Then
                    Dim thisExt As String = Song.Item("path").ToString.Substring(ppos)
                    thisFilenameFormat &= thisExt
                    LogFile.WriteDebugLog("filename + ext = " & thisFilenameFormat)
                End If
            Else
                ' With no filename format, the device file's own name is used, taken after the
                ' last ":" of the colon-separated device path; for example, ":Music:F01:X.mp3"
                ' gives "X.mp3". A path without a colon past position 0 shows a warning and leaves
                ' the name empty, so the method returns "".
                Dim ppos As Integer = Song.Item("path").ToString.LastIndexOf(":")
                If ppos > 0 Then
                    thisFilenameFormat = Song.Item("path").ToString.Substring(ppos + 1)
                    LogFile.WriteDebugLog("filename 9: " & thisFilenameFormat)
                Else
                    thisFilenameFormat = ""
                    MessageBox.Show(String.Format(textRes.GetString("MSG_FILENAME_PARSE_ERROR"), System.Environment.NewLine, Song.Item("path").ToString), System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                End If
            End If
            LogFile.WriteDebugLog("filename 10: " & thisFilenameFormat)
            ' An empty name skips the whole path build; TransferSongs then skips the song without
            ' adding anything to the error report.
            If thisFilenameFormat.Length > 0 Then
                thisFilenameFormat = Utilities.MakeValidFileSystemName(thisFilenameFormat, False)
                LogFile.WriteDebugLog("valid filename = " & thisFilenameFormat)
                ' Each song value is passed through MakeValidFileSystemName with False before it
                ' goes in, while the backslashes written in the format itself, such as in the
                ' default "%g\%a\%b", stay as separators.
                thisDirectoryFormat = thisDirectoryFormat.Replace("%a", Utilities.MakeValidFileSystemName(thisArtist, False))
                LogFile.WriteDebugLog("directory name 1: " & thisDirectoryFormat)
                thisDirectoryFormat = thisDirectoryFormat.Replace("%b", Utilities.MakeValidFileSystemName(thisAlbum, False))
                LogFile.WriteDebugLog("directory name 2: " & thisDirectoryFormat)
                thisDirectoryFormat = thisDirectoryFormat.Replace("%g", Utilities.MakeValidFileSystemName(thisGenre, False))
                LogFile.WriteDebugLog("directory name 3: " & thisDirectoryFormat)
                thisDirectoryFormat = thisDirectoryFormat.Replace("%s", Utilities.MakeValidFileSystemName(Song.Item("title").ToString, False))
                LogFile.WriteDebugLog("directory name 4: " & thisDirectoryFormat)
                thisDirectoryFormat = thisDirectoryFormat.Replace("%t", Utilities.MakeValidFileSystemName(Song.Item("track").ToString, False))
                LogFile.WriteDebugLog("directory name 5: " & thisDirectoryFormat)
                thisDirectoryFormat = thisDirectoryFormat.Replace("%y", Utilities.MakeValidFileSystemName(Song.Item("year").ToString, False))
                LogFile.WriteDebugLog("directory name 6: " & thisDirectoryFormat)
                thisDirectoryFormat = thisDirectoryFormat.Replace("%r", Utilities.MakeValidFileSystemName(Song.Item("bitrate").ToString, False))
                LogFile.WriteDebugLog("directory name 7: " & thisDirectoryFormat)
                Try
                    Dim tint As Integer = System.Convert.ToInt32(Song.Item("track"))
                    thisDirectoryFormat = thisDirectoryFormat.Replace("%T", tint.ToString("00"))
                Catch
                    thisDirectoryFormat = thisDirectoryFormat.Replace("%T", "??")
                End Try
                LogFile.WriteDebugLog("directory name 8: " & thisDirectoryFormat)
                ' The assembled directory goes through MakeValidFileSystemName a second time, this
                ' time with True, after all placeholders have been filled.
                thisDirectoryFormat = Utilities.MakeValidFileSystemName(thisDirectoryFormat, True)
                LogFile.WriteDebugLog("valid directoryname = " & thisDirectoryFormat)
                ' Adds a trailing backslash only to non-empty parts, so an empty directory format
                ' gives destination plus file name with no doubled separator.
                If Not thisDestinationPath.EndsWith("\") AndAlso thisDestinationPath.Length > 0 Then
                    thisDestinationPath &= "\"
                End If
                If Not thisDirectoryFormat.EndsWith("\") AndAlso thisDirectoryFormat.Length > 0 Then
                    thisDirectoryFormat &= "\"
                End If
                LogFile.WriteDebugLog("directoryname 9: " & thisDirectoryFormat)
                Try
                    ' If the destination and directory together pass 247 characters, every song in
                    ' that position goes to the fixed "Directory Too Long\" folder under the
                    ' destination instead.
                    If thisDestinationPath.Length + thisDirectoryFormat.Length > 247 Then
                        thisDirectoryFormat = "Directory Too Long\"
                    End If
                    LogFile.WriteDebugLog("directoryname 10: " & thisDirectoryFormat)
                    ' When the whole path passes 259 characters, the name is shortened so that the
                    ' path plus a possible "_0000" suffix is at most 259. The check at 181 can
                    ' only fail if the destination alone is still too long after the directory
                    ' fallback.
                    If thisDestinationPath.Length + thisDirectoryFormat.Length + thisFilenameFormat.Length > 259 Then
                        LogFile.WriteDebugLog("after 259 check")
                        If thisDestinationPath.Length + thisDirectoryFormat.Length <= 247 Then
                            LogFile.WriteDebugLog("after 247 check")
                            Dim epos As Integer = thisFilenameFormat.LastIndexOf(".")
                            Dim ext As String = thisFilenameFormat.Substring(epos + 1)
                            ' The 6 reserves room for "_", four counter digits and the dot.
                            ' Example: destination "C:\Music\" (9), directory "Rock\Band\Album\"
                            ' (16), extension "mp3" (3) give 259-9-16-3-6 = 225 name characters,
                            ' and with "_0001.mp3" the path is exactly 259.
                            Dim cutOff As Integer = 259 - thisDestinationPath.Length - thisDirectoryFormat.Length - ext.Length - 6
                            Dim newName As String = thisFilenameFormat.Substring(0, cutOff)
                            LogFile.WriteDebugLog("newfilename = " & newName)
                            Dim counter As Integer = 0
                            ' Checks for an existing file with that shortened name; if one exists,
                            ' tries "_0001", "_0002" and so on, each built from the same cut stem,
                            ' for at most 10000 attempts.
                            While System.IO.File.Exists(thisDestinationPath & thisDirectoryFormat & newName & "." & ext) AndAlso counter < 10000
                                counter += 1
                                newName = thisFilenameFormat.Substring(0, cutOff) & "_" & counter.ToString("0000")
                            End While
                            thisFilenameFormat = newName & "." & ext
                            LogFile.WriteDebugLog("filename x = " & thisFilenameFormat)
                        End If
                    End If
                Catch
                End Try
                ' Only a real transfer creates the folder, so a caller can ask for a sample path
                ' without changing the disk; TransferSongs always passes False.
                If Not SampleOnly Then
                    If Not System.IO.Directory.Exists(thisDestinationPath & thisDirectoryFormat) Then
                        System.IO.Directory.CreateDirectory(thisDestinationPath & thisDirectoryFormat)
                    End If
                End If
                ' The result is still checked for collisions by TransferSongs, which may add its
                ' own "_NNNN" suffix before copying.
                ret = thisDestinationPath & thisDirectoryFormat & thisFilenameFormat
                LogFile.WriteDebugLog("ret = " & ret)
            End If
        Catch ex As Exception
            ' The "ERROR:" prefix is six characters long; TransferSongs strips exactly that many
            ' before putting the message in its report.
            ret = "ERROR:" & ex.Message
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Copies every selected song, keeping the control disabled and a cancellable progress display
    ''' running until the Finally block. One song's failure is written to xferErrors and the loop
    ''' goes on; at the end the user may open all failures as one text file.
    ''' </summary>
    Public Sub TransferSongs()
        LogFile.WriteDebugLog("TransferSongs - START")
        Dim settings As New SettingsDB
        ' The filename format defaults to "%a - %s" and the directory format to "%g\%a\%b"; both
        ' go unchanged to EncodePathFileName for every song.
        Dim filenameFormat As String = settings.GetSetting("Export Music", "TransferCustomFilename", "%a - %s")
        Dim directoryFormat As String = settings.GetSetting("Export Music", "TransferCustomDirectory", "%g\%a\%b")
        Dim specifiedDestinationPath As String = settings.GetSetting("Export Music", "TransferDestination", "C:\" & Application.ProductName)
        Dim destinationPath As String = specifiedDestinationPath
        ' These values are parsed before the Try below, so a stored value that Convert cannot read
        ' throws out of this method before the control is disabled or progress starts.
        Dim organizeBySize As Boolean = Convert.ToBoolean(settings.GetSetting("Export Music", "TransferOrgBySize", "false"))
        Dim organizeSize As Decimal = Convert.ToDecimal(settings.GetSetting("Export Music", "TransferOrgSize", "681984000"))
        ' Disk numbering starts at 1, so the first size-limited folder is "Disk 1".
        Dim currentDiskSize As Integer = 1
        Dim currentDiskSizeCheck As Decimal = 0.0
        Dim songCount As Integer = 0
        Dim tempVolumeLevel As Integer

        Dim transferToiTunes As Boolean = Convert.ToBoolean(settings.GetSetting("Export Music", "TransferToiTunes", "false"))
        Dim iTunesPlaylistName As String = settings.GetSetting("Export Music", "PlaylistName", Application.ProductName)
        Dim transferNewSongsOnly As Boolean = Convert.ToBoolean(settings.GetSetting("Export Music", "NewSongsOnly", "true"))
        Dim deleteAfteriTunes As Boolean = Convert.ToBoolean(settings.GetSetting("Export Music", "DeleteAfteriTunesTransfer", "false"))
        Dim xferErrors As New System.Text.StringBuilder

        'Disable iTunes transfer since iCloud won't allow it anymore
        transferToiTunes = False

        LogFile.WriteDebugLog("filenameFormat=" & filenameFormat)
        LogFile.WriteDebugLog("directoryFormat=" & directoryFormat)
        LogFile.WriteDebugLog("specifiedDestinationPath=" & specifiedDestinationPath)
        LogFile.WriteDebugLog("destinationPath=" & destinationPath)
        LogFile.WriteDebugLog("transferToiTunes=" & transferToiTunes.ToString)
        LogFile.WriteDebugLog("iTunesPlaylistName=" & iTunesPlaylistName)
        LogFile.WriteDebugLog("transferNewSongsOnly=" & transferNewSongsOnly.ToString)
        LogFile.WriteDebugLog("deleteAfteriTunes=" & deleteAfteriTunes.ToString)

        Try
            ' Blocks further clicks during the copy; Application.DoEvents inside the loop keeps
            ' the form repainting and lets the progress cancel be seen.
            Me.Enabled = False
            Dim iTunesSongs As System.Data.DataTable = sbcBrowser.SelectedSongs
            LogFile.WriteDebugLog("got selected songs")
            If iTunesSongs.Rows.Count > 0 Then
                Application.DoEvents()
                Dim songPath As String = ""
                Dim fullDestinationPathFilename As String = ""
                ' The progress runs from 0 to the number of selected rows, but songCount only
                ' counts songs that got a valid destination, so skipped songs leave the bar short
                ' of its maximum.
                Me.OnProgressStart(Me.textRes.GetString("MSG_TRANSFERRING"), Me.textRes.GetString("MSG_PLEASE_WAIT"), 0, iTunesSongs.Rows.Count, songCount, True)
                For Each Song As System.Data.DataRow In iTunesSongs.Rows
                    Try
                        Application.DoEvents()
                        ' Cancellation is seen only at the start of a song; a song already being
                        ' copied is finished first, then Exit For ends the loop.
                        If Me.ProgressCancelled = False Then
                            ' A row with an empty device path has no file on the iPod; it is
                            ' logged by title, album and artist and left out of the progress count
                            ' and the error report.
                            If Song.Item("path").ToString.Length > 0 Then
                                songPath = Song.Item("path").ToString
                                LogFile.WriteDebugLog("9:" & songPath)
                                ' Device paths are colon-separated. The colons become backslashes,
                                ' one leading separator is dropped and iPodDrive is put in front,
                                ' so ":Music:F01:X.mp3" becomes iPodDrive & "Music\F01\X.mp3".
                                songPath = songPath.Replace(":", "\")
                                LogFile.WriteDebugLog("10:" & songPath)
                                If songPath.StartsWith("\") Then
                                    songPath = songPath.Substring(1)
                                    LogFile.WriteDebugLog("11:" & songPath)
                                End If
                                songPath = Me.iPodDrive & songPath
                                LogFile.WriteDebugLog("12:" & songPath)

                                ' The size is read even when size organising is off, so a size
                                ' value that cannot convert lands in the per-song error handler
                                ' and the song is not copied.
                                Dim thisSize As Decimal = Convert.ToDecimal(Song.Item("size"))

                                If organizeBySize Then
                                    LogFile.WriteDebugLog("in orgbysize")
                                    ' A new disk starts when this song would bring the current,
                                    ' non-empty one to or past the limit, and the song then counts
                                    ' as the first item on it. Example with the 681984000 default:
                                    ' 650000000 already used plus a 40000000 song reaches 690000000,
                                    ' so the song goes to the next disk with 40000000 counted.
                                    If currentDiskSizeCheck > 0 AndAlso currentDiskSizeCheck + thisSize >= organizeSize Then
                                        currentDiskSize += 1
                                        currentDiskSizeCheck = 0.0
                                    End If
                                    currentDiskSizeCheck += thisSize
                                    ' Every song in size mode goes under the chosen destination in
                                    ' a "\Disk N" subfolder, and the usual directory format is
                                    ' then applied inside it.
                                    destinationPath = specifiedDestinationPath & "\Disk " & currentDiskSize.ToString
                                    LogFile.WriteDebugLog("destinationpath=" & destinationPath)
                                End If

                                ' Each song gets its own path; a song with no usable file name
                                ' returns "" and is skipped by the Length check below.
                                fullDestinationPathFilename = EncodePathFileName(Song, destinationPath, filenameFormat, directoryFormat, False)
                                LogFile.WriteDebugLog("fulldestinationpathfilename=" & fullDestinationPathFilename)
                                ' An "ERROR:" result puts the song into the report via the Else
                                ' branch without copying anything.
                                If fullDestinationPathFilename.StartsWith("ERROR:") = False Then
                                    LogFile.WriteDebugLog("no error")
                                    If fullDestinationPathFilename.Length > 0 Then
                                        LogFile.WriteDebugLog("path > 0")

                                        ' songCount is increased only here, so the progress
                                        ' position and the "Disk N" sizes are independent: size
                                        ' counting happens before the path is known to be valid.
                                        songCount += 1
                                        LogFile.WriteDebugLog("songCount=" & songCount.ToString)
                                        Me.OnProgressUpdate(String.Format(Me.textRes.GetString("MSG_SONG_FROM_IPOD"), Environment.NewLine, Song.Item("title").ToString), songCount)
                                        Try
                                            Dim trackName As String = Song.Item("title").ToString
                                            LogFile.WriteDebugLog("trackName=" & trackName)
                                            Dim albumName As String = Song.Item("album").ToString
                                            LogFile.WriteDebugLog("albumName=" & albumName)
                                            Dim artistName As String = Song.Item("artist").ToString
                                            LogFile.WriteDebugLog("artistName=" & artistName)

                                            Dim shouldCopy As Boolean = True

                                            ' The iTunes steps run only while transferToiTunes is
                                            ' True, which the assignment above always sets to
                                            ' False; the copy to disk below does not depend on it.
                                            If transferToiTunes Then
                                                If transferNewSongsOnly Then
                                                    LogFile.WriteDebugLog("new songs only")
                                                    Try
                                                        ' With "new songs only", the iTunes library is
                                                        ' searched by song name, and a track counts as a
                                                        ' duplicate only when name, album and artist all
                                                        ' match; the first match stops the search and the
                                                        ' file is not copied.
                                                        Dim iApp As iTunesLib.iTunesApp = New iTunesLib.iTunesAppClass
                                                        LogFile.WriteDebugLog("after setting iTunesApp")
                                                        Dim mainLibrary As iTunesLib.IITLibraryPlaylist = iApp.LibraryPlaylist
                                                        LogFile.WriteDebugLog("after setting mainLibrary")
                                                        Dim foundTracks As iTunesLib.IITTrackCollection = mainLibrary.Search(trackName, iTunesLib.ITPlaylistSearchField.ITPlaylistSearchFieldSongNames)
                                                        LogFile.WriteDebugLog("after setting foundTracks")
                                                        If Not (foundTracks Is Nothing) Then
                                                            LogFile.WriteDebugLog("in if not foundtracks")
                                                            For Each t As iTunesLib.IITTrack In foundTracks
                                                                LogFile.WriteDebugLog("start of For")
                                                                If t.Name = trackName Then
                                                                    LogFile.WriteDebugLog("track names match")
                                                                    If t.Album = albumName Then
                                                                        LogFile.WriteDebugLog("album names match")
                                                                        If t.Artist = artistName Then
                                                                            LogFile.WriteDebugLog("artist names match")
                                                                            shouldCopy = False
                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                End If
                                                                LogFile.WriteDebugLog("next")
                                                            Next t
                                                        End If
                                                    Catch ex As Exception
                                                        LogFile.WriteDebugLog("exception:" & ex.Message)
                                                        ' A COM creation failure whose message contains "not
                                                        ' valid or not registered" turns off iTunes for this
                                                        ' and all later songs; answering No ends the whole
                                                        ' transfer and skips this song. Any other error is
                                                        ' rethrown to the ERR_XFER_ITUNES_COPY handler
                                                        ' below.
                                                        If ex.Message.IndexOf("not valid or not registered") > -1 Then
                                                            transferToiTunes = False
                                                            If MessageBox.Show(Me.textRes.GetString("MSG_NO_ITUNES_CONTINUE"), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                                                Me.ProgressCancelled = True
                                                                shouldCopy = False
                                                            End If
                                                        Else
                                                            Throw ex
                                                        End If
                                                    End Try
                                                End If
                                            End If
                                            LogFile.WriteDebugLog("x")
                                            If shouldCopy Then
                                                LogFile.WriteDebugLog("continuing transfer")
                                                Try
                                                    LogFile.WriteDebugLog("try")
                                                    Dim counter As Integer = 0
                                                    ' Picks a free target name: each try is built from
                                                    ' the original path, so "Song.mp3" goes to
                                                    ' "Song_0001.mp3", then "Song_0002.mp3", up to 9999
                                                    ' tries, after which the last candidate is used as
                                                    ' it is.
                                                    Dim goodPathFile As String = fullDestinationPathFilename
                                                    LogFile.WriteDebugLog("goodpathfile=" & goodPathFile)
                                                    Dim extPeriod As Integer = fullDestinationPathFilename.LastIndexOf(".")
                                                    LogFile.WriteDebugLog("extPeriod=" & extPeriod.ToString)
                                                    Dim extension As String = fullDestinationPathFilename.Substring(extPeriod)
                                                    LogFile.WriteDebugLog("extension=" & extension)
                                                    While System.IO.File.Exists(goodPathFile) AndAlso counter < 9999
                                                        counter += 1
                                                        LogFile.WriteDebugLog("top of while - uniqueid=" & counter.ToString)
                                                        ' For paths longer than 254 characters, five more
                                                        ' characters are cut from the stem before the
                                                        ' five-character "_NNNN" is added, so the length
                                                        ' stays the same; a 258-character path stays at 258.
                                                        If fullDestinationPathFilename.Length > 254 Then
                                                            LogFile.WriteDebugLog("path > 255")
                                                            LogFile.WriteDebugLog("goodPathFile=" & goodPathFile)
                                                            goodPathFile = fullDestinationPathFilename.Substring(0, extPeriod)
                                                            LogFile.WriteDebugLog("goodPathFile=" & goodPathFile)
                                                            goodPathFile = goodPathFile.Substring(0, goodPathFile.Length - 5)
                                                            LogFile.WriteDebugLog("goodPathFile=" & goodPathFile)
                                                            goodPathFile = goodPathFile & "_" & counter.ToString("0000") & extension
                                                            LogFile.WriteDebugLog("goodPathFile=" & goodPathFile)
                                                        Else
                                                            LogFile.WriteDebugLog("path not too long")
                                                            goodPathFile = fullDestinationPathFilename.Substring(0, extPeriod) & "_" & counter.ToString("0000") & extension
                                                            LogFile.WriteDebugLog("goodPathFile=" & goodPathFile)
                                                        End If
                                                        LogFile.WriteDebugLog("end while")
                                                    End While
                                                    fullDestinationPathFilename = goodPathFile
                                                    LogFile.WriteDebugLog("about to copy")
                                                    LogFile.WriteDebugLog("songPath=" & songPath)
                                                    LogFile.WriteDebugLog("fullDestinationPathFilename=" & fullDestinationPathFilename)
                                                    ' The copy reads from the iPod-drive path built
                                                    ' above and writes to the free name just chosen; the
                                                    ' import steps below all use this final name.
                                                    Me.iPod.FileSystem.CopyFileFromDevice(songPath, fullDestinationPathFilename)
                                                Catch ex As System.IO.PathTooLongException
                                                    Throw ex
                                                Catch ex As Exception
                                                    Throw ex
                                                End Try
                                                LogFile.WriteDebugLog("end of loop")
                                                ' Runs only after a successful copy; the iTunes
                                                ' import always works from the local copy, not from
                                                ' the iPod.
                                                If transferToiTunes Then
                                                    LogFile.WriteDebugLog("transfertoitunes")
                                                    Try
                                                        ' Play count, rating and last played date are
                                                        ' converted before any iTunes call, so a bad value
                                                        ' in those columns fails the import before the
                                                        ' playlist is touched.
                                                        Dim playCount As Integer = Convert.ToInt32(Song.Item("playcount"))
                                                        LogFile.WriteDebugLog("pathcount=" & playCount.ToString)
                                                        Dim rating As Integer = Convert.ToInt32(Song.Item("rating"))
                                                        LogFile.WriteDebugLog("rating=" & rating.ToString)
                                                        Dim lastPlayedDate As DateTime = Convert.ToDateTime(Song.Item("lastplayed"))
                                                        LogFile.WriteDebugLog("lastplayed=" & lastPlayedDate.ToShortDateString)

                                                        Me.OnProgressUpdate(String.Format(Me.textRes.GetString("MSG_TRACK_TO_ITUNES"), Environment.NewLine, trackName), songCount)
                                                        LogFile.WriteDebugLog("about to setup iTunes")
                                                        Dim iApp As iTunesLib.iTunesApp = New iTunesLib.iTunesAppClass
                                                        LogFile.WriteDebugLog("after set iTunesApp")
                                                        Dim iSource As iTunesLib.IITSource = iApp.LibrarySource
                                                        LogFile.WriteDebugLog("after set source")
                                                        Dim iPlaylists As iTunesLib.IITPlaylistCollection = iSource.Playlists
                                                        LogFile.WriteDebugLog("after set playlists")
                                                        LogFile.WriteDebugLog("after set newPlaylist")
                                                        ' Reuses the playlist with the configured name,
                                                        ' creating it only when ItemByName returns Nothing.
                                                        Dim newPlaylist As iTunesLib.IITUserPlaylist = iPlaylists.ItemByName(iTunesPlaylistName)
                                                        If newPlaylist Is Nothing Then
                                                            LogFile.WriteDebugLog("about to create new playlist: " & iTunesPlaylistName)
                                                            newPlaylist = iApp.CreatePlaylist(iTunesPlaylistName)
                                                        End If
                                                        LogFile.WriteDebugLog("about to add song file to playlist")
                                                        LogFile.WriteDebugLog("song to add: " & fullDestinationPathFilename)
                                                        ' If adding to the playlist gives no status object,
                                                        ' the file is added to the main library instead;
                                                        ' when both give Nothing, the song goes into the
                                                        ' report at ERR_XFER_ITUNES_STATUS_NULL.
                                                        Dim iStatus As iTunesLib.IITOperationStatus = newPlaylist.AddFile(fullDestinationPathFilename)
                                                        If iStatus Is Nothing Then
                                                            iStatus = iApp.LibraryPlaylist.AddFile(fullDestinationPathFilename)
                                                        End If
                                                        LogFile.WriteDebugLog("after set iStatus")
                                                        If Not (iStatus Is Nothing) Then
                                                            LogFile.WriteDebugLog("iStatus is not nothing")
                                                            ' Waits for iTunes to finish adding, pumping
                                                            ' messages each pass so the form stays responsive;
                                                            ' Do...Loop While always runs the body at least
                                                            ' once.
                                                            Do
                                                                Application.DoEvents()
                                                            Loop While iStatus.InProgress
                                                            LogFile.WriteDebugLog("after waiting loop for iTunes")
                                                            If Not (iStatus.Tracks Is Nothing) Then
                                                                For Each t As iTunesLib.IITFileOrCDTrack In iStatus.Tracks
                                                                    Try
                                                                        LogFile.WriteDebugLog("going through new tracks")
                                                                        'rating
                                                                        'playcount
                                                                        'album
                                                                        'lastplayed
                                                                        'artist
                                                                        'totalcds
                                                                        'cd
                                                                        'genre
                                                                        'title
                                                                        'totaltracks
                                                                        'track
                                                                        'volumeadjustment
                                                                        'year

                                                                        tempVolumeLevel = Convert.ToInt32(Song.Item("volumeadjustment"))
                                                                        ' Divides a non-zero stored volume by 2.55 and
                                                                        ' stores it back in an Integer, rounding the result;
                                                                        ' 255 becomes 100 and -128 becomes -50.
                                                                        If tempVolumeLevel <> 0 Then
                                                                            tempVolumeLevel = tempVolumeLevel / 2.55
                                                                        End If

                                                                        ' The numbers 1 to 22 pick the property in
                                                                        ' SetTrackData's ElseIf chain, so a new field needs
                                                                        ' a matching number in both places. A Convert
                                                                        ' failure in an argument skips the remaining fields
                                                                        ' of that track and is only written to the debug
                                                                        ' log.
                                                                        SetTrackData(t, 1, rating)
                                                                        SetTrackData(t, 2, playCount)
                                                                        SetTrackData(t, 3, albumName)
                                                                        SetTrackData(t, 4, lastPlayedDate)
                                                                        SetTrackData(t, 5, Song.Item("artist").ToString)
                                                                        SetTrackData(t, 6, Convert.ToInt32(Song.Item("totalcds")))
                                                                        SetTrackData(t, 7, Convert.ToInt32(Song.Item("cd")))
                                                                        SetTrackData(t, 8, Song.Item("genre").ToString)
                                                                        SetTrackData(t, 9, Song.Item("title").ToString)
                                                                        SetTrackData(t, 10, Convert.ToInt32(Song.Item("totaltracks")))
                                                                        SetTrackData(t, 11, Convert.ToInt32(Song.Item("track")))
                                                                        SetTrackData(t, 12, tempVolumeLevel)
                                                                        SetTrackData(t, 13, Convert.ToInt32(Song.Item("year")))
                                                                        ' Start and end columns are divided by 1000 with
                                                                        ' "/", which gives a Double; 90500 becomes 90.5
                                                                        ' before SetTrackData assigns it.
                                                                        SetTrackData(t, 14, (Convert.ToInt32(Song.Item("starttime"))) / 1000)
                                                                        SetTrackData(t, 15, (Convert.ToInt32(Song.Item("endtime"))) / 1000)
                                                                        ' The integer flags for shuffle, bookmark and
                                                                        ' compilation become True only when equal to 1; any
                                                                        ' other number gives False.
                                                                        SetTrackData(t, 16, Convert.ToInt32(Song.Item("excludefromshuffle")) = 1)
                                                                        SetTrackData(t, 17, Convert.ToInt32(Song.Item("rememberbookmark")) = 1)
                                                                        SetTrackData(t, 18, Song.Item("category").ToString)
                                                                        SetTrackData(t, 19, Song.Item("comment").ToString)
                                                                        SetTrackData(t, 20, Convert.ToInt32(Song.Item("iscompilation")) = 1)
                                                                        SetTrackData(t, 21, Song.Item("composer").ToString)
                                                                        SetTrackData(t, 22, Song.Item("grouping").ToString)

                                                                    Catch
                                                                        LogFile.WriteDebugLog("error - bypassed")
                                                                    End Try
                                                                    LogFile.WriteDebugLog("next")
                                                                Next t
                                                            End If
                                                            ' Removes the local copy once iTunes has it; a
                                                            ' failed delete is only logged and does not go into
                                                            ' the user's report.
                                                            If deleteAfteriTunes Then
                                                                LogFile.WriteDebugLog("deleting after iTunes")
                                                                Try
                                                                    LogFile.WriteDebugLog("file to delete: " & fullDestinationPathFilename)
                                                                    System.IO.File.Delete(fullDestinationPathFilename)
                                                                    LogFile.WriteDebugLog("file deleted")
                                                                Catch ex2 As Exception
                                                                    LogFile.WriteLog("MusicTransfer.TransferSongs", String.Concat("Error when trying to delete song from destination drive.\r\nFull path: ", fullDestinationPathFilename, "\r\n", ex2.Message), True, False)
                                                                End Try
                                                            End If
                                                        Else
                                                            ' Three lines per report entry are formatted with
                                                            ' NewLine as argument 0, followed by artist, album
                                                            ' and title.
                                                            xferErrors.Append(String.Format(Me.textRes.GetString("ERR_XFER_ITUNES_STATUS_NULL"), Environment.NewLine, Song.Item("artist").ToString, Song.Item("album").ToString, Song.Item("title").ToString))
                                                        End If
                                                    Catch ex2 As Exception
                                                        LogFile.WriteDebugLog("exception x: " & ex2.Message)
                                                        If ex2.InnerException IsNot Nothing Then
                                                            LogFile.WriteDebugLog("inner ex x: " & ex2.InnerException.Message)
                                                        End If
                                                        ' Same handling as the earlier COM check, but here
                                                        ' the file is already copied; No only sets
                                                        ' ProgressCancelled, so the loop stops at the next
                                                        ' song.
                                                        If ex2.Message.IndexOf("not valid or not registered") > -1 Then
                                                            transferToiTunes = False
                                                            If MessageBox.Show(Me.textRes.GetString("MSG_NO_ITUNES_CONTINUE"), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                                                Me.ProgressCancelled = True
                                                            End If
                                                        Else
                                                            Throw ex2
                                                        End If
                                                    End Try
                                                End If
                                            End If
                                        Catch ex1 As Exception
                                            ' Catches any failure from the copy or import of this
                                            ' song, records it with both paths, and lets the loop
                                            ' go on with the next song.
                                            LogFile.WriteDebugLog("exception x2: " & ex1.Message)
                                            If ex1.InnerException IsNot Nothing Then
                                                LogFile.WriteDebugLog("inner ex x2: " & ex1.InnerException.Message)
                                            End If
                                            xferErrors.Append(String.Format(Me.textRes.GetString("ERR_XFER_ITUNES_COPY"), Environment.NewLine, Song.Item("artist").ToString, Song.Item("album").ToString, Song.Item("title").ToString, songPath, fullDestinationPathFilename, ex1.Message))
                                        End Try
                                    End If
                                Else
                                    ' Substring(6) drops the "ERROR:" prefix, so the report shows
                                    ' only the exception text from EncodePathFileName.
                                    xferErrors.Append(String.Format(Me.textRes.GetString("ERR_XFER_ITUNES"), Song.Item("artist").ToString, Song.Item("album").ToString, Song.Item("title").ToString, fullDestinationPathFilename.Substring(6)))
                                End If
                            Else
                                ' These rows are counted as tracks without a local file and are
                                ' logged twice, in the debug log and the normal log, but never
                                ' copied.
                                LogFile.WriteDebugLog("transfersongs: iCloud track: title: " + Song.Item("title") + " album: " + Song.Item("album") + " artist: " + Song.Item("artist"))
                                LogFile.WriteLog("transfersongs", "iCloud track: title: " + Song.Item("title") + " album: " + Song.Item("album") + " artist: " + Song.Item("artist"), False, False)
                            End If
                        Else
                            ' Leaves the loop at the first song seen after cancellation; the songs
                            ' still left are neither copied nor reported.
                            Exit For
                        End If
                    Catch ex1 As Exception
                        ' Last net for a song, such as a size or path column that cannot convert;
                        ' it adds an ERR_XFER_ITUNES line and the loop moves to the next row.
                        LogFile.WriteDebugLog("exception x3: " & ex1.Message)
                        If ex1.InnerException IsNot Nothing Then
                            LogFile.WriteDebugLog("inner ex x3: " & ex1.InnerException.Message)
                        End If
                        xferErrors.Append(String.Format(Me.textRes.GetString("ERR_XFER_ITUNES"), Song.Item("artist").ToString, Song.Item("album").ToString, Song.Item("title").ToString, ex1.Message))
                    End Try
                    Application.DoEvents()
                Next Song
                ' Progress is stopped before the error prompt so the prompt is not hidden behind
                ' it; the Finally block stops it again for paths that throw.
                Me.OnProgressStop()
                If xferErrors.Length > 0 Then
                    LogFile.WriteDebugLog("transfer errors - offer to show to user")
                    If MessageBox.Show(Me.textRes.GetString("MSG_VIEW_ERRORS"), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                        ' The report overwrites the same file in the user's application data
                        ' folder each time, then opens it with the shell's default handler for
                        ' .txt files.
                        Dim errorLogPath As String = Application.UserAppDataPath & "\Music Transfer Error Log.txt"
                        Dim errorLog As New System.IO.StreamWriter(errorLogPath, False)
                        errorLog.WriteLine(xferErrors.ToString)
                        errorLog.Close()
                        Process.Start(errorLogPath)
                    End If
                End If
            Else
                MessageBox.Show(Me.textRes.GetString("MSG_NO_MUSIC_SELECTED"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            ' Catches failures outside the per-song handlers, such as in reading the selection or
            ' writing the report, and logs them with the method's full name.
            LogFile.WriteDebugLog("exception x4: " & ex.Message)
            If ex.InnerException IsNot Nothing Then
                LogFile.WriteDebugLog("inner ex x4: " & ex.InnerException.Message)
            End If
            LogFile.WriteLog("MusicTransferPlugin.MusicTransfer.TransferSongs", ex.Message, True, True)
        Finally
            LogFile.WriteDebugLog("Finally")
            ' Always restores the form, so the control is enabled again even when an exception
            ' ends the transfer.
            Me.OnProgressStop()
            Me.Enabled = True
        End Try

        LogFile.WriteDebugLog("TransferSongs - END")
    End Sub
    ''' <summary>
    ''' Sets one iTunes track property chosen by TrackItem, from 1 for Rating to 22 for Grouping,
    ''' assigning NewValue with implicit conversion. A COMException with the one error code tested
    ''' below is retried back to back until 2 seconds have passed since the first try; any other
    ''' failure is logged once and the call returns without raising it.
    ''' </summary>
    Private Sub SetTrackData(ByVal Track As iTunesLib.IITFileOrCDTrack, ByVal TrackItem As Integer, ByVal NewValue As Object)
        Dim comError As Boolean
        Dim startDate As Date = Date.Now
        Dim Timeout As Double
        Dim passed As TimeSpan
        ' Each pass resets comError, so only a new failure with that code keeps the loop going; a
        ' TrackItem outside 1 to 22 sets nothing and ends after one pass.
        Do
            comError = False
            Try
                LogFile.WriteDebugLog("Setting track item # " & TrackItem.ToString)
                ' The order of these branches does not matter, but each number must match the
                ' argument used in TransferSongs for that field.
                If TrackItem = 1 Then
                    Track.Rating = NewValue
                ElseIf TrackItem = 2 Then
                    Track.PlayedCount = NewValue
                ElseIf TrackItem = 3 Then
                    Track.Album = NewValue
                ElseIf TrackItem = 4 Then
                    Track.PlayedDate = NewValue
                ElseIf TrackItem = 5 Then
                    Track.Artist = NewValue
                ElseIf TrackItem = 6 Then
                    Track.DiscCount = NewValue
                ElseIf TrackItem = 7 Then
                    Track.DiscNumber = NewValue
                ElseIf TrackItem = 8 Then
                    Track.Genre = NewValue
                ElseIf TrackItem = 9 Then
                    Track.Name = NewValue
                ElseIf TrackItem = 10 Then
                    Track.TrackCount = NewValue
                ElseIf TrackItem = 11 Then
                    Track.TrackNumber = NewValue
                ElseIf TrackItem = 12 Then
                    Track.VolumeAdjustment = NewValue
                ElseIf TrackItem = 13 Then
                    Track.Year = NewValue
                ElseIf TrackItem = 14 Then
                    Track.Start = NewValue
                ElseIf TrackItem = 15 Then
                    Track.Finish = NewValue
                ElseIf TrackItem = 16 Then
                    Track.ExcludeFromShuffle = NewValue
                ElseIf TrackItem = 17 Then
                    Track.RememberBookmark = NewValue
                ElseIf TrackItem = 18 Then
                    Track.Category = NewValue
                ElseIf TrackItem = 19 Then
                    Track.Comment = NewValue
                ElseIf TrackItem = 20 Then
                    Track.Compilation = NewValue
                ElseIf TrackItem = 21 Then
                    Track.Composer = NewValue
                ElseIf TrackItem = 22 Then
                    Track.Grouping = NewValue
                End If
            Catch ex As System.Runtime.InteropServices.COMException
                ' Only this error code is treated as retryable and is not logged, so a value that
                ' keeps failing with it gives up after about 2 seconds without any log line.
                If ex.ErrorCode = -1610350077 Then
                    comError = True
                End If
                If comError = False Then
                    LogFile.WriteDebugLog("Error on setting track item # " & TrackItem.ToString & " ERROR: " & ex.ToString)
                End If
            Catch ex As Exception
                LogFile.WriteDebugLog("Error on setting track item # " & TrackItem.ToString & " ERROR: " & ex.ToString)
            End Try
            ' The elapsed time is measured from the first try, so the 2-second limit covers all
            ' retries together, not each one.
            passed = Date.Now - startDate
            Timeout = passed.TotalSeconds
        Loop While comError = True And Timeout < 2
    End Sub
End Class
