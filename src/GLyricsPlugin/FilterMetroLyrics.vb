' Pulls lyrics from a metrolyrics.com page. GetLyricsInPage downloads the page with UTF-8 decoding
' forced and keeps the text between the id="lyrics" element and the next closing div, with line
' breaks intact. It then drops noscript blocks and replaces decimal character references through
' replaceHashStyle and replacer.
Imports System.Text.RegularExpressions

Public Class FilterMetroLyrics
    Implements AdvLyrics

    Private Function replacer(ByVal m As Match) As String
        ' The number is a Unicode code point, so "&#8217;" gives a typographic apostrophe; one
        ' above 65535 takes a surrogate pair.
        Dim Code As Integer = Integer.Parse(m.Groups(1).Value)
        Return If(Code > &HFFFF, Char.ConvertFromUtf32(Code), ChrW(Code))
    End Function

    Private Function replaceHashStyle(ByVal Input As String) As String
        ' Only decimal references match; hexadecimal '&#x...;' forms stay as they are.
        Dim rgx As New Regex("&#([0-9]+);")
        Return rgx.Replace(Input, AddressOf replacer)
    End Function

    Public Function GetLyricsInPage(ByVal pageURL As String) As String Implements AdvLyrics.GetLyricsInPage

        Dim songID As String = System.Text.RegularExpressions.Regex.Match(pageURL, "lyrics\/([0-9]+)\/").Groups.Item(1).Value
        Dim dwParam As New mdlCommon.downloadParamaters()
        ' Forcing UTF-8 overrides any charset that the page declares.
        dwParam.useEncoder = System.Text.Encoding.UTF8
        dwParam.useSpecialEncoding = True
        Dim pageText As String = GetPage(pageURL, dwParam)
        mdlCommon.LogExtra("Advanced filter replace to page : " & pageURL)
        ' True keeps CR and LF, so the verse line breaks survive.
        pageText = mdlCommon.GetInBetween(pageText, "id=""lyrics"">", "</div>", True)
        ' Without Singleline, '.' does not cross line breaks, so this removes only noscript blocks
        ' that open and close on one line; the lazy '.*?' stops at the first closing tag.
        pageText = System.Text.RegularExpressions.Regex.Replace(pageText, "<noscript.*?<\/noscript>", "")
        pageText = replaceHashStyle(pageText)
        Return pageText
    End Function

    Public Function getSiteBase() As String Implements AdvLyrics.getSiteBase
        Return "metrolyrics.com"
    End Function
End Class
