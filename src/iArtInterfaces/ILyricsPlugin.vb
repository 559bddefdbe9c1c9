' Lyrics plugin contract: GetLyrics takes two search terms, a result number, and status and
' completion handler types from generalTypes.
Imports iArt.Interfaces.CommonFunctions.generalTypes

Public Interface ILyricsPlugin
    Inherits IBasicPlugin
    Sub GetLyrics(ByVal AutoMode As Boolean, ByVal Search1 As String, ByVal Search2 As String, ByVal resultNum As Integer, ByVal UpdateStatus As UpdateStatusType, ByVal LyricsComplete As LyricsCompleteType)
    Sub ShowAbout()
End Interface
