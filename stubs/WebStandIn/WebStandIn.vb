' Stand-in for the web sites that iArt, its plug-ins, the lyrics filters and the updater call, as
' there is no network here. Programs reach it as their web proxy (http_proxy=http://127.0.0.1:PORT),
' so each request names the whole URL asked. It answers from catalogue.txt: the store's album
' search and its cover pictures, four lyrics sites and LyricWiki, Lyrc, and the update server,
' which refuses every licence and serves any other file under its iArt folder as a package.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web

Module WebStandIn
    Private Class Album
        Public Title, Artist, Year, Sizes As String
        Public Tracks() As String
    End Class

    Private Class Song
        Public Id, Artist, Name As String
        Public Lines() As String
    End Class

    Private ReadOnly Albums As New List(Of Album)
    Private ReadOnly Songs As New List(Of Song)
    ''' <summary>
    ''' The search here gives two albums a page, where the store's ItemSearch gives up to ten a
    ''' page.
    ''' </summary>
    Private Const PageSize As Integer = 2

    Sub Main(ByVal Args() As String)
        For Each Line As String In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalogue.txt"))
            Dim Fields() As String = Line.Split(ControlChars.Tab)
            If Fields(0) = "A" Then Albums.Add(New Album With {.Title = Fields(1), .Artist = Fields(2), .Year = Fields(3), .Tracks = Fields(4).Split("|"c), .Sizes = If(Fields.Length > 5, Fields(5), "SML")})
            If Fields(0) = "L" Then Songs.Add(New Song With {.Id = Fields(1), .Artist = Fields(2), .Name = Fields(3), .Lines = Fields(4).Split("|"c)})
        Next
        Dim Port As String = If(Args.Length > 0, Args(0), "8642")
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://*:" & Port & "/")
        Listener.Start()
        Console.WriteLine("Web stand-in listening on port " & Port)
        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Try
                Serve(Context.Request, Context.Response)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                Context.Response.StatusCode = 500
            End Try
            Context.Response.Close()
        Loop
    End Sub

    Private Sub Serve(ByVal Request As HttpListenerRequest, ByVal Response As HttpListenerResponse)
        Dim Url As Uri = If(Request.RawUrl.StartsWith("http"), New Uri(Request.RawUrl), Request.Url)
        Dim Query As Specialized.NameValueCollection = HttpUtility.ParseQueryString(Url.Query)
        Dim Host As String = Url.Host.ToLower
        Console.WriteLine(Url.ToString)
        ' The song pages of the lyrics sites name their song by the last number in the URL.
        Dim Numbers As RegularExpressions.MatchCollection = RegularExpressions.Regex.Matches(Url.ToString, "[0-9]+")
        Dim ById As Song = Nothing
        If Numbers.Count > 0 Then ById = Songs.Find(Function(s) s.Id = Numbers(Numbers.Count - 1).Value)

        If Host.StartsWith("webservices.amazon.") And Url.AbsolutePath = "/onca/xml" Then
            ItemSearch(Query, Response)
        ElseIf Host.StartsWith("images.amazon.") Then
            Dim Name() As String = Path.GetFileNameWithoutExtension(Url.AbsolutePath).Split("."c)
            Dim Found As Album = Albums(CInt(Name(0)))
            Reply(Response, DrawCover(Found.Title, If(Name(1) = "L", 500, If(Name(1) = "M", 160, 75))), "image/jpeg")
        ElseIf Host = "lyrics.wikia.com" And Url.AbsolutePath = "/api.php" Then
            ' The func and fmt parameters are ignored and the answer is always XML, where
            ' LyricWiki's API answered in the format that fmt named.
            Dim Found As Song = FindSong(Query("artist"), Query("song"))
            Dim Lyrics As String = If(Found Is Nothing, "Not found", Found.Lines(0))
            Reply(Response, "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<LyricsResult><artist>" & Encode(Query("artist")) & "</artist><song>" & Encode(Query("song")) &
                  "</song><lyrics>" & Encode(Lyrics) & "</lyrics><url>http://lyrics.wikia.com/" & Encode((Query("artist") & ":" & Query("song")).Replace(" ", "_")) & "</url></LyricsResult>")
        ElseIf Host = "lyrics.wikia.com" Then
            Dim Names() As String = HttpUtility.UrlDecode(Url.AbsolutePath.Substring(1)).Replace("_", " ").Split(":"c)
            Dim Found As Song = If(Names.Length = 2, FindSong(Names(0), Names(1)), Nothing)
            If Found Is Nothing Then
                Reply(Response, "<html><body><h1>" & Encode(String.Join(":", Names)) & "</h1><p>This page was Not found. Be the first to add its lyrics.</p></body></html>")
            Else
                Reply(Response, "<html><body><div class='lyricbox'><div class='rtMatcher'><a href='http://lyrics.wikia.com/'>Lyrics</a></div>" &
                      String.Join("<br />", Array.ConvertAll(Found.Lines, AddressOf Encode)) & "<div class='lyricsbreak'></div></div></body></html>")
            End If
        ElseIf Host = "www.lyrc.com.ar" Then
            Lyrc(Query("artist"), Query("songname"), Response)
        ElseIf ById IsNot Nothing And Host.EndsWith("asklyrics.com") Then
            Reply(Response, "<html><body><pre style=""font-size:12;height:11px;display:inline;FONT-FAMILY=arial"">" & Joined(ById, "<br />" & vbCrLf) & "</pre></body></html>")
        ElseIf ById IsNot Nothing And Host.EndsWith("lyricsfreak.com") Then
            Reply(Response, "<html><body><h1>" & Encode(ById.Name) & "</h1><div id='content' class='dn'>" & Joined(ById, "<br>" & vbCrLf, True) & "</div></body></html>")
        ElseIf ById IsNot Nothing And Host.EndsWith("lyricsmode.com") And Query("i") = "print_lyrics" Then
            Reply(Response, "<html><body><table><tr><td valign=""top"">" & Joined(ById, "<br />" & vbCrLf) & "</td></tr><tr><td>lyricsmode.com</td></tr></table></body></html>")
        ElseIf ById IsNot Nothing And Host.EndsWith("lyricsmode.com") Then
            Reply(Response, "<html><body><h1>" & Encode(ById.Name) & "</h1><a href=""/?i=print_lyrics&id=" & ById.Id & """>Print</a></body></html>")
        ElseIf ById IsNot Nothing And Host.EndsWith("metrolyrics.com") Then
            Reply(Response, "<html><head><meta charset=""utf-8""></head><body><div id=""lyrics"">" & Joined(ById, "<br>" & vbLf, True) & vbLf & "<noscript>Enable scripts</noscript></div></body></html>")
        ElseIf Host = "updates.example" And Url.AbsolutePath.StartsWith("/iArt/") And Url.AbsolutePath <> "/iArt/iArtUpdates.php" Then
            Reply(Response, Package(Uri.UnescapeDataString(Path.GetFileName(Url.AbsolutePath))), "application/zip")
        ElseIf Host = "updates.example" Then
            Reply(Response, "REFUSED" & vbLf & "This licence is not registered.")
        Else
            ' Any other URL gets 404 here, instead of being fetched from the site it names as a
            ' proxy would.
            Response.StatusCode = 404
            Reply(Response, "<html><body>Not found</body></html>")
        End If
    End Sub

    Private Function FindSong(ByVal Artist As String, ByVal Name As String) As Song
        Return Songs.Find(Function(s) String.Equals(s.Artist, Artist, StringComparison.OrdinalIgnoreCase) And String.Equals(s.Name, Name, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function Encode(ByVal Text As String) As String
        Return WebUtility.HtmlEncode(Text)
    End Function

    ''' <summary>
    ''' A song's lines joined for a page, as plain text; with Numeric, every character past plain
    ''' letters is written as a decimal character reference.
    ''' </summary>
    Private Function Joined(ByVal Found As Song, ByVal Separator As String, Optional ByVal Numeric As Boolean = False) As String
        Dim Text As String = String.Join(ControlChars.Lf, Found.Lines)
        Dim Page As New StringBuilder
        For Each C As Char In Text
            If C = ControlChars.Lf Then
                Page.Append(Separator)
            ElseIf Numeric And Not (Char.IsLetterOrDigit(C) Or C = " "c) Then
                Page.Append("&#" & AscW(C) & ";")
            Else
                Page.Append(C)
            End If
        Next
        Return Page.ToString
    End Function

    ''' <summary>
    ''' Store search: albums whose artist holds Artist and whose title, artist or tracks hold every
    ''' word of Keywords, a page of them at a time.
    ''' </summary>
    Private Sub ItemSearch(ByVal Query As Specialized.NameValueCollection, ByVal Response As HttpListenerResponse)
        ' Signature only has to be present here, while the store checks it as an HMAC-SHA256 of
        ' the request and its Timestamp and refuses a wrong or stale one.
        If Query("Operation") <> "ItemSearch" Or Query("Signature") = "" Or Query("Keywords") = "" Then
            Response.StatusCode = 400
            Reply(Response, "<?xml version=""1.0""?><ItemSearchErrorResponse><Error><Code>AWS.MissingParameters</Code><Message>The request must be a signed ItemSearch with Keywords.</Message></Error></ItemSearchErrorResponse>")
            Exit Sub
        End If
        Dim Artist As String = Query("Artist")
        Dim Words() As String = Query("Keywords").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim Found As List(Of Album) = Albums.FindAll(Function(a) (Artist Is Nothing OrElse a.Artist.IndexOf(Artist, StringComparison.OrdinalIgnoreCase) >= 0) AndAlso
            Array.TrueForAll(Words, Function(w) (a.Title & " " & a.Artist & " " & String.Join(" ", a.Tracks)).IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0))
        Dim Page As Integer = If(Query("ItemPage") Is Nothing, 1, CInt(Query("ItemPage")))
        Dim Xml As New StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<ItemSearchResponse xmlns=""http://webservices.amazon.com/AWSECommerceService/2011-08-01""><Items><Request><IsValid>True</IsValid></Request>")
        Xml.Append("<TotalResults>" & Found.Count & "</TotalResults><TotalPages>" & (Found.Count + PageSize - 1) \ PageSize & "</TotalPages>")
        For Each Result As Album In Found.Skip((Page - 1) * PageSize).Take(PageSize)
            Dim Id As Integer = Albums.IndexOf(Result)
            ' ASINs here are B00000 followed by the album's index, so album 12 gets the
            ' eight-character B0000012, while the store's ASINs are always ten characters.
            Xml.Append("<Item><ASIN>B00000" & Id & "</ASIN><DetailPageURL>http://www.amazon.com/dp/B00000" & Id & "</DetailPageURL>")
            For Each Size As String In New String() {"Small", "Medium", "Large"}
                If Result.Sizes.Contains(Size(0)) Then Xml.Append("<" & Size & "Image><URL>http://images.amazon.com/images/" & Id & "." & Size(0) & ".jpg</URL></" & Size & "Image>")
            Next
            ' The release date here is always 1 January of the catalogue year, while the store
            ' gives the album's own day.
            Xml.Append("<ItemAttributes><Artist>" & Encode(Result.Artist) & "</Artist><ReleaseDate>" & Result.Year & "-01-01</ReleaseDate><Title>" & Encode(Result.Title) & "</Title></ItemAttributes><Tracks><Disc Number=""1"">")
            For Each Track As String In Result.Tracks
                Xml.Append("<Track>" & Encode(Track) & "</Track>")
            Next
            Xml.Append("</Disc></Tracks></Item>")
        Next
        Reply(Response, Xml.Append("</Items></ItemSearchResponse>").ToString, "text/xml")
    End Sub

    ''' <summary>
    ''' Lyrc: the song's page; for a song it lacks, a page that suggests the artist's song whose
    ''' name holds the one asked, or holds the name asked; otherwise a plain "add a lyric" note.
    ''' </summary>
    Private Sub Lyrc(ByVal Artist As String, ByVal Name As String, ByVal Response As HttpListenerResponse)
        Dim Found As Song = FindSong(Artist, Name)
        If Found IsNot Nothing Then
            Reply(Response, "<html><body><font size='2'><b>" & Encode(Found.Name) & "</b><br><u>" & Encode(Found.Artist) & "</u></font><table align=""left""><tr><td>" &
                  Joined(Found, "<br>" & vbLf) & "<br>" & vbLf & "</td></tr></table><p>www.lyrc.com.ar</p></body></html>")
            Exit Sub
        End If
        Dim Suggested As Song = Songs.Find(Function(s) String.Equals(s.Artist, Artist, StringComparison.OrdinalIgnoreCase) And Name <> "" And
            (s.Name.IndexOf(Name, StringComparison.OrdinalIgnoreCase) >= 0 Or Name.IndexOf(s.Name, StringComparison.OrdinalIgnoreCase) >= 0))
        If Suggested Is Nothing Then
            Reply(Response, "This song has no lyrics here yet. You can add a lyric for it.")
        Else
            Reply(Response, "<html><body>We have no such song: add a lyric, or see the Suggestions : <br><a href=""tema1en.php?artist=" & HttpUtility.UrlEncode(Suggested.Artist) &
                  "&songname=" & HttpUtility.UrlEncode(Suggested.Name) & """>" & Encode(Suggested.Name) & "</a></body></html>")
        End If
    End Sub

    ''' <summary>
    ''' An update package: a zip archive holding one text file that names the package asked for.
    ''' </summary>
    Private Function Package(ByVal Name As String) As Byte()
        Using Archive As New MemoryStream
            Using Zip As New Compression.ZipArchive(Archive, Compression.ZipArchiveMode.Create), Writer As New StreamWriter(Zip.CreateEntry(Name & ".txt").Open())
                Writer.Write("Update package " & Name)
            End Using
            Return Archive.ToArray()
        End Using
    End Function

    Private Function DrawCover(ByVal Title As String, ByVal Size As Integer) As Byte()
        Using Cover As New Bitmap(Size, Size), Drawing As Graphics = Graphics.FromImage(Cover), Picture As New MemoryStream
            Drawing.Clear(Color.SteelBlue)
            Dim Centred As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
            Drawing.DrawString(Title, New Font(FontFamily.GenericSansSerif, Size / 12.0F), Brushes.White, New RectangleF(0, 0, Size, Size), Centred)
            Cover.Save(Picture, ImageFormat.Jpeg)
            Return Picture.ToArray()
        End Using
    End Function

    Private Sub Reply(ByVal Response As HttpListenerResponse, ByVal Text As String, Optional ByVal ContentType As String = "text/html; charset=utf-8")
        Reply(Response, Encoding.UTF8.GetBytes(Text), ContentType)
    End Sub

    Private Sub Reply(ByVal Response As HttpListenerResponse, ByVal Body() As Byte, ByVal ContentType As String)
        Response.ContentType = ContentType
        Response.ContentLength64 = Body.Length
        Response.OutputStream.Write(Body, 0, Body.Length)
    End Sub
End Module
