Imports iArt.Interfaces.Reflow

Public Class ReflowTests
    <Fact>
    Public Sub ReflowsLineEndsContractionsCapitalsAndBlankLines()
        ' Each ? is a lost apostrophe. A lone CR becomes CRLF, four line feeds become one blank
        ' line, and .end gets a space and a capital.
        Dim Lyrics As String = "the night is long." & vbCr & "im here and i don?t know" & vbLf & vbLf & vbLf & vbLf & "you?re gone.end"
        Assert.Equal("The night is long" & vbCrLf & "I'm here and I don't know" & vbCrLf & vbCrLf & "You're gone. End", ReflowLyrics(Lyrics))
    End Sub
End Class
