Imports System.IO
Imports iArt.Interfaces.generalTypes
Imports iArt.Interfaces.CommonFunctions

Public Class InterfacesTests
    <Fact>
    Public Sub WebCacheGivesWrittenBytesBackUntilTooOldOrTooSmall()
        Dim Folder As String = NewFolder()
        mdlWeb.SetCacheDirectory(Folder)
        Dim Url As String = "http://nowhere.example/page.html"
        Dim Page() As Byte = Text.Encoding.UTF8.GetBytes("<html>cached</html>")

        mdlWeb.WriteCache(Url, Page)
        Assert.Equal(Page, mdlWeb.GetURLCache(Url))

        ' Backdating that file by 15 days makes it too old, so the lookup returns Nothing and the
        ' file is deleted.
        File.SetLastWriteTime(Directory.GetFiles(Folder).Single(), Now.AddDays(-15))
        Assert.Null(mdlWeb.GetURLCache(Url))
        Assert.Empty(Directory.GetFiles(Folder))

        ' A one-byte page is stored but never handed back, so very small entries also count as
        ' misses.
        mdlWeb.WriteCache(Url, New Byte() {65})
        Assert.Null(mdlWeb.GetURLCache(Url))
    End Sub

    <Fact>
    Public Sub CommonFunctionsCleanCutAndDecodeText()
        ' By default both spaces and & are removed. With False only the & goes, which leaves the
        ' two spaces that surrounded it.
        Assert.Equal("RockRoll2", mdlCommon.CleanString("Rock & Roll 2"))
        Assert.Equal("Rock  Roll", mdlCommon.CleanString("Rock & Roll", False))
        Assert.Equal("Unknown", mdlCommon.CleanString(Nothing))

        ' The start marker matches regardless of case. A missing end marker, or an empty first
        ' match, yields an empty string rather than a later match.
        Assert.Equal("Hi", mdlCommon.GetBetween("x<b>Hi</b>", "<B>", "</b>"))
        Assert.Equal("", mdlCommon.GetBetween("x<b>Hi", "<b>", "</b>"))
        Assert.Equal("", mdlCommon.GetBetween("<b></b> and <b>later</b>", "<b>", "</b>"))

        Assert.Equal("a.jpg", mdlCommon.GetFile("C:\Music/x\a.jpg"))
        Assert.Equal("b.jpg", mdlCommon.GetFile("/music/b.jpg"))
        Assert.Equal("C:\Music\", mdlCommon.GetDirectory("C:\Music\a.jpg"))
        Assert.Equal("", mdlCommon.GetDirectory("a.jpg"))

        Assert.Equal("zhRzz4DGs2o49ABq3DFQ", mdlCommon.MakeMD5("abc"))
        Assert.Equal("", mdlCommon.MakeMD5(""))

        ' This decoder handles numeric entities and &amp; but leaves &eacute; as it is. The HTML
        ' module's decoder also knows named entities and turns &nbsp; into U+00A0.
        Assert.Equal("Café & Bar", mdlCommon.GetHTMLDecoding("Caf&#233; &amp; Bar"))
        Assert.Equal("Caf&eacute;", mdlCommon.GetHTMLDecoding("Caf&eacute;"))
        Assert.Equal("Café" & ChrW(160) & "Bar ©", HTML.mdlHTML.GetHTMLDecoding("Caf&eacute;&nbsp;Bar &copy;"))
    End Sub

    <Fact>
    Public Sub AlbumTypeComparerOrdersByName()
        ' The expected order follows character codes, so upper-case Z (90) comes before lower-case
        ' a (97).
        Dim Albums() As AlbumType = {New AlbumType("b"), New AlbumType("Zebra"), New AlbumType("apple")}
        Array.Sort(Albums, New AlbumTypeComparer)
        Assert.Equal({"Zebra", "apple", "b"}, Albums.Select(Function(a) a.Name))
    End Sub
End Class
