Option Compare Text
Imports iTunesLib
Imports iArt.Interfaces
Imports iArt.Interfaces.generalTypes
Imports iArt.Interfaces.Reflow

''' <summary>
''' The main window: the library's albums, the chosen album's tracks and art, and the commands
''' that search, apply and fix art, and find lyrics, through the plug-ins of the program's folder.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' The tracks of the chosen album, in the order of the names in lstTracks.
    ''' </summary>
    Private ReadOnly AlbumTracks As New List(Of IITTrack)

    ''' <summary>
    ''' Connects to iTunes, reads the library, builds one list entry per artist and album, then
    ''' loads the plug-ins. Later handlers use CurrentPlaylist, so it must be set first.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetStatus("Connecting to iTunes...")
        CurrentPlaylist = New iTunesApp().LibraryPlaylist

        SetStatus("Reading the iTunes library...")
        Dim Library As New clsiTunesXML
        Library.LoadITLibrary()
        ' One entry for each artist and album, told apart in any case as Option Compare Text does.
        Dim Albums As New Dictionary(Of String, SingleAlbum)(StringComparer.CurrentCultureIgnoreCase)
        For Each Track As iTunesXML.TrackT In Library.Tracks
            ' Appending "" turns a missing artist or album into an empty string, so keys and later
            ' comparisons work with empty strings.
            Dim Album As New SingleAlbum With {.Artist = Track.Artist & "", .Album = Track.Album & "", .Genre = Track.Genre}
            ' The null character keeps the artist and album apart in the key: "A" with "BC" and
            ' "AB" with "C" stay two entries. The first track seen for a pair supplies the Genre.
            If Not Albums.ContainsKey(Album.Artist & vbNullChar & Album.Album) Then Albums.Add(Album.Artist & vbNullChar & Album.Album, Album)
        Next
        Dim Sorted() As SingleAlbum = Albums.Values.ToArray()
        ' Entries are sorted by their text form through clsListSort.
        Array.Sort(Sorted, New clsListSort)
        lstAlbums.Items.AddRange(Sorted)

        LoadPlugins()
        SetStatus(Sorted.Length & " albums in the library")
    End Sub

    ''' <summary>
    ''' Art plug-ins are listed only when they accept this version of iArt.
    ''' </summary>
    Private Sub LoadPlugins()
        For Each Plugin As PluginServices.AvailablePlugin In PluginServices.FindPlugins(GetMyPath(), GetType(IPlugin).FullName)
            Dim ArtPlugin As IPlugin = CType(PluginServices.CreateInstance(Plugin), IPlugin)
            ' The plug-ins' instances themselves are the combo items, and the handlers cast
            ' SelectedItem back to the interface.
            If ArtPlugin.GetCompatibility(Application.ProductVersion) Then cmbArtPlugins.Items.Add(ArtPlugin)
        Next
        For Each Plugin As PluginServices.AvailablePlugin In PluginServices.FindPlugins(GetMyPath(), GetType(ILyricsPlugin).FullName)
            cmbLyricsPlugins.Items.Add(PluginServices.CreateInstance(Plugin))
        Next
        If cmbArtPlugins.Items.Count > 0 Then cmbArtPlugins.SelectedIndex = 0
        If cmbLyricsPlugins.Items.Count > 0 Then cmbLyricsPlugins.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Refresh repaints the label at once, so the status shows while long work runs on this thread.
    ''' </summary>
    Private Sub SetStatus(ByVal Status As String)
        lblStatus.Text = Status
        lblStatus.Refresh()
    End Sub

    Private Function SelectedAlbum() As SingleAlbum
        Return CType(lstAlbums.SelectedItem, SingleAlbum)
    End Function

    Private Function CurrentTrackName() As String
        If CurrentTrack Is Nothing Then Return ""
        Return CurrentTrack.Name
    End Function

    Private Sub lstAlbums_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAlbums.SelectedIndexChanged
        Dim Album As SingleAlbum = SelectedAlbum()
        If Album Is Nothing Then Exit Sub
        lstTracks.Items.Clear()
        AlbumTracks.Clear()
        lstResults.Items.Clear()
        ' Cleared so that no track from the previous album stays selected.
        CurrentTrack = Nothing

        ' The album-less entry holds the artist's tracks that have no album.
        Dim Found As IITTrackCollection
        ' An empty album name takes the album-less path: an empty song-name search, narrowed by
        ' the check below to the artist's tracks with no album.
        If Album.Album = "" Then
            Found = CurrentPlaylist.Search("", ITPlaylistSearchField.ITPlaylistSearchFieldSongNames)
        Else
            Found = CurrentPlaylist.Search(Album.Album, ITPlaylistSearchField.ITPlaylistSearchFieldAlbums)
        End If
        If Found IsNot Nothing Then
            For Each Track As IITTrack In Found
                ' Keeps only tracks whose artist and album equal the entry's, ignoring case under
                ' Option Compare Text. AlbumTracks and lstTracks are filled together, so their
                ' indexes line up.
                If GetTrackArtist(Track) = Album.Artist And GetTrackAlbum(Track) = Album.Album Then
                    AlbumTracks.Add(Track)
                    lstTracks.Items.Add(Track.Name)
                End If
            Next
        End If
        If lstTracks.Items.Count > 0 Then lstTracks.SelectedIndex = 0
        ShowArt(Album)
    End Sub

    Private Sub lstTracks_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTracks.SelectedIndexChanged
        ' Works only because AlbumTracks shares lstTracks' order; a click on no item gives -1 and
        ' is ignored.
        If lstTracks.SelectedIndex >= 0 Then CurrentTrack = AlbumTracks(lstTracks.SelectedIndex)
    End Sub

    Private Sub ShowArt(ByVal Album As SingleAlbum)
        SetStatus("Loading the art of " & Album.ToString)
        Dim Picture As ImageIndexer.AlbumPictureInfo = ImageIndexer.LoadPicture(Album.Artist, Album.Album)
        ' The previous image is disposed before it is replaced, so its resources are freed.
        If picArt.Image IsNot Nothing Then picArt.Image.Dispose()
        picArt.Image = Nothing
        If Picture.status = ImageIndexer.ImageStatusType.Ready Then
            ' The bytes are read first, so the image does not hold the picture file open.
            picArt.Image = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(Picture.path)))
            lblArt.Text = ""
        Else
            lblArt.Text = "no art"
        End If
        SetStatus(Album.ToString & " : " & lstTracks.Items.Count & " tracks")
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim Album As SingleAlbum = SelectedAlbum()
        Dim Plugin As IPlugin = CType(cmbArtPlugins.SelectedItem, IPlugin)
        If Album Is Nothing Or Plugin Is Nothing Then
            SetStatus("Choose an album and an art plug-in first")
            Exit Sub
        End If
        lstResults.Items.Clear()
        Dim Results() As AlbumType = Nothing
        Dim TrackName As String = CurrentTrackName()
        Dim SearchAlbum As String = Album.Album
        ' An album-less entry searches with the track name as its album, for example artist plus
        ' "Song" instead of artist plus "".
        If SearchAlbum = "" Then SearchAlbum = TrackName
        Try
            Dim ErrorNumber As Integer = Plugin.GetSongDetails(True, Album.Artist, SearchAlbum, TrackName, Results, AddressOf SetStatus)
            If ErrorNumber <> 0 Then
                SetStatus(Plugin.GetErrorDetails(ErrorNumber))
                Exit Sub
            End If
        Catch ex As Exception
            ErrorLog(ex)
            SetStatus("Error : " & ex.Message)
            Exit Sub
        End Try
        If Results IsNot Nothing Then
            For Each Result As AlbumType In Results
                ' Results with no name are dropped.
                If Result.Name <> "" Then lstResults.Items.Add(Result)
            Next
        End If
        ' The count is taken before SkipAlways is added, so that entry is not counted.
        SetStatus(lstResults.Items.Count & " results")
        lstResults.Items.Add(New AlbumType("SkipAlways", True))
        Dim Best As AlbumType = ChooseAlbum(Album.Album, TrackName, lstResults.Items)
        ' The best match is chosen from the list, SkipAlways included, and is only selected when
        ' it has a name.
        If Best.Name <> "" Then lstResults.SelectedItem = Best
    End Sub

    Private Sub btnOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOptions.Click
        If cmbArtPlugins.SelectedItem IsNot Nothing Then CType(cmbArtPlugins.SelectedItem, IPlugin).ShowOptionsDialog()
    End Sub

    ''' <summary>
    ''' Writes the chosen result to the album file and applies it to the album's tracks; for the
    ''' album-less entry, to the chosen track through its track file. SkipAlways writes an album
    ''' file that marks the album as skipped.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Dim Album As SingleAlbum = SelectedAlbum()
        If Album Is Nothing Or lstResults.SelectedItem Is Nothing Then
            SetStatus("Choose an album and a result first")
            Exit Sub
        End If
        Dim Result As AlbumType = CType(lstResults.SelectedItem, AlbumType)
        Dim AlbumFile As String
        Dim TrackName As String = ""
        ' An album-less entry writes a file for the chosen track, keyed by artist and track name,
        ' rather than for the album.
        If Album.Album = "" Then
            TrackName = CurrentTrackName()
            AlbumFile = GetTrackFile(Album.Artist, TrackName)
        Else
            AlbumFile = GetAlbumFile(Album.Artist, Album.Album)
        End If

        If Result.SpecialType = "SkipAlways" Then
            WriteAlbumFile(AlbumFile, "SkipAlways", "", "NONE", lstTracks.Items)
        Else
            Dim PictureFile As String = AlbumFile & ".jpg"
            ' The old picture is removed first so the download writes a new file.
            If IO.File.Exists(PictureFile) Then IO.File.Delete(PictureFile)
            SetStatus("Downloading " & Result.Image)
            Call New frmDownload().Download(Result.Image, PictureFile)
            WriteAlbumFile(AlbumFile, Result.Name, Result.Year, IO.Path.GetFileName(PictureFile), lstTracks.Items)
        End If

        lstLog.Items.Clear()
        ' SaveInformation reports each track through AddResult, which fills lstLog.
        SaveInformation(AlbumFile, Album.Album, Album.Artist, TrackName, AddressOf AddResult)
        ' The cached art is cleared and its status reset, so ShowArt loads the new picture and not
        ' the old one.
        DeleteInCache(Album)
        ImageIndexer.ResetStatus(Album.Artist, Album.Album)
        ShowArt(Album)
    End Sub

    Private Sub AddResult(ByVal TrackArtist As String, ByVal TrackAlbum As String, ByVal TrackName As String, ByVal TrackStatus As String, ByVal TrackPass As Boolean)
        lstLog.Items.Add(TrackArtist & " - " & TrackAlbum & " - " & TrackName & " : " & TrackStatus)
    End Sub

    Private Sub btnFixAlbum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFixAlbum.Click
        Dim Album As SingleAlbum = SelectedAlbum()
        ' The album name is passed as both arguments.
        If Album IsNot Nothing Then Call New frmAlbumFix().ChangeAlbum(Album.Album, Album.Album)
    End Sub

    Private Sub btnLyrics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLyrics.Click
        Dim Plugin As ILyricsPlugin = CType(cmbLyricsPlugins.SelectedItem, ILyricsPlugin)
        If Plugin Is Nothing Or CurrentTrack Is Nothing Then
            SetStatus("Choose a track and a lyrics plug-in first")
            Exit Sub
        End If
        txtLyrics.Text = ""
        ' The result comes back through ShowLyrics. That method ignores the artist and song
        ' arguments, so the order in which a plug-in passes them does not matter.
        Plugin.GetLyrics(False, CurrentTrack.Artist, CurrentTrack.Name, 0, AddressOf SetStatus, AddressOf ShowLyrics)
    End Sub

    Private Sub ShowLyrics(ByVal Artist As String, ByVal Song As String, ByVal Lyrics As String, ByVal MetaInfo As String)
        ' A plug-in marks a page that holds no lyrics with the "[Error]" prefix.
        If Lyrics = "" Or Lyrics.StartsWith("[Error]") Then
            txtLyrics.Text = "No lyrics were found for this track."
        Else
            ' Only text without the "[Error]" prefix is reflowed and shown.
            txtLyrics.Text = ReflowLyrics(Lyrics)
        End If
    End Sub

    Private Sub btnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout.Click
        ' Shows the About box of the chosen lyrics plug-in, not of an art plug-in.
        If cmbLyricsPlugins.SelectedItem IsNot Nothing Then CType(cmbLyricsPlugins.SelectedItem, ILyricsPlugin).ShowAbout()
    End Sub

    Private Sub btnUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdates.Click
        ' Passes this window to CheckUpdates as its owner.
        CheckUpdates(Me)
    End Sub
End Class
