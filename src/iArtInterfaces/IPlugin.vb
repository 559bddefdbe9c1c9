' Plugin contract for song lookups: GetSongDetails fills the caller's Albums array by reference
' and returns an Integer. GetErrorDetails maps error numbers to text, and other members cover
' compatibility and options.
Imports iArt.Interfaces.CommonFunctions.generalTypes

Public Interface IPlugin
    Inherits IBasicPlugin
    Function GetSongDetails(ByVal ArtistSearch As Boolean, ByVal SearchParam1 As String, ByVal SearchParam2 As String, ByVal SongName As String, ByRef Albums() As AlbumType, ByVal StatusUpdate As UpdateStatusType) As Integer
    Function GetErrorDetails(ByVal ErrorNumber As Integer) As String
    Function GetCompatibility(ByVal Version As String) As Boolean
    Function GetOtherOptions() As Collection
    Sub ShowOptionsDialog()
End Interface
