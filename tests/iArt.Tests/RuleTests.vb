Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports iTunesLib
Imports iArt.net
Imports iArt.Interfaces.generalTypes

''' <summary>
''' The rules that iArt.net's jobs rest on: reading the export, choosing a result, finding
''' plug-ins, applying an album file, and reading the update list behind the licence check.
''' </summary>
Public Class RuleTests
    ''' <summary>
    ''' These are the shared default settings, so tests that change a value reset it, often in
    ''' Finally.
    ''' </summary>
    Private ReadOnly Settings As Global.iArt.net.My.MySettings = Global.iArt.net.My.MySettings.Default
    ''' <summary>
    ''' Holds the status texts passed to Report; tests clear it and read it.
    ''' </summary>
    Private ReadOnly Reports As New List(Of String)

    ''' <summary>
    ''' Each test starts with the sample library loaded and CurrentPlaylist set to the whole
    ''' library.
    ''' </summary>
    Public Sub New()
        Settings.FixAlbum = False
        Settings.CompilationOff = False
        UseLibrary()
        CurrentPlaylist = New iTunesApp().LibraryPlaylist
    End Sub

    ''' <summary>
    ''' Has the shape that SaveInformation's report callback takes, and keeps only the status text.
    ''' </summary>
    Private Sub Report(ByVal Artist As String, ByVal Album As String, ByVal Track As String, ByVal Status As String, ByVal Pass As Boolean)
        Reports.Add(Status)
    End Sub

    ''' <summary>
    ''' Makes a folder holding cover.jpg and album.manual.iArt, whose lines are the name, the year
    ''' 2003 and the picture's file name. The seeded Random paints the same noisy pixels on every
    ''' run, which keeps the JPEG far larger than a plain one would be.
    ''' </summary>
    Private Function AlbumFileWithPicture(ByVal AlbumName As String) As String
        Dim Folder As String = NewFolder()
        Dim Random As New Random(1)
        Using Picture As New Drawing.Bitmap(100, 100)
            For x As Integer = 0 To 99
                For y As Integer = 0 To 99
                    Picture.SetPixel(x, y, Drawing.Color.FromArgb(Random.Next(256), Random.Next(256), Random.Next(256)))
                Next
            Next
            Picture.Save(Path.Combine(Folder, "cover.jpg"), Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Dim AlbumFile As String = Path.Combine(Folder, "album.manual.iArt")
        File.WriteAllLines(AlbumFile, {AlbumName, "2003", "cover.jpg"})
        Return AlbumFile
    End Function

    <Fact>
    Public Sub ExportReaderFillsPlaceholdersCompilationsPlaylistsAndCharacters()
        ' Each | becomes a line feed and each ~ becomes a tab before the text is used as the
        ' library export.
        Dim Export As String = "<?xml version=""1.0"" encoding=""UTF-8""?>|<plist version=""1.0"">|<dict>|~<key>Tracks</key>|~<dict>" &
            "|~~<dict>|~~~<key>Track ID</key><integer>7</integer>|~~~<key>Name</key><string>Caf&#233; Song</string>|~~</dict>" &
            "|~~<dict>|~~~<key>Track ID</key><integer>9</integer>|~~~<key>Name</key><string>Mix Track</string>|~~~<key>Artist</key><string>Real Artist</string>" &
            "|~~~<key>Album</key><string>Hits</string>|~~~<key>Genre</key><string>Pop</string>|~~~<key>Compilation</key><true/>|~~</dict>" &
            "|~</dict>|~<key>Playlists</key>|~<array>|~~<dict>|~~~<key>Name</key><string>Library</string>|~~~<array>" &
            "|~~~~<dict>|~~~~~<key>Track ID</key><integer>7</integer>|~~~~</dict>|~~~~<dict>|~~~~~<key>Track ID</key><integer>9</integer>|~~~~</dict>" &
            "|~~~</array>|~~</dict>|~~<dict>|~~~<key>Name</key><string>Favourites</string>|~~~<array>" &
            "|~~~~<dict>|~~~~~<key>Track ID</key><integer>9</integer>|~~~~</dict>|~~~</array>|~~</dict>|~</array>|</dict>|</plist>"
        UseLibrary(Export.Replace("~", vbTab).Replace("|", vbLf))
        Dim Library As New clsiTunesXML
        Assert.True(Library.LoadITLibrary())

        ' The numeric entity is decoded, and a missing genre and artist get bracketed
        ' placeholders.
        Assert.Equal("Café Song", Library.Tracks(0).Name)
        Assert.Equal("[Unknown Genre]", Library.Tracks(0).Genre)
        Assert.Equal("[Unknown Artist]", Library.Tracks(0).Artist)
        ' A compilation track reports Compilation as its artist and keeps the real one in
        ' ActualArtist.
        Assert.Equal("Compilation", Library.Tracks(1).Artist)
        Assert.Equal("Real Artist", Library.Tracks(1).ActualArtist)
        Assert.True(Library.Tracks(1).Compilation)
        Assert.Equal("Mix Track", Library.GetTrackByID(9).Name)
        ' Two playlists give a highest index of 1. Each playlist list joins its track names with
        ' CRLF, in playlist order.
        Assert.Equal(1, Library.GetPlaylistMax())
        Assert.Equal("Favourites", Library.GetPlaylistName(1))
        Assert.Equal("Café Song" & vbCrLf & "Mix Track", Library.GetPlaylistList(0))
        Assert.Equal("Mix Track", Library.GetPlaylistList(1))
    End Sub

    <Fact>
    Public Sub ChooseAlbumTriesExactNamesThenPartNamesThenTracks()
        ' The ListBox is only there for its Items collection, which ChooseAlbum searches.
        Dim Results As New ListBox
        For Each Result As String() In {New String() {"Northern Lights Live", "2005", "l.jpg", "Polar Night"}, New String() {"Northern Lights", "2003", "n.jpg"},
                                       New String() {"northern lights", "2001", ""}, New String() {"Ice Road Sessions", "1999", "i.jpg", "Ice Road"},
                                       New String() {"Northern Lights", "2010", "d.jpg"}}
            ' The results are a live album holding the track Polar Night, three exact-name albums
            ' (one without an image), and one whose only track is Ice Road.
            Dim Album As New AlbumType(Result(0)) With {.Year = Result(1), .Image = Result(2)}
            Album.Tracks.AddRange(Result.Skip(3))
            Results.Items.Add(Album)
        Next
        Dim Chosen = Function(Album As String, Title As String) ChooseAlbum(Album, Title, Results.Items).Year

        ' Case is ignored, and of the exact matches the first listed one, from 2003, wins.
        Assert.Equal("2003", Chosen("NORTHERN LIGHTS", ""))
        ' With no exact name, the first result containing the text is chosen, here the live album.
        Assert.Equal("2005", Chosen("Lights", ""))
        ' With no name match at all, a result that lists the title as a track is chosen, ignoring
        ' case.
        Assert.Equal("1999", Chosen("Unheard Of", "ice road"))
        Settings.ExactAlbum = True
        Try
            ' ExactAlbum turns off both fallbacks, so neither a part name nor a track match finds
            ' anything, while exact names still do.
            Assert.Null(Chosen("Lights", "Polar Night"))
            Assert.Equal("2003", Chosen("Northern Lights", ""))
        Finally
            Settings.ExactAlbum = False
        End Try
    End Sub

    <Fact>
    Public Sub PluginServicesFindsTheBuiltPlugins()
        ' FindPlugins takes the plug-in interface's full name as text. The lyrics plug-ins are
        ' sorted before comparing, so the order in which they are found does not matter.
        Dim ArtPlugins() As PluginServices.AvailablePlugin = PluginServices.FindPlugins(RepoBin, "iArt.Interfaces.IPlugin")
        Assert.Equal({"clsAmazon"}, ArtPlugins.Select(Function(p) p.ClassName))
        Assert.Equal("Amazon Search Version 2", PluginServices.CreateInstance(ArtPlugins(0)).Name)
        Assert.Equal({"Lyrc.Plugin.LyrcLyricsPlugin", "LyricWiki.clsLyricWiki"},
                     PluginServices.FindPlugins(RepoBin, "iArt.Interfaces.ILyricsPlugin").Select(Function(p) p.ClassName).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub SaveInformationStopsOnMissingOrBrokenAlbumFiles()
        Dim AlbumFile As String = AlbumFileWithPicture("City Echoes")
        Dim Picture As String = Path.Combine(Path.GetDirectoryName(AlbumFile), "cover.jpg")
        ' Apply clears earlier reports, rewrites the album file unless given Nothing, runs
        ' SaveInformation and returns the statuses it reported.
        Dim Apply = Function(Lines As String()) As String()
                        Reports.Clear()
                        If Lines IsNot Nothing Then File.WriteAllLines(AlbumFile, Lines)
                        SaveInformation(AlbumFile, "City Echoes", "Mara Quinn", "", AddressOf Report)
                        Return Reports.ToArray()
                    End Function

        ' A 100-byte picture of zeros is refused as too small, and the album file stays.
        File.WriteAllBytes(Picture, New Byte(99) {})
        Assert.Equal({"Album Pic Corrupt : Too small!"}, Apply({"City Echoes", "1998", "cover.jpg"}))
        Assert.True(File.Exists(AlbumFile))
        Assert.Equal({"No album pic file for this album!"}, Apply({"City Echoes", "1998", "NONE"}))
        File.Delete(Picture)
        ' With the picture gone, the album file itself counts as corrupt and is deleted, so the
        ' next run finds no file and reports nothing.
        Assert.Equal({"Cache Corrupt : Album file not found!"}, Apply({"City Echoes", "1998", "cover.jpg"}))
        Assert.False(File.Exists(AlbumFile))
        Assert.Empty(Apply(Nothing))
        ' None of these cases adds art to the tracks.
        Assert.All(Tracks("City Echoes"), Sub(t) Assert.Equal(0, t.Artwork.Count))
    End Sub

    <Fact>
    Public Sub SaveInformationRenamesAlbumsAndTakesCompilationsAsTheSettingsSay()
        ' FixAlbum renames the album's three tracks to the name in the album file.
        Settings.FixAlbum = True
        SaveInformation(AlbumFileWithPicture("Northern Lights (Remastered)"), "Northern Lights", "The Aurora Band", "", AddressOf Report)
        Assert.Equal(3, Tracks("Northern Lights (Remastered)").Count)

        Settings.FixAlbum = False
        Dim Compilation As String = AlbumFileWithPicture("Summer Hits 2005")
        ' With CompilationOff set, a compilation album is left without art; once it is cleared,
        ' the same album file gives each track one artwork.
        Settings.CompilationOff = True
        SaveInformation(Compilation, "Summer Hits 2005", "Mara Quinn", "", AddressOf Report)
        Assert.All(Tracks("Summer Hits 2005"), Sub(t) Assert.Equal(0, t.Artwork.Count))
        Settings.CompilationOff = False
        SaveInformation(Compilation, "Summer Hits 2005", "Mara Quinn", "", AddressOf Report)
        Assert.All(Tracks("Summer Hits 2005"), Sub(t) Assert.Equal(1, t.Artwork.Count))

        ' Art that a track already has is kept, unless AlbumReplace puts the album file's in its place.
        Dim AlbumFile As String = AlbumFileWithPicture("City Echoes")
        ' Each track first gets one artwork of its own.
        Tracks("City Echoes").ForEach(Sub(t) t.AddArtworkFromFile(AlbumFile))
        Settings.AlbumReplace = True
        Try
            SaveInformation(AlbumFile, "City Echoes", "Mara Quinn", "", AddressOf Report)
        Finally
            Settings.AlbumReplace = False
        End Try
        Dim Saved As String = Path.Combine(NewFolder(), "saved.jpg")
        ' After replacing, each track still has exactly one artwork, and its bytes equal the album
        ' file's cover.jpg.
        Assert.All(Tracks("City Echoes"), Sub(t)
                                               Assert.Equal(1, t.Artwork.Count)
                                               t.Artwork(1).SaveArtworkToFile(Saved)
                                               Assert.Equal(File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(AlbumFile), "cover.jpg")), File.ReadAllBytes(Saved))
                                           End Sub)
    End Sub

    ''' <summary>
    ''' Calls a non-public Shared method of mdlUpdate by name through reflection. An unknown name
    ''' leaves GetMethod returning Nothing, and calling Invoke on that throws.
    ''' </summary>
    Private Function Call_(ByVal Name As String, ByVal Args As Object()) As Object
        Dim Update As Type = GetType(frmMain).Assembly.GetType("iArt.net.mdlUpdate")
        Return Update.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Args)
    End Function

    <Fact>
    Public Sub BehindTheLicenceUpdatesCompareVersionsAndReadTheList()
        ' True means the second version is higher. Parts compare as numbers, so 3.10 beats 3.5
        ' because 10 > 5, and equal or lower versions give False.
        Assert.True(CBool(Call_("IsHigherVersion", {"3.5.0.0", "3.5.0.1"})))
        Assert.True(CBool(Call_("IsHigherVersion", {"3.5", "3.10"})))
        Assert.False(CBool(Call_("IsHigherVersion", {"1.5.3.0", "1.5.3.0"})))
        Assert.False(CBool(Call_("IsHigherVersion", {"3.5.0.0", "3.4.9.9"})))

        Dim Packages = CType(Call_("ParseFile", {New String() {"// components", "", "iArtProgram:99.0.0.0:iArt.rar", "iArtProgram:0.0.0.1:old.rar",
                                                                "LyricWiki Plugin:1.6.0.0:LyricWiki.rar", "a line without fields"}}), List(Of PackageType))
        Assert.Equal({"iArt Main Program=iArt.rar", "New: LyricWiki Plugin=LyricWiki.rar"}, Packages.Select(Function(p) p.Name & "=" & p.URL))
    End Sub

    <Fact>
    Public Sub BehindTheLicenceListedPackagesAreDownloadedIntoTheUpdatesFolder()
        UseWebStandIn()
        ' Old update files are removed so that the final count covers only these downloads.
        Dim Updates As String = GetUpdatesPath()
        For Each Old As String In Directory.GetFiles(Updates, "update*")
            File.Delete(Old)
        Next
        For Each Package As PackageType In CType(Call_("ParseFile", {New String() {"iArtProgram:99.0.0.0:iArt.rar", "Lyrc:9.0.0.0:plugins/Lyrc.rar"}}), List(Of PackageType))
            ' Each package is saved as update plus the last part of its URL, so plugins/Lyrc.rar
            ' becomes updateLyrc.rar.
            Call New frmUpdate().DownloadPackage(Package)
        Next
        For Each Package As String In {"iArt.rar", "Lyrc.rar"}
            ' The file is a zip holding one entry, named after the package with .txt added.
            Using Archive As New ZipArchive(File.OpenRead(Path.Combine(Updates, "update" & Package)))
                Assert.Equal(Package & ".txt", Archive.Entries.Single().Name)
            End Using
        Next
        Assert.Equal(2, Directory.GetFiles(Updates, "update*").Length)
    End Sub
End Class
