' Pulls lyrics from a lyricsfreak.com page. GetLyricsInPage downloads the page through GetPage and
' keeps the text between the class='dn' marker and the next closing div, with line breaks removed.
' It then passes each decimal character reference to replacer.
Imports iArt
Imports System.Text.RegularExpressions

Public Class FilterLyricsFreak
    Implements AdvLyrics

    Private Function replacer(ByVal m As Match) As String
        ' The number is a Unicode code point; one above 65535 takes a surrogate pair.
        Dim Code As Integer = CInt(m.Groups(1).Value)
        Return If(Code > &HFFFF, Char.ConvertFromUtf32(Code), ChrW(Code))
    End Function

    Public Function GetLyricsInPage(ByVal pageURL As String) As String Implements AdvLyrics.GetLyricsInPage
        Dim pageText As String = GetPage(pageURL)
        ' Markers match case-insensitively; if either marker is missing, the result is "".
        pageText = GetInBetween(pageText, "class='dn'>", "</div>", False)
        pageText = System.Text.RegularExpressions.Regex.Replace(pageText, "&#([0-9]+);", New MatchEvaluator(AddressOf replacer))
        Return pageText
    End Function

    Public Function getSiteBase() As String Implements AdvLyrics.getSiteBase
        Return "lyricsfreak.com"
    End Function
End Class
