''' <summary>
''' Holds one album's genre, artist and title, a boolean flag and a thumbnail status as plain
''' properties with no validation; a new instance starts with ThumbnailStatus None. CompareTo orders
''' by album title only, using the case-sensitive, culture-aware String.Compare, so two same-titled
''' albums by different artists compare equal and a Nothing title sorts first. ToString gives
''' "Album;Artist", for example "Blue;Joni".
''' </summary>
Public Class SingleAlbum
    Implements IComparable(Of SingleAlbum)
    Private p_Genre As String
    Private p_Artist As String
    Private p_Album As String
    Private p_CurFlag As Boolean

    Private p_thumbStatus As ThumbStatus

    Public Enum ThumbStatus As Byte
        None
        Loading
        NoAlbum
        Ready
        Corrupt
    End Enum

    Public Property CurFlag() As Boolean
        Get
            Return p_CurFlag
        End Get
        Set(ByVal value As Boolean)
            p_CurFlag = value
        End Set
    End Property

    Public Property Genre() As String
        Get
            Return p_Genre
        End Get
        Set(ByVal value As String)
            p_Genre = value
        End Set
    End Property

    Public Property Artist() As String
        Get
            Return p_Artist
        End Get
        Set(ByVal value As String)
            p_Artist = value
        End Set
    End Property

    Public Property Album() As String
        Get
            Return p_Album
        End Get
        Set(ByVal value As String)
            p_Album = value
        End Set
    End Property

    Public Function CompareTo(ByVal other As SingleAlbum) As Integer Implements System.IComparable(Of SingleAlbum).CompareTo
        Return String.Compare(Album, other.Album)
    End Function

    Public Overrides Function ToString() As String
        Return Album & ";" & Artist
    End Function

    Public Property ThumbnailStatus() As ThumbStatus
        Get
            Return p_thumbStatus
        End Get
        Set(ByVal value As ThumbStatus)
            p_thumbStatus = value
        End Set
    End Property

End Class
