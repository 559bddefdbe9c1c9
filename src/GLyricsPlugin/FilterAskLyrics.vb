' Gets lyrics from asklyrics.com by turning a song page URL into its printer-friendly URL,
' downloading that page and keeping the text between a styled pre tag and its closing tag.
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports GLyrics.mdlCommon
Public Class FilterAskLyrics
    Implements AdvLyrics

    Public Function GetLyricsInPage(ByVal pageURL As String) As String Implements AdvLyrics.GetLyricsInPage
        Dim TmpStr As String
        ' Takes the digits before ".htm", so "/123.htm" gives "123"; with no match the id is
        ' empty.
        TmpStr = Regex.Match(pageURL, "\/([0-9]+).htm").Groups(1).Value
        pageURL = "http://www.asklyrics.com/printerfriendly.php?lyric_id=" & TmpStr
        TmpStr = GetPage(pageURL, Nothing)
        LogExtra("Advanced filter replace to page : " & pageURL)

        TmpStr = GetInBetween(TmpStr, "<pre style=""font-size:12;height:11px;display:inline;FONT-FAMILY=arial"">", "</pre>", False)
        Return TmpStr
    End Function

    Public Function getSiteBase() As String Implements AdvLyrics.getSiteBase
        Return "asklyrics.com"
    End Function

End Class
