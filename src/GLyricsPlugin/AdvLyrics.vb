''' <summary>
''' Contract for a site filter: extract the lyrics from a page URL, and give the site's domain.
''' </summary>
Public Interface AdvLyrics

    Function GetLyricsInPage(ByVal pageURL As String) As String

    Function getSiteBase() As String

End Interface
