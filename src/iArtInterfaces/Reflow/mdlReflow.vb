' Cleans up song lyrics through a fixed chain of passes that ReflowLyrics runs in order, after
' first turning lone CR and LF characters into CRLF. The passes capitalise line starts and a
' standalone i, drop full stops at line ends, space and capitalise sentences, rebuild common
' contractions, even out comma spacing and collapse blank lines. Each pass takes and returns a
' whole string. The only shared state is the contraction list, which is built on the first call
' and then kept.
Option Strict On
Option Explicit On
Imports System.Text.RegularExpressions
Imports System.Text

'mdlReflow
Namespace Reflow
Public Module mdlReflow

    ''' <summary>
    ''' Tracks the previous character, which starts as LF, so the first character of the text and of
    ''' each line is uppercased.
    ''' </summary>
    Private Function ReflowCapitals(ByVal Input As String) As String
        Dim Output As String = ""

        Dim LastChar As Char = vbLf(0)
        For pos = 1 To Len(Input)
            Dim NextChar As Char = Input(pos-1)

            If LastChar = vbLf Then NextChar = Char.ToUpper(NextChar)

            Output=Output + NextChar
            LastChar = NextChar
        Next

        ' Matches are found in Input but replaced in Output; the first loop changed only case, so
        ' the match text still fits. Replace swaps every copy, so " i " becomes " I ".
        Dim AllIs As MatchCollection = System.Text.RegularExpressions.Regex.Matches(Input, "\WI\W", RegexOptions.IgnoreCase)
        For Each IMatch As Match In AllIs
         Output = Replace(Output, IMatch.Value, IMatch.Value.ToUpper)
        Next

        Return Output
    End Function

    Private Function ReflowSentences(ByVal Input As String) As String
        Dim Output As String = ""

        Dim NextChar As Char
        For pos = 1 To Len(Input)
            NextChar = Input(pos-1)
            ' Adds a space when a period is directly followed by another character, so "end.next"
            ' becomes "end. Next"; a run of dots gets no space inside it.
            If Output.EndsWith(".") And NextChar  <> " " And NextChar <> "." _
            And Not Output.EndsWith("...") Then Output += " " 'Period
            ' This check runs after the space may have been added, so that same character is
            ' capitalised.
            If Output.EndsWith(". ") And Not Output.EndsWith("... ") Then NextChar = Char.ToUpper(NextChar)
            Output += NextChar
        Next

        Return Output
    End Function

    Private Function ReflowFullstops(ByVal Input As String) As String
        ' The fourth dot lets the next line strip one, so "...\r\n" keeps "..." while "word.\r\n"
        ' loses its period.
        Input = Input.Replace("..." & vbNewLine, "...." & vbNewLine) 'These to deal with ellipsis
        Input = Input.Replace("." & vbNewLine, vbNewLine)

        While Input.Contains(" " & vbNewLine)
            Input = Input.Replace(" " & vbNewLine, vbNewLine)
        End While
        Return Input
    End Function

    Private Function ReflowDeleteSymbols(ByVal Input As String) As String
        ' Removes a question mark between two word characters, so "don?t" becomes "dont", which
        ' ReflowApostrophes then turns into "don't".
        Dim CanBeQuestions As MatchCollection = System.Text.RegularExpressions.Regex.Matches(Input, "[\w]\?[\w]")

        For Each found As Match In CanBeQuestions
            Input = Replace(Input, found.Value, found.Value.Replace("?", ""))
        Next
        Return Input
    End Function

    Private Function ReflowAbbreviationEvaluator(ByVal m As Match) As String
        Dim word As String = m.Groups(2).Value

        If word = "i" Then word = "I"
        Return m.Groups(1).Value & word & "'" & m.Groups(3).Value & m.Groups(4).Value
    End Function



    Private Structure Abbreviation
        Public starts As String
        Public ends As String
        Public Sub New(ByVal startText As String, ByVal endText As String)
            starts = startText
            ends = endText
        End Sub
    End Structure

    Private abbs As Collection


    Private Function ReflowApostrophes(ByVal Input As String) As String
        ' The list is built on the first call only and reused afterwards.
        If abbs Is Nothing Then
            abbs = New Collection()
            abbs.Add(New Abbreviation("don", "t"))
            abbs.Add(New Abbreviation("i", "d"))
            abbs.Add(New Abbreviation("you", "d"))
            abbs.Add(New Abbreviation("you", "re"))
            abbs.Add(New Abbreviation("i", "m"))

            abbs.Add(New Abbreviation("i", "ve"))
            abbs.Add(New Abbreviation("you", "ve"))
            abbs.Add(New Abbreviation("they", "re"))
        End If

        For Each abbgeneric As Object In abbs
            Dim abb As Abbreviation = CType(abbgeneric, Abbreviation)

            ' The separator after the word is only looked at, not taken, so it can also start
            ' the next repeat of the word.
            Dim find As String = "([^A-Za-z]|^)(" & abb.starts & ")(" & abb.ends & ")((?=[^A-Za-z]|$))"
            ' The list entries are plain letters, so they need no regex escaping. With IgnoreCase,
            ' "YOURE" gives "YOU'RE".
            Input = System.Text.RegularExpressions.Regex.Replace(Input, find, AddressOf ReflowAbbreviationEvaluator, RegexOptions.IgnoreCase)
        Next
        Input = ReflowCapitals(Input)

        Return Input
    End Function


    Private Function ReflowCommaSpace(ByVal Input As String) As String

        ' Collapsing first and then expanding leaves one space after each comma, so "a,b, c"
        ' becomes "a, b, c". A comma at a line end gains a space, which the loop below removes.
        Input = Input.Replace(", ", ",")
        Input = Input.Replace(",", ", ")
        While Input.Contains(" " & vbNewLine)
            Input = Input.Replace(" " & vbNewLine, vbNewLine)
        End While
        Return Input
    End Function

    Private Function ReflowLineBreaks(ByVal Input As String) As String
        ' This loops because one Replace over four line breaks leaves three.
        While Input.IndexOf(vbNewLine & vbNewLine & vbNewLine) >= 0
            Input = Input.Replace(vbNewLine & vbNewLine & vbNewLine, vbNewLine & vbNewLine)
        End While

        While System.Text.RegularExpressions.Regex.IsMatch(Input, "^\s+")
            Input = System.Text.RegularExpressions.Regex.Replace(Input, "^\s+", "")
        End While
        While System.Text.RegularExpressions.Regex.IsMatch(Input, "\s+$")
            Input = System.Text.RegularExpressions.Regex.Replace(Input, "\s+$", "")
        End While
        Input = System.Text.RegularExpressions.Regex.Replace(Input, "\A[\s]+", "")
        ' Removes spaces after each LF so that no line starts with a space.
        While Input.Contains(vbLf & " ")
            Input = Input.Replace(vbLf & " ", vbLf)
        End While
        Return Input
    End Function

    ''' <summary>
    ''' Serves both line-ending patterns. A CR in group 1 means a lone CR, so LF goes after it.
    ''' Otherwise group 1 is the character before a bare LF, which is kept and followed by CRLF.
    ''' </summary>
    Private Function vbCrlfAdder(ByVal m As Match) As String
        Dim firstChar As String = m.Groups(1).Value
        If firstChar = vbCr Then
            Return vbCrLf & m.Groups(2).Value
            Else
        Return m.Groups(1).Value & vbCrLf
        End If
    End Function

    Public Function ReflowLyrics(ByVal Input As String) As String
        Try
            If Input Is Nothing Then Return ""
            ' A match consumes the character after the CR, so a second CR in a row is missed and
            ' the pass runs again; the LF passes work the same way.
            Input = System.Text.RegularExpressions.Regex.Replace(Input, "(" & vbCr & ")([^" & vbLf & "])", AddressOf vbCrlfAdder)
            Input = System.Text.RegularExpressions.Regex.Replace(Input, "(" & vbCr & ")([^" & vbLf & "])", AddressOf vbCrlfAdder)
            Input = System.Text.RegularExpressions.Regex.Replace(Input, "([^" & vbCr & "])(" & vbLf & ")", AddressOf vbCrlfAdder)
            Input = System.Text.RegularExpressions.Regex.Replace(Input, "([^" & vbCr & "])(" & vbLf & ")", AddressOf vbCrlfAdder)

            ' ReflowFullstops and the later passes look for vbNewLine, which is CRLF, so the line
            ' endings must be evened out first.
            Input = ReflowCapitals(Input)
            Input = ReflowFullstops(Input)
            Input = ReflowSentences(Input)
            Input = ReflowDeleteSymbols(Input)
            Input = ReflowApostrophes(Input)
            Input = ReflowCommaSpace(Input)
            Input = ReflowLineBreaks(Input)

            Return (Input)
        Catch ex As Exception
            Return (Input)
        End Try
        
    End Function

End Module



End Namespace
