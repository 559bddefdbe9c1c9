Imports System.IO
Imports iTunesLib
Imports iArt.net
Imports iArt.Interfaces.generalTypes

''' <summary>
''' iArt.net's jobs through its main window, on the iTunes stand-in with the sample library and,
''' where the web is asked, the web stand-in.
''' </summary>
Public Class ProgramTests
    ''' <summary>
    ''' My.Settings.Default is one shared instance, so values set in one test carry into the next.
    ''' The constructor resets those that the tests change.
    ''' </summary>
    Private ReadOnly Settings As Global.iArt.net.My.MySettings = Global.iArt.net.My.MySettings.Default

    Public Sub New()
        Settings.FixAlbum = False
        Settings.FixEmptyAlbum = True
        Settings.AddFolder = False
        Settings.CompilationOff = False
        ' Each window is touched from its own thread only, the download's too.
        Control.CheckForIllegalCrossThreadCalls = True
    End Sub

    ''' <summary>
    ''' The sample library is put in place before frmMain is created. Show raises the form's Load
    ''' event, after which the album list is filled.
    ''' </summary>
    Private Function StartMain() As frmMain
        UseLibrary()
        Dim Main As New frmMain
        Main.Show()
        Return Main
    End Function

    ''' <summary>
    ''' List items read Album;Artist. FindStringExact returns -1 for an unlisted album, which clears
    ''' the selection, so the assert reports the missing album by name.
    ''' </summary>
    Private Sub SelectAlbum(ByVal Main As frmMain, ByVal Album As String)
        Main.lstAlbums.SelectedIndex = Main.lstAlbums.FindStringExact(Album)
        Assert.True(Main.lstAlbums.SelectedIndex >= 0, Album & " is not listed")
    End Sub

    Private Function Results(ByVal Main As frmMain) As String()
        Return Main.lstResults.Items.Cast(Of AlbumType).Select(Function(a) a.Name).ToArray()
    End Function

    Private Function LogLines(ByVal Main As frmMain) As String()
        Return Main.lstLog.Items.Cast(Of String).ToArray()
    End Function

    <Fact>
    Public Sub StartListsTheLibrarysAlbumsSorted()
        Using Main As frmMain = StartMain()
            ' Items sort by their Album;Artist text, so the track with no album comes first. A
            ' compilation shows Compilation as its artist, and a missing artist shows [Unknown
            ' Artist].
            Assert.Equal({";Mara Quinn", "Basement Tapes;[Unknown Artist]", "City Echoes;Mara Quinn", "Northern Lights;The Aurora Band", "Summer Hits 2005;Compilation"},
                         Main.lstAlbums.Items.Cast(Of Object).Select(Function(a) a.ToString))
            ' Of the built plug-ins, one is an art plug-in and two are lyrics plug-ins.
            Assert.Equal({"Amazon Search Version 2"}, Main.cmbArtPlugins.Items.Cast(Of iArt.Interfaces.IPlugin).Select(Function(p) p.Name))
            Assert.Equal(2, Main.cmbLyricsPlugins.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AlbumArtIsSavedToTheCacheAndShownOrMarkedAsNone()
        Using Main As frmMain = StartMain()
            For Each Album As String() In {New String() {"The Aurora Band", "Northern Lights"}, New String() {"Mara Quinn", "City Echoes"}}
                ' Clearing the cache and indexing status of both albums makes the first selection
                ' read art from the tracks again.
                DeleteInCache(Album(0), Album(1))
                ImageIndexer.ResetStatus(Album(0), Album(1))
            Next
            Dim Cover As String = Path.Combine(NewFolder(), "cover.jpg")
            ' A blank 64x64 JPEG, which is added as artwork to every track of the album.
            Using Picture As New Drawing.Bitmap(64, 64)
                Picture.Save(Cover, Drawing.Imaging.ImageFormat.Jpeg)
            End Using
            Tracks("Northern Lights").ForEach(Sub(t) t.AddArtworkFromFile(Cover))

            SelectAlbum(Main, "Northern Lights;The Aurora Band")
            Assert.Equal({"Polar Night", "Midnight Sun", "Ice Road"}, Main.lstTracks.Items.Cast(Of String))
            Assert.NotNull(Main.picArt.Image)
            ' Selecting the album shows its art and copies the track artwork, byte for byte, into
            ' its iTunes cache file.
            Assert.Equal(File.ReadAllBytes(Cover), File.ReadAllBytes(GetiTunesCache("The Aurora Band", "Northern Lights")))

            SelectAlbum(Main, "City Echoes;Mara Quinn")
            ' The album without art shows no picture and the label no art, and a .noalbum file
            ' beside its cache path marks it.
            Assert.Null(Main.picArt.Image)
            Assert.Equal("no art", Main.lblArt.Text)
            Assert.True(File.Exists(GetiTunesCache("Mara Quinn", "City Echoes") & ".noalbum"))
        End Using
    End Sub

    <Fact>
    Public Sub SearchChoosesTheBestResultAndApplyWritesItToTheTracks()
        UseWebStandIn()
        ' AddFolder also puts the cover as folder.jpg in the tracks' folder, which is why the
        ' tracks are moved into a new folder.
        Settings.AddFolder = True
        Using Main As frmMain = StartMain()
            SelectAlbum(Main, "Northern Lights;The Aurora Band")
            Dim Music As String = NewFolder()
            For Each Track As IITFileOrCDTrack In Tracks("Northern Lights")
                Track.Location = Path.Combine(Music, Track.Name & ".mp3")
            Next
            ' One track loses its year; after applying, all three carry 2003.
            Tracks("Northern Lights")(0).Year = 0

            Main.btnSearch.PerformClick()
            ' The three search results keep their order, and SkipAlways is added last. The
            ' exact-name match from 2003 is preselected.
            Assert.Equal({"Northern Lights", "Northern Lights Live", "Northern Lights (Deluxe Edition)", "SkipAlways"}, Results(Main))
            Assert.Equal("2003", CType(Main.lstResults.SelectedItem, AlbumType).Year)

            Main.btnApply.PerformClick()
            Dim AlbumFile As String = GetAlbumFile("The Aurora Band", "Northern Lights")
            ' The album file holds the name, the year, the picture's file name (the album file's
            ' name plus .jpg) and the tracks, each followed by ||.
            Assert.Equal({"Northern Lights", "2003", Path.GetFileName(AlbumFile) & ".jpg", "Polar Night||Midnight Sun||Ice Road||"}, File.ReadAllLines(AlbumFile))
            ' The cover beside the album file must be larger than 2048 bytes.
            Assert.True(New FileInfo(AlbumFile & ".jpg").Length > 2048)
            Assert.All(Tracks("Northern Lights"), Sub(t)
                                                      Assert.Equal(1, t.Artwork.Count)
                                                      Assert.Equal(2003, t.Year)
                                                  End Sub)
            Assert.Equal(File.ReadAllBytes(AlbumFile & ".jpg"), File.ReadAllBytes(Path.Combine(Music, "folder.jpg")))
            ' Log lines read artist - album - track : status. The track part is empty here, hence
            ' the two spaces before the colon.
            Assert.Equal({"The Aurora Band - Northern Lights -  : Success!"}, LogLines(Main))
            Assert.NotNull(Main.picArt.Image)
        End Using
    End Sub

    <Fact>
    Public Sub SkipAlwaysIsWrittenAndHonoured()
        UseWebStandIn()
        Using Main As frmMain = StartMain()
            SelectAlbum(Main, "City Echoes;Mara Quinn")
            Main.btnSearch.PerformClick()
            ' The last result is SkipAlways.
            Main.lstResults.SelectedIndex = Main.lstResults.Items.Count - 1
            Main.btnApply.PerformClick()

            ' Skipping writes an album file with an empty year and NONE as the picture, logs the
            ' reason, and leaves the tracks without art.
            Assert.Equal({"SkipAlways", "", "NONE", "Rooftops||Subway Song||"}, File.ReadAllLines(GetAlbumFile("Mara Quinn", "City Echoes")))
            Assert.Equal({"Mara Quinn - City Echoes -  : Skipped : chosen to always skip"}, LogLines(Main))
            Assert.All(Tracks("City Echoes"), Sub(t) Assert.Equal(0, t.Artwork.Count))
        End Using
    End Sub

    <Fact>
    Public Sub TrackWithoutAnAlbumGoesThroughItsTrackFile()
        UseWebStandIn()
        Using Main As frmMain = StartMain()
            ' The entry with an empty album stands for its single track, which becomes the current
            ' track when selected.
            SelectAlbum(Main, ";Mara Quinn")
            Assert.Equal("Lonely Single", CurrentTrack.Name)
            Main.btnSearch.PerformClick()
            Assert.Equal("Lonely Single", CType(Main.lstResults.SelectedItem, AlbumType).Name)
            Dim Track As IITTrack = CurrentTrack

            ' Applying writes a track file instead of an album file, sets the track's album to the
            ' result's name, and adds its art.
            Main.btnApply.PerformClick()
            Assert.Equal("Lonely Single", File.ReadAllLines(GetTrackFile("Mara Quinn", "Lonely Single"))(0))
            Assert.Equal("Lonely Single", Track.Album)
            Assert.Equal(1, Track.Artwork.Count)
        End Using
    End Sub

    <Fact>
    Public Sub FixAlbumRenamesTheCheckedTracksOnly()
        Using Main As frmMain = StartMain()
            SelectAlbum(Main, "City Echoes;Mara Quinn")
            Dim Listed As String = ""
            ' The album-rename dialog lists the album's tracks, all checked. Unchecking the second
            ' one keeps it out of the rename.
            WithDialogs(Sub() Main.btnFixAlbum.PerformClick(),
                Sub(Dialog)
                    Dim Fix As frmAlbumFix = CType(Dialog, frmAlbumFix)
                    Listed = String.Join(",", Fix.AllTracks.CheckedItems.Cast(Of String))
                    Fix.AllTracks.SetItemChecked(1, False)
                    Fix.txtNew.Text = "City Echoes (Remastered)"
                    Fix.btnChange.PerformClick()
                End Sub)
            Assert.Equal("Rooftops,Subway Song", Listed)
            Assert.Equal({"City Echoes (Remastered)", "City Echoes"}, Tracks("City Echoes").Select(Function(t) t.Album))
        End Using
    End Sub

    <Fact>
    Public Sub LyricsArriveReflowedInTheLyricsBoxAndAboutShows()
        UseWebStandIn()
        Using Main As frmMain = StartMain()
            SelectAlbum(Main, "Northern Lights;The Aurora Band")
            Main.cmbLyricsPlugins.SelectedIndex = Main.cmbLyricsPlugins.FindStringExact("LyricWiki Plugin")
            Main.btnLyrics.PerformClick()
            Assert.Equal("The night is long and I'm still awake" & vbCrLf & "I don't know where the morning went" & vbCrLf & vbCrLf &
                         "The stars are cold, the road is white" & vbCrLf & "And you're the only light tonight.", Main.txtLyrics.Text)
            Main.lstTracks.SelectedIndex = Main.lstTracks.FindStringExact("Ice Road")
            Main.btnLyrics.PerformClick()
            ' A song the plug-in cannot find leaves this fixed message in the box.
            Assert.Equal("No lyrics were found for this track.", Main.txtLyrics.Text)

            Main.cmbLyricsPlugins.SelectedIndex = Main.cmbLyricsPlugins.FindStringExact("Lyrc")
            ' About shows one dialog, and its text starts with the selected plug-in's name.
            Assert.StartsWith("Lyrc.com.ar Plugin", WithDialogs(Sub() Main.btnAbout.PerformClick()).Single())
        End Using
    End Sub

    <Fact>
    Public Sub AmazonOptionsShowTheSavedRegionAndSaveTheChoice()
        ' The region is saved as co.uk first. The dialog shows it as .co.uk - UK, and the third
        ' entry in the list saves as de.
        SaveSetting("iArt", "Amazon", "CurExt", "co.uk")
        SaveSetting("iArt", "Amazon", "LargeArt", "False")
        Dim Shown As String = ""
        Try
            Using Main As frmMain = StartMain()
                WithDialogs(Sub() Main.btnOptions.PerformClick(),
                    Sub(Dialog)
                        Dim Options As frmOptions = CType(Dialog, frmOptions)
                        Shown = Options.cmbAmazon.Text
                        Options.cmbAmazon.SelectedIndex = 2
                        Options.chkLargeArt.Checked = True
                        Options.BtnSave.PerformClick()
                    End Sub)
            End Using
            Assert.Equal(".co.uk - UK", Shown)
            Assert.Equal("de", GetSetting("iArt", "Amazon", "CurExt"))
            Assert.Equal("True", GetSetting("iArt", "Amazon", "LargeArt"))
        Finally
            ' Restores the region and art size that the Amazon tests expect.
            SaveSetting("iArt", "Amazon", "CurExt", "com")
            SaveSetting("iArt", "Amazon", "LargeArt", "False")
        End Try
    End Sub

    <Fact>
    Public Sub CheckForUpdatesEndsInTheLicenceError()
        UseWebStandIn()
        Using Main As frmMain = StartMain()
            ' The update check ends in one License Error dialog and leaves the main window hidden.
            Dim Dialogs As List(Of String) = WithDialogs(Sub() Main.btnUpdates.PerformClick())
            Assert.StartsWith("License Error", Dialogs.Single())
            Assert.False(Main.Visible)
        End Using
    End Sub
End Class
