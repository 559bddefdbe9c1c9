' Example for the lyrics filters of GLyricsPlugin: given the URL of a song page of one of their
' sites, prints the lyrics that the site's filter cuts out of the page.
Imports GLyrics.Plugin

Module GLyricsExample
    Function Main(ByVal Args() As String) As Integer
        If Args.Length <> 1 Then
            Console.WriteLine("usage: GLyricsExample.exe <song page URL>")
            Return 2
        End If
        For Each Filter As AdvLyrics In New AdvLyrics() {New FilterAskLyrics, New FilterLyricsFreak, New FilterLyricsMode, New FilterMetroLyrics}
            If Args(0).Contains(Filter.getSiteBase()) Then
                Try
                    Console.WriteLine(Filter.GetLyricsInPage(Args(0)))
                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                    Return 1
                End Try
                Return 0
            End If
        Next
        Console.WriteLine("No filter serves this site.")
        Return 1
    End Function
End Module
