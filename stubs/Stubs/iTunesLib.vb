' Stand-in for iTunes, a host program that iArt reaches through its type library iTunesLib and
' that cannot run here. It loads the tracks of the library export that iTunes writes (My
' Music/iTunes/iTunes Music Library.xml), searches them, and keeps tags and artwork in memory.
Imports System.IO
Imports System.Xml

Namespace iTunesLib

    Public Enum ITPlaylistSearchField
        ITPlaylistSearchFieldAlbums = 3
        ITPlaylistSearchFieldSongNames = 5
    End Enum

    Public Class iTunesApp
        Public ReadOnly LibraryPlaylist As New IITLibraryPlaylist

        Public Sub New()
            Dim Export As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyMusic), "iTunes", "iTunes Music Library.xml")
            If Not File.Exists(Export) Then Exit Sub
            Dim Doc As New XmlDocument
            Using Reader As XmlReader = XmlReader.Create(Export, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing})
                Doc.Load(Reader)
            End Using
            For Each TrackDict As XmlNode In Doc.SelectNodes("/plist/dict/key[.='Tracks']/following-sibling::dict[1]/dict")
                Dim Track As New IITFileOrCDTrack
                For Each Key As XmlNode In TrackDict.SelectNodes("key")
                    Dim Value As XmlNode = Key.NextSibling
                    Select Case Key.InnerText
                        Case "Name" : Track.Name = Value.InnerText
                        Case "Artist" : Track.Artist = Value.InnerText
                        Case "Album" : Track.Album = Value.InnerText
                        Case "Year" : Track.Year = CInt(Value.InnerText)
                        Case "Compilation" : Track.Compilation = (Value.Name = "true")
                        ' This leaves a path such as /C:/Music/a.mp3 with forward slashes, where
                        ' iTunes gives Location as C:\Music\a.mp3.
                        Case "Location" : Track.Location = Uri.UnescapeDataString(Value.InnerText.Replace("file://localhost", ""))
                    End Select
                Next
                LibraryPlaylist.Tracks.Add(Track)
            Next
        End Sub
    End Class

    Public Class IITLibraryPlaylist
        Friend ReadOnly Tracks As New List(Of IITTrack)

        ''' <summary>
        ''' Tracks whose album or song name contains the text, in any case; Nothing when none does.
        ''' </summary>
        Public Function Search(ByVal SearchText As String, ByVal SearchField As ITPlaylistSearchField) As IITTrackCollection
            Dim Found As New IITTrackCollection
            For Each Track As IITTrack In Tracks
                ' Any field but Albums searches song names here, where iTunes also searches
                ' artists, composers or all fields when that field value is given.
                Dim Field As String = If(SearchField = ITPlaylistSearchField.ITPlaylistSearchFieldAlbums, Track.Album, Track.Name)
                If Field.IndexOf(SearchText, StringComparison.OrdinalIgnoreCase) >= 0 Then Found.Add(Track)
            Next
            If Found.Count = 0 Then Return Nothing
            Return Found
        End Function
    End Class

    ''' <summary>
    ''' A list whose items are counted from 1, as the type library's collections are.
    ''' </summary>
    Public Class ITCollection(Of T)
        Inherits List(Of T)

        Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As T
            Get
                Return MyBase.Item(Index - 1)
            End Get
        End Property
    End Class

    Public Class IITTrackCollection
        Inherits ITCollection(Of IITTrack)
    End Class

    Public Class IITTrack
        Public Name As String = ""
        Public Artist As String = ""
        Public Album As String = ""
        Public Year As Integer
        Public Compilation As Boolean
        Public ReadOnly Artwork As New IITArtworkCollection

        Public Function AddArtworkFromFile(ByVal FilePath As String) As IITArtwork
            Dim Art As New IITArtwork With {.Data = File.ReadAllBytes(FilePath), .Owner = Artwork}
            Artwork.Add(Art)
            Return Art
        End Function
    End Class

    Public Class IITFileOrCDTrack
        Inherits IITTrack
        Public Location As String = ""
    End Class

    Public Class IITArtworkCollection
        Inherits ITCollection(Of IITArtwork)
    End Class

    Public Class IITArtwork
        Friend Data As Byte()
        Friend Owner As IITArtworkCollection

        Public Sub Delete()
            Owner.Remove(Me)
        End Sub

        Public Sub SaveArtworkToFile(ByVal FilePath As String)
            File.WriteAllBytes(FilePath, Data)
        End Sub
    End Class

End Namespace
