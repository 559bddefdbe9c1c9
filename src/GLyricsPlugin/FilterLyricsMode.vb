''' <summary>
''' Fetches lyrics from lyricsmode.com in two requests. The first page is searched only for the
''' digits after '&amp;id=', and those digits build the URL of the site's print view. That print
''' page is downloaded with a WebClient whose Referer header is the print URL itself. The call is
''' logged through LogExtra, and the page is cut between 'valign="top"&gt;' and the next
''' '&lt;tr&gt;' with line breaks removed.
''' </summary>
Public Class FilterLyricsMode
    Implements AdvLyrics
    Public Function GetLyricsInPage(ByVal pageURL As String) As String Implements AdvLyrics.GetLyricsInPage
        Dim pageText As String

        pageText = GetPage(pageURL)

        Dim songID As String = System.Text.RegularExpressions.Regex.Match(pageText, "&id=([0-9]+)").Groups(1).Value
        pageURL = "http://www.lyricsmode.com/?i=print_lyrics&id=" & songID

        Dim wcClient As New System.Net.WebClient
        wcClient.Headers(Net.HttpRequestHeader.Referer) = pageURL

        Dim dwParam As New mdlCommon.downloadParamaters()
        dwParam.useCustomWC = wcClient

        pageText = GetPage(pageURL, dwParam)

        mdlCommon.LogExtra("Advanced filter replace to page : " & pageURL)

        pageText = mdlCommon.GetInBetween(pageText, "valign=""top"">", "<tr>", False)

        Return pageText
    End Function

    Public Function getSiteBase() As String Implements AdvLyrics.getSiteBase
        Return "lyricsmode.com"
    End Function
End Class
