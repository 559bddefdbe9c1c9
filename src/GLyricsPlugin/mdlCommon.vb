' Shared download and text-extraction helpers for the site filters. GetPage fetches bytes through
' mdlWeb.GetURLCache, chooses an encoding from the page's charset declaration or from
' downloadParamaters, and returns the decoded text. GetInBetween then cuts the slice between two
' markers, and StripTags removes markup. LogExtra appends diagnostic lines to the module-wide
' ExtraInfo, which GetInBetween and the filters write into.
Imports System.Text.RegularExpressions
Imports iArt.Interfaces.CommonFunctions
Imports System.Net.WebClient
Imports iArt
Imports iArt.Interfaces
Imports iArt.Interfaces.Lyrics

Module mdlCommon

    ''' <summary>
    ''' Optional settings for GetPage. useEncoder must be set whenever useSpecialEncoding is True,
    ''' because its BodyName is read. useCustomWC, when set, is handed to the download call in place
    ''' of the default one.
    ''' </summary>
    Public Class downloadParamaters
        Public useSpecialEncoding As Boolean
        Public useEncoder As Text.Encoding
        Public useCustomWC As Net.WebClient
    End Class

    Public Function GetPage(ByVal URL As String, Optional ByVal ext As downloadParamaters = Nothing) As String

        Dim pageByte As Byte()
        If (ext IsNot Nothing) AndAlso (ext.useCustomWC IsNot Nothing) Then
            pageByte = mdlWeb.GetURLCache(URL, ext.useCustomWC)
        Else
            pageByte = mdlWeb.GetURLCache(URL)
        End If
        ' No bytes means the download failed, so callers get an exception rather than empty text.
        If (pageByte Is Nothing) Then
            Throw New Exception("Page not available. Site is down, or your internet settings and firewall need to be checked")
        End If

        ' The bytes are read as UTF-8 here only to search for the charset declaration.
        Dim Utf8Text As String = System.Text.Encoding.UTF8.GetString(pageByte)
        ' The greedy '.*' runs to the last quote on that line; for 'charset=utf-8" />' the match
        ' is 'charset=utf-8"', and the two Replace calls leave 'utf-8'.
        Dim re As New Regex("charset\=.*\""")
        Dim mc As Match = re.Match(Utf8Text)
        Dim EncodingName As String = ""
        If mc.Value <> "" Then
            EncodingName = mc.Value
            EncodingName = Replace(EncodingName, "charset=", "")
            EncodingName = Replace(EncodingName, """", "")
        End If
        ' The caller's encoding overrides the page's declaration; UTF8.BodyName is "utf-8".
        If (ext IsNot Nothing) AndAlso (ext.useSpecialEncoding) Then
            EncodingName = ext.useEncoder.BodyName
        End If
        Dim PageText As String = ""
        If EncodingName <> "" Then
            ' An unknown encoding name makes GetEncoding throw; PageText then stays empty, so the
            ' UTF-8 fallback below runs.
            Try
                PageText = System.Text.Encoding.GetEncoding(EncodingName).GetString(pageByte)
            Catch ex As Exception

            End Try

        End If
        If PageText = "" Then
            PageText = System.Text.Encoding.UTF8.GetString(pageByte)
            ' U+FFFD marks bytes that were not valid UTF-8, and those marks are dropped.
            If PageText.Contains("�") Then
                PageText = PageText.Replace("�", "")
            End If

        End If

        Try
            ' Chr uses the system ANSI code page, so codes 0–32 map to themselves while codes
            ' 127–160 may become different characters. Any failure keeps the replacements already
            ' made.
            For i = 0 To 32
                PageText = PageText.Replace(ChrW(i), Chr(i))
            Next i
            For i = 127 To 160
                PageText = PageText.Replace(ChrW(i), Chr(i))
            Next
        Catch ex As Exception

        End Try
        Return PageText
    End Function
    ''' <summary>
    ''' Diagnostic text shared by all callers. Each LogExtra call adds to it, and this module never
    ''' clears it.
    ''' </summary>
    Public ExtraInfo As String
    ''' <summary>
    ''' ExtraInfo starts as Nothing, so the first entry also begins with a CRLF.
    ''' </summary>
    Public Sub LogExtra(ByVal Text As String)
        ExtraInfo = ExtraInfo & vbCrLf & Text
    End Sub

    Public Function GetInBetween(ByVal page As String, ByVal startM As String, ByVal endM As String, ByVal keepVBCRLF As Boolean) As String
        ' When keepVBCRLF is False, CR and LF are removed, so markers split across lines still
        ' match; '|' is removed in both cases.
        If keepVBCRLF Then
        Else
            page = page.Replace(vbCr, "")
            page = page.Replace(vbLf, "")
        End If
        page = page.Replace("|", "")
        If Debugger.IsAttached Then
            System.IO.File.WriteAllText("C:\Users\Galranix\temp.html", page)
        End If
        Dim StartPos As Integer = InStr(page, startM, CompareMethod.Text)
        ' InStr is 1-based, case-insensitive and gives 0 when missing. For "ab<x>LYR</y>":
        ' StartPos=3, EndPos=9, Mid(page, 6, 3) = "LYR".
        Dim EndPos As Integer = InStr(StartPos + Len(startM), page, endM, CompareMethod.Text)

        Call LogExtra("Downloaded page and result is  i1: " & StartPos & "; i2: " & EndPos)
        ' A missing marker returns "". The end search starts after the start marker, so the two
        ' markers cannot overlap.
        If StartPos <= 0 Or EndPos <= 0 Then Return ""
        If Debugger.IsAttached Then
            Return Mid(page, StartPos + Len(startM), EndPos - StartPos - Len(startM))
        Else
            ' Outside a debugger, a failing Mid yields "" instead of an exception.
            Try
                Return Mid(page, StartPos + Len(startM), EndPos - StartPos - Len(startM))
            Catch ex As Exception
                Return ""
            End Try
        End If

    End Function

    Public Function StripTags(ByVal HTML As String) As String
        ' Nothing gives "" rather than reaching Regex.
        If HTML Is Nothing Then
            Return ""
        End If
        'Strip out the script elements.
        HTML = Regex.Replace(HTML, "<script.*?</script>", "", _
            RegexOptions.IgnoreCase)
        'Replace all tags with a space. Otherwise, the output from
        '<p>This</p><h1>Test</h1>
        'would return
        'ThisTest
        'rather than
        'This Test
        Dim Stripped As String = Regex.Replace(HTML, "<[^>]*>", "")
        ' Each tag, from '<' to the next '>', is removed with nothing in its place, so '<b>Hi</b>'
        ' gives 'Hi'.
        Return Stripped

    End Function


End Module
