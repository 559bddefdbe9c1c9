' Fetches song lyrics from the LyricWiki web API for a plugin host. GetLyrics builds an API query
' from artist and title, downloads it through GetURLCache, reads the page link from the first url
' element, then downloads that page and cuts the lyric block out with a regex. Progress goes out
' through UpdateStatus, and LyricsComplete is invoked from the Finally block with the text and a
' log, so it also runs after an exception.
Option Compare Text
Option Explicit On
Imports iArt.Interfaces.generalTypes
Imports iArt.Interfaces.CommonFunctions.mdlCommon
Imports iArt.Interfaces.CommonFunctions.mdlWeb
Imports System.Text.RegularExpressions

Public Class clsLyricWiki
    Implements iArt.Interfaces.ILyricsPlugin
    Private Function FormatForURL(ByVal s As String) As String
        ' For example "the beatles" becomes "The Beatles" here, and escaping then turns the space
        ' into "%20".
        s = StrConv(s, VbStrConv.ProperCase) 'capitalize properly
        s = Uri.EscapeDataString(s) 'escape the URI
        Return s
    End Function

    Private Function getPageURL(ByVal Artist As String, ByVal Song As String)
        ' Each value is escaped separately, so an ampersand or space inside a name cannot split
        ' the query string.
        Dim URL As String = "http://lyrics.wikia.com/api.php?action=lyrics&func=getSong&fmt=xml&artist=" & FormatForURL(Artist) & "&song=" & FormatForURL(Song)
        Return URL
    End Function

    Public Sub GetLyrics(ByVal AutoMode As Boolean, ByVal Search1 As String, ByVal Search2 As String, ByVal resultNum As Integer, ByVal UpdateStatus As iArt.Interfaces.generalTypes.UpdateStatusType, ByVal LyricsComplete As iArt.Interfaces.generalTypes.LyricsCompleteType) Implements iArt.Interfaces.ILyricsPlugin.GetLyrics
        Dim Results As String
        Results = ""
        Dim LogString As String = ""
        Dim URL As String
        Try
            UpdateStatus.Invoke("Finding lyricwiki page url")
            URL = getPageURL(Search1, Search2)
            LogString += "Search url: " & URL
            Dim PageSourceArray() As Byte = GetURLCache(URL)
            Results = System.Text.Encoding.UTF8.GetString(PageSourceArray)

            UpdateStatus.Invoke("Parsing lyricwiki search for page URL")
            ' The lazy group stops at the next "<", which captures the element text up to its
            ' closing tag.
            Dim PageAddressMatch As Match = Regex.Match(Results, "<url>(.*?)<")
            If Not PageAddressMatch.Success Then
                LogString += "No matching result page found in search"
            Else
                URL = PageAddressMatch.Groups(1).Value
                UpdateStatus.Invoke("Downloading lyrics from lyricwiki")
                PageSourceArray = GetURLCache(URL)
                LogString += "The linked page from API result is " & URL & vbNewLine

                UpdateStatus.Invoke("Converting downloaded page into lyrics")
                Results = System.Text.Encoding.UTF8.GetString(PageSourceArray)
                ' Singleline lets "." cross newlines; the lazy parts skip to the first
                ' "</a></div>" after the lyricbox opening and capture up to the next "<div". On no
                ' match, Results keeps the whole downloaded page.
                Dim m As Match = Regex.Match(Results, "<div class='lyricbox'>.*?</a></div>(.*?)<div", RegexOptions.Singleline)
                If m.Success Then 'we have them now
                    Results = m.Groups(1).Value
                    'correct formatting
                    Results = Replace(Results, "<br>", vbNewLine)
                    Results = Replace(Results, "<br />", vbNewLine)
                    Results = Replace(Results, "<br/>", vbNewLine)
                    Results = Replace(Results, "<p>", vbNewLine)
                    ' Entities are decoded only after the break tags become newlines, so a decoded
                    ' "&lt;br&gt;" stays literal text.
                    Results = GetHTMLDecoding(Results)
                End If

                'check if the results are invalid
                If Regex.IsMatch(Results, "\s+Not\s+found") Then
                    ' The prefix marks results where whitespace followed by "Not found" appears,
                    ' including an unmatched full page containing it.
                    Results = "[Error]" & Results
                End If
            End If
        Catch ex As Exception
            ' Any failure empties the result, so the caller receives blank text with the exception
            ' in the log.
            LogString += "There was an error while loading the results, " + ex.ToString + vbNewLine
            Results = ""
        Finally
            UpdateStatus.Invoke("LyricWiki search complete")
            LyricsComplete.Invoke(Search1, Search2, Results, LogString)
        End Try
    End Sub

    Public Function StripTags(ByVal HTML As String) As String
        If HTML Is Nothing Then Return ""
        ' Removes everything from "<" to the next ">", so "<i>la</i>" becomes "la".
        Return Regex.Replace(HTML, "<[^>]*>", "")
    End Function

    Public Function GetVersion() As String Implements iArt.Interfaces.ILyricsPlugin.GetVersion
        Return "1.5.3.0"
    End Function

    Public ReadOnly Property Name() As String Implements iArt.Interfaces.ILyricsPlugin.Name
        Get
            Return "LyricWiki Plugin"
        End Get
    End Property

    Public Sub ShowAbout() Implements iArt.Interfaces.ILyricsPlugin.ShowAbout
        MsgBox("This is the lyricswiki plugin.", MsgBoxStyle.Information)
    End Sub


End Class
