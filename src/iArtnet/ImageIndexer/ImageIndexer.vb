' Caches album artwork lookups in a two-level dictionary keyed by lowercased artist, then
' lowercased album. LoadPicture is the entry point: holding a lock on the index, it tries InIndex
' and, on a miss, calls LoadIntoIndex. LoadIntoIndex resolves the picture from an existing cache
' file, from a ".noalbum" marker file, or by searching the current iTunes playlist and saving a
' matching track's artwork, then stores the result. ResetStatus drops an entry under the same lock
' so the next LoadPicture resolves it again. Option Compare Text makes "=" string comparisons here
' case-insensitive.
Option Compare Text
Imports System.IO
Namespace ImageIndexer
Public Module ImageIndexer

    ''' <summary>
    ''' Outer key is the lowercased artist and inner key the lowercased album. The object also
    ''' serves as the lock, and InIndex and LoadIntoIndex are only reached from inside LoadPicture's
    ''' lock.
    ''' </summary>
    Dim index As New Dictionary(Of String, Dictionary(Of String, AlbumPictureInfo))

    Private Function InIndex(ByVal Artist As String, ByVal Album As String) As AlbumPictureInfo
        Dim ArtDic As Dictionary(Of String, AlbumPictureInfo)
        ' Lowercasing matches the keys that LoadIntoIndex writes. A miss at either level returns
        ' Nothing, which LoadPicture treats as "not yet loaded".
        Artist = Artist.ToLower
        Album = Album.ToLower
        If index.ContainsKey(Artist) Then
            ArtDic = index(Artist)
            If ArtDic.ContainsKey(Album) Then
                Return ArtDic(Album)
            End If
        End If
        Return Nothing
    End Function

    Private Function LoadIntoIndex(ByVal ArtistName As String, ByVal AlbumName As String) As AlbumPictureInfo
        ' The cache path for this artist and album; the same path plus ".noalbum" marks an album
        ' already searched without finding artwork.
        Dim PictureCache As String = CacheFile.GetiTunesCache(ArtistName, AlbumName)
        Dim PictureInfo As New AlbumPictureInfo
        Try
            ' An existing image wins over a marker, and either one avoids another library search.
            If File.Exists(PictureCache) Then
                PictureInfo.path = PictureCache
                PictureInfo.status = ImageStatusType.Ready
            ElseIf File.Exists(PictureCache & ".noalbum") Then
                PictureInfo.status = ImageStatusType.NoAlbum
            Else
                Dim LibAlbum As iTunesLib.IITTrackCollection = CurrentPlaylist.Search(AlbumName, iTunesLib.ITPlaylistSearchField.ITPlaylistSearchFieldAlbums)
                If (LibAlbum Is Nothing) Then
                    LogNow("Unable to find results for Album Search : " & AlbumName)
                    PictureInfo.status = ImageStatusType.NoAlbum
                Else
                    For Each TrackInfo As iTunesLib.IITTrack In LibAlbum
                        ' The album search can return same-titled albums by other artists, so each
                        ' track is filtered. It matches when its album equals the requested one
                        ' ignoring case and either its artist matches or it is a compilation and
                        ' the requested artist is "Compilation", which is the artist name the XML
                        ' parser gives compilation tracks.
                        If (StrComp(TrackInfo.Artist, ArtistName, CompareMethod.Text) = 0 Or (TrackInfo.Compilation And ArtistName = "Compilation")) And StrComp(TrackInfo.Album, AlbumName, CompareMethod.Text) = 0 Then
                            If TrackInfo.Artwork.Count > 0 Then
                                Try
                                    ' Exit For stops at the first successful save; if the save
                                    ' throws, the loop goes on to the next matching track.
                                    TrackInfo.Artwork(1).SaveArtworkToFile(PictureCache)
                                    Exit For
                                    'Can happen if the iTunesLib is busy
                                Catch ex As Exception
                                    LogNow("Error saving artwork for " & TrackInfo.Artist & ";" & TrackInfo.Name & ";" & "Error : " & ex.ToString)
                                End Try
                            End If
                        End If
                    Next
                    ' Success is judged by the file existing. When nothing was saved, a marker is
                    ' written so later loads skip the search; only the marker's existence is ever
                    ' checked, never its content.
                    If Not (File.Exists(PictureCache)) Then
                        File.WriteAllText(PictureCache & ".noalbum", "None")
                        PictureInfo.status = ImageStatusType.NoAlbum
                    Else
                        PictureInfo.path = PictureCache
                        PictureInfo.status = ImageStatusType.Ready
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, including the marker write, is cached as NoAlbum for the rest of the
            ' run, with no marker on disk.
            LogNow("Error in LoadPicture for " & ArtistName & "; " & AlbumName & "; Error was " & ex.ToString)
            PictureInfo.status = ImageStatusType.NoAlbum
        Finally

        End Try
        ArtistName = ArtistName.ToLower
        AlbumName = AlbumName.ToLower
        Dim Artists As Dictionary(Of String, AlbumPictureInfo)
        If Not (index.ContainsKey(ArtistName)) Then
            Artists = New Dictionary(Of String, AlbumPictureInfo)
            index.Add(ArtistName, Artists)
        Else
            Artists = index(ArtistName)
        End If
        ' Add would throw on a duplicate album, but LoadPicture calls this only after InIndex
        ' missed under the same lock.
        Artists.Add(AlbumName, PictureInfo)
        Return PictureInfo
    End Function

    ''' <summary>
    ''' The whole load runs inside the lock, so concurrent callers wait, even for other albums. Only
    ''' misses are timed and logged.
    ''' </summary>
    Public Function LoadPicture(ByVal ArtistName As String, ByVal AlbumName As String) As AlbumPictureInfo
        Dim Result As AlbumPictureInfo
        Dim StartTime As Date
        SyncLock index
            Result = InIndex(ArtistName, AlbumName)
            If Result Is Nothing Then
                StartTime = Now
                Result = LoadIntoIndex(ArtistName, AlbumName)
                LogNow("Loaded " & ArtistName & ";" & AlbumName & " in " & Now.Subtract(StartTime).TotalMilliseconds & " milliseconds")
            End If
        End SyncLock
        Return Result
    End Function

    ''' <summary>
    ''' A missing entry is a no-op, and an emptied artist dictionary stays in place. Disk files
    ''' still decide the next load, so an existing ".noalbum" marker still yields NoAlbum.
    ''' </summary>
    Public Sub ResetStatus(ByVal ArtistName As String, ByVal AlbumName As String)
        ArtistName = ArtistName.ToLower
        AlbumName = AlbumName.ToLower
        ' The same lock as LoadPicture, which may be adding to the index on another thread.
        SyncLock index
            If index.ContainsKey(ArtistName) AndAlso index(ArtistName).ContainsKey(AlbumName) Then
                index(ArtistName).Remove(AlbumName)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' path is set only when status is Ready; for NoAlbum it stays Nothing.
    ''' </summary>
    Public Class AlbumPictureInfo
        Public path As String
        Public status As ImageStatusType
    End Class
    Public Enum ImageStatusType
        NoAlbum
        Ready
    End Enum

End Module
End Namespace
