Imports iArt.Interfaces.generalTypes

''' <summary>
''' The plug-ins' own code against the web stand-in.
''' </summary>
Public Class PluginTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with the .com region and
    ''' large art off, even after an earlier test has switched LargeArt on.
    ''' </summary>
    Public Sub New()
        UseWebStandIn()
        SaveSetting("iArt", "Amazon", "CurExt", "com")
        SaveSetting("iArt", "Amazon", "LargeArt", "False")
    End Sub

    ''' <summary>
    ''' Runs the Amazon plug-in's search, which must return 0 even for an error answer, and drops
    ''' entries with an empty name. Messages go into Status through the callback.
    ''' </summary>
    Private Function SearchAmazon(ByVal Artist As String, ByVal Album As String, Optional ByVal Status As List(Of String) = Nothing) As AlbumType()
        Dim Albums() As AlbumType = Nothing
        ' A list is created when none is given, because AddressOf Status.Add needs an instance.
        If Status Is Nothing Then Status = New List(Of String)
        Assert.Equal(0, New clsAmazon().GetSongDetails(True, Artist, Album, "", Albums, AddressOf Status.Add))
        Return Albums.Where(Function(a) a.Name <> "").ToArray()
    End Function

    <Fact>
    Public Sub AmazonSearchReadsEveryPageOfResults()
        Dim Status As New List(Of String)
        ' The answers span more than one page. Albums come back in page order, and the status
        ' messages show the second page being fetched.
        Dim Albums() As AlbumType = SearchAmazon("The Aurora Band", "Northern Lights", Status)
        Assert.Equal({"Northern Lights", "Northern Lights Live", "Northern Lights (Deluxe Edition)"}, Albums.Select(Function(a) a.Name))
        Assert.Equal({"2003", "2005", "2010"}, Albums.Select(Function(a) a.Year))
        Assert.Equal({"Polar Night", "Midnight Sun", "Ice Road"}, Albums(0).Tracks)
        Assert.Equal("The Aurora Band", Albums(0).Artist.Single())
        Assert.Equal("http://images.amazon.com/images/0.L.jpg", Albums(0).Image)
        Assert.Contains("Downloading results, page 2", Status)

        ' An item without any image gives its slot to the next item, with none of its own artists and tracks.
        Dim AfterImageless As AlbumType = SearchAmazon("The Cellar Kids", "Cellar").Single()
        Assert.Equal({"Basement Tapes", "The Cellar Kids"}, {AfterImageless.Name, AfterImageless.Artist.Single()})
        Assert.Equal({"Untitled Demo", "Second Demo"}, AfterImageless.Tracks)
    End Sub

    <Fact>
    Public Sub AmazonLargeArtOptionKeepsOnlyLargeImages()
        ' With large art off, this album yields its medium image. With it on, the same album has
        ' no Image at all but keeps ImageSmall.
        Assert.EndsWith(".M.jpg", SearchAmazon("Mara Quinn", "City Echoes").Single().Image)
        SaveSetting("iArt", "Amazon", "LargeArt", "True")
        Dim Album As AlbumType = SearchAmazon("Mara Quinn", "City Echoes").Single()
        Assert.Null(Album.Image)
        Assert.EndsWith(".S.jpg", Album.ImageSmall)
    End Sub

    <Fact>
    Public Sub AmazonErrorAnswerGivesOneErrorEntry()
        ' An empty album name draws an error answer, which comes back as one entry whose Name
        ' holds the message.
        Dim Albums() As AlbumType = SearchAmazon("The Aurora Band", "")
        Assert.StartsWith("Amazon Access unavailable", Albums.Single().Name)
    End Sub

    <Fact>
    Public Sub AmazonShowsTheErrorDialogForAnAnswerThatIsNotXml()
        ' A local listener on port 8649, set as the default proxy, receives the plug-in's request.
        ' It answers once with HTML that is not well-formed XML.
        Dim Page As New System.Net.HttpListener
        Page.Prefixes.Add("http://*:8649/")
        Page.Start()
        Dim Answer As New Threading.Thread(Sub()
                                               Dim Context As System.Net.HttpListenerContext = Page.GetContext()
                                               Dim Body() As Byte = Text.Encoding.UTF8.GetBytes("<html><body>Service unavailable</html>")
                                               Context.Response.OutputStream.Write(Body, 0, Body.Length)
                                               Context.Response.Close()
                                           End Sub)
        Answer.Start()
        System.Net.WebRequest.DefaultWebProxy = New System.Net.WebProxy("http://127.0.0.1:8649")
        Try
            Dim Albums() As AlbumType = Nothing
            Dim Dialogs As List(Of String) = WithDialogs(
                Sub()
                    Try
                        Call New clsAmazon().GetSongDetails(True, "Mara Quinn", "City Echoes", "", Albums, Sub(s)
                                                                                                     End Sub)
                    Catch ex As ComponentModel.Win32Exception
                        ' No browser here to open the failing request in.
                    End Try
                End Sub)
            ' Exactly one dialog is shown, and it names the XML parsing error.
            Assert.Contains("There was an error with the XML parsing", Dialogs.Single())
        Finally
            ' The listener is closed and the default web setup restored, so later tests do not
            ' send requests to port 8649.
            Page.Close()
            UseWebStandIn()
        End Try
    End Sub

    ''' <summary>
    ''' Runs a lyrics plug-in and returns the Lyrics argument of its result callback, or Nothing if
    ''' that callback is never called.
    ''' </summary>
    Private Function GetLyrics(ByVal Plugin As iArt.Interfaces.ILyricsPlugin, ByVal Artist As String, ByVal Song As String) As String
        Dim Found As String = Nothing
        Plugin.GetLyrics(False, Artist, Song, 0, Sub(s)
                                                    End Sub, Sub(a, s, Lyrics, Log) Found = Lyrics)
        Return Found
    End Function

    <Fact>
    Public Sub LyricWikiFindsLyricsOrMarksTheSongNotFound()
        Dim Lyrics As String = GetLyrics(New LyricWiki.clsLyricWiki, "the aurora band", "polar night")
        ' LyricWiki hands the text back unreflowed: lower case, with im as written and CRLF line
        ' ends. An unknown song gives text starting with [Error].
        Assert.StartsWith("the night is long and im still awake" & vbCrLf & "i don't know where the morning went.", Lyrics)
        Assert.StartsWith("[Error]", GetLyrics(New LyricWiki.clsLyricWiki, "The Aurora Band", "Unknown Song"))
    End Sub

    <Fact>
    Public Sub LyrcFindsLyricsFollowsASuggestionOrGivesNoAnswer()
        ' Lyrc separates lines with bare line feeds. A song it does not know exactly leads through
        ' its suggestion to another page, and case makes no difference. No match gives an empty
        ' string rather than Nothing.
        Assert.StartsWith("up on the rooftops, the city hums" & vbLf, GetLyrics(New Lyrc.Plugin.LyrcLyricsPlugin, "Mara Quinn", "Rooftops"))
        Assert.StartsWith("the train is late", GetLyrics(New Lyrc.Plugin.LyrcLyricsPlugin, "Mara Quinn", "Subway"))
        Assert.StartsWith("up on the rooftops", GetLyrics(New Lyrc.Plugin.LyrcLyricsPlugin, "mara quinn", "rooftops"))
        ' The + in the artist name must survive the request, and the accented letters and curly
        ' apostrophe must survive the decoding.
        Assert.StartsWith("un café noir, the rain won’t stop", GetLyrics(New Lyrc.Plugin.LyrcLyricsPlugin, "Lena + the Lanterns", "Paris Rain"))
        Assert.Equal("", GetLyrics(New Lyrc.Plugin.LyrcLyricsPlugin, "Nobody Known", "No Song"))
    End Sub
End Class
