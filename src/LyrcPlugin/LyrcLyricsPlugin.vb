' Downloads a song's lyrics page for an artist and song title, cuts the lyrics out of the HTML and
' hands them to the host's completion callback. GetLyrics builds the search URL and loops over
' fetch-and-parse attempts. When the page has no lyrics block but offers a suggestion link, it
' follows that link, up to three downloads in all. Each step is added to a log field that is
' cleared per search and passed back with the result.
Imports System.Text
Imports System.Net
Imports System.Windows.Forms
Imports iArt.Interfaces
Imports iArt.Interfaces.generalTypes
Imports iArt.Interfaces.CommonFunctions
Imports System.Text.RegularExpressions

''' <summary>
''' Lyrics source for the host; one instance keeps the log of its latest search in a field.
''' </summary>
Public Class LyrcLyricsPlugin
    Implements ILyricsPlugin

    Private logInfo As String
    Public Function GetVersion() As String Implements iArt.Interfaces.ILyricsPlugin.GetVersion
        Return "1.5.2.0"
    End Function

    Public ReadOnly Property Name() As String Implements iArt.Interfaces.ILyricsPlugin.Name

        Get
            Return "Lyrc"
        End Get

    End Property
    Private Sub LogNow(ByVal logText As String)
        ' Each entry is preceded by a line break, so the log always starts with one.
        logInfo = logInfo & vbCrLf & logText
    End Sub

    Public Sub GetLyrics(ByVal AutoMode As Boolean, ByVal Search1 As String, ByVal Search2 As String, ByVal resultNum As Integer, ByVal UpdateStatus As generalTypes.UpdateStatusType, ByVal LyricsComplete As generalTypes.LyricsCompleteType) Implements iArt.Interfaces.ILyricsPlugin.GetLyrics
        Dim lyrics As String = ""
        Dim sContents As String
        Dim strURL As String = "http://www.lyrc.com.ar/tema1en.php?artist=" & Uri.EscapeDataString(Search1) & "&songname=" & Uri.EscapeDataString(Search2)
        ' Each search starts a new log, which LyricsComplete receives.
        Me.logInfo = ""
        ' Counts suggestion links followed; the check at the loop top allows fetches at 0, 1 and
        ' 2, so at most three downloads.
        Dim ReferCount = 0
        ' The loop has no condition; only Exit Do ends it, and every path out reaches the callback
        ' below.
        Do
            Try
                If ReferCount > 2 Then
                    LogNow("Reffered more than twice, leaving")
                    lyrics = ""
                    Exit Do
                End If
                LogNow("Checking page : " & strURL)
                UpdateStatus("Checking page on lyrc, attempt " & (ReferCount + 1).ToString)

                sContents = Encoding.UTF8.GetString(GetURLCache(strURL))
                logInfo = logInfo & vbCrLf & "Downloading " & strURL

                ' IndexOf is 0-based and the marker is 20 characters, so a marker at index 100
                ' gives 120, the index just after it. If the marker is absent this is 19, but the
                ' check below then takes the suggestion path.
                Dim startIndex As Integer = sContents.IndexOf("<table align=""left"">") + Len("<table align=""left"">")

                ' startIndex + 1 turns the 0-based index into InStr's 1-based position of the same
                ' character.
                Dim endIndex As Integer = InStr(startIndex + 1, sContents, "<p>", CompareMethod.Text)

                Dim endIndex2 As Integer = InStr(startIndex + 1, sContents, "<br>", CompareMethod.Text)

                ' Falls back to the first <br> when no <p> follows the lyrics block.
                If endIndex <= 0 Then endIndex = endIndex2
                logInfo = logInfo & vbCrLf & "Start is " & startIndex & " & end is " & endIndex

                If Not sContents.Contains("<table align=""left"">") Or endIndex <= 0 Or InStr(sContents, "add a lyric", CompareMethod.Text) > 0 Then
                    ' With the marker at index 0 this is 27; Mid below starts at position 28 and
                    ' stops two characters before the ">", trimming one character from each end of
                    ' the link target.
                    Dim NewStartIndex As Integer = sContents.IndexOf("Suggestions : <br><a href=") + Len("Suggestions : <br><a href=") + 1
                    Dim NewEndIndex As Integer = InStr(NewStartIndex, sContents, ">", CompareMethod.Text)
                    If sContents.Contains("Suggestions : <br><a href=") And NewEndIndex > 0 Then
                        strURL = "http://www.lyrc.com.ar/" & Mid(sContents, NewStartIndex + 1, NewEndIndex - NewStartIndex - 2)
                        logInfo = logInfo & vbCrLf & "new url : " & strURL
                        ReferCount += 1
                        ' Jumps to the end of the loop body, so the next pass fetches the new URL.
                        GoTo CheckNext
                    Else
                        lyrics = ""
                        ' Ends the search with no lyrics, which LyricsComplete still receives.
                        Exit Do
                    End If
                End If

                ' Integer Or: lyrics are kept only when both the artist and the song name appear
                ' in the page, in any case.
                If (InStr(Search1, sContents, CompareMethod.Text) Or InStr(sContents, Search1, CompareMethod.Text)) Then
                    If (InStr(Search2, sContents, CompareMethod.Text) Or InStr(sContents, Search2, CompareMethod.Text)) Then
                        ' With startIndex 120, Mid starts at position 121 and runs up to the
                        ' character before the closing tag found above.
                        sContents = Mid(sContents, startIndex + 1, endIndex - startIndex - 1)
                        sContents = StripTags(sContents)
                        lyrics = sContents
                    Else
                        sContents = ""
                    End If

                Else
                    sContents = ""
                End If
                logInfo = logInfo & vbCrLf & "found the results"
                Exit Do
            Catch WebEx As WebException
                ' Whether or not the error is a 404, the search ends with empty lyrics.
                If InStr(WebEx.ToString, "404", CompareMethod.Text) > 1 Then sContents = ""
                Exit Do
            Catch Ex As Exception
                sContents = ""
                Exit Do
            End Try
CheckNext:
        Loop
        ' The song name is passed before the artist.
        LyricsComplete.Invoke(Search2, Search1, lyrics, Me.logInfo)


    End Sub

    Public Function StripTags(ByVal HTML As String) As String
        ' Removes tags from passed HTML  
        Dim objRegEx As System.Text.RegularExpressions.Regex
        Dim strOutput As String
        ' Removes each span from "<" to the next ">"; a "<" with no later ">" is left in place.
        objRegEx = New System.Text.RegularExpressions.Regex("<[^>]*>")
        strOutput = objRegEx.Replace(HTML, "")
        Return strOutput
    End Function

    Public Function GetSongInfo(ByVal HTML As String) As String
        Dim SongMatch As System.Text.RegularExpressions.Match
        Dim strOutput As String
        ' ".*" is greedy and does not cross line breaks, so the match runs to the last "</u>" on
        ' the same line; with no match the result is an empty string.
        SongMatch = Regex.Match(HTML, "<font size='2'><b>.*</u>")
        strOutput = SongMatch.Value.Replace("<br>", vbNewLine)
        Return StripTags(strOutput)
    End Function

    Public Sub ShowAbout() Implements iArt.Interfaces.ILyricsPlugin.ShowAbout
        Dim msg As String
        msg = "This plugin uses http://www.lyrc.com.ar as a source for the lyrics." + vbNewLine
        msg += "This plugin was coded by Jordan Sample"
        MessageBox.Show(msg, "Lyrc.com.ar Plugin", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Class
