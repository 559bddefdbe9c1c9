Imports System.Text.RegularExpressions

Public Class FilterMetroLyrics
    Implements AdvLyrics

    Private Function replacer(ByVal m As Match) As String
        ' Chr maps 128–255 through the system ANSI code page rather than as Unicode code points,
        ' unlike ChrW.
        Return Chr(Integer.Parse(m.Groups(1).Value))
    End Function

    Private Function replaceHashStyle(ByVal Input As String) As String
        Dim rgx As New Regex("&#([0-9]+);")
        Return rgx.Replace(Input, AddressOf replacer)
    End Function

    Public Function GetLyricsInPage(ByVal pageURL As String) As String Implements AdvLyrics.GetLyricsInPage

        Dim songID As String = System.Text.RegularExpressions.Regex.Match(pageURL, "lyrics\/([0-9]+)\/").Groups.Item(1).Value
        Dim dwParam As New mdlCommon.downloadParamaters()
        dwParam.useEncoder = System.Text.Encoding.UTF8
        dwParam.useSpecialEncoding = True
        Dim pageText As String = GetPage(pageURL, dwParam)
        mdlCommon.LogExtra("Advanced filter replace to page : " & pageURL)
        ' Line breaks are kept here, unlike in the other filters.
        pageText = mdlCommon.GetInBetween(pageText, "id=""lyrics"">", "</div>", True)
        ' Without RegexOptions.Singleline, only noscript blocks on a single line are removed.
        pageText = System.Text.RegularExpressions.Regex.Replace(pageText, "<noscript.*?<\/noscript>", "")
        pageText = replaceHashStyle(pageText)
        Return pageText
    End Function

    Public Function getSiteBase() As String Implements AdvLyrics.getSiteBase
        Return "metrolyrics.com"
    End Function
End Class
