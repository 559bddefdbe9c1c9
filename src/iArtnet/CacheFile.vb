' Maps an artist and album or track to file paths in the application's cache folder, and removes
' cached iTunes artwork. Paths are built by plain concatenation onto GetMyPath(), so its result
' must already end in a separator. When a delete fails, a .delete marker file is left beside the
' target instead of an error being raised.
Option Compare Text
Imports System.IO
Imports iArt.Interfaces.CommonFunctions

Module CacheFile
    Public Function GetAlbumFile(ByVal Artist As String, ByVal Album As String) As String
        Return mdlMain.GetMyPath() & CleanString(Artist, True) & ".Album" & CleanString(Album, True) & ".manual.iArt"
    End Function
    Public Function GetTrackFile(ByVal Artist As String, ByVal Track As String) As String
        Return mdlMain.GetMyPath() & CleanString(Artist, True) & ".Track" & CleanString(Track, True) & ".manual.iArt"
    End Function
    Public Function MakeAutoFile(ByVal AlbumFile As String) As String
        ' Drops every ".manual", so a manual cache name maps to its automatic one:
        ' "X.AlbumY.manual.iArt" becomes "X.AlbumY.iArt".
        Return Replace(AlbumFile, ".manual", "")
    End Function
    Public Function GetiTunesCache(ByVal Artist As String, ByVal Album As String) As String
        Return GetMyPath() & CleanString(Artist, True) & "-" & CleanString(Album, True) & ".iTunescache.jpg"
    End Function
    Public Sub DeleteInCache(ByVal Artist As String, ByVal Album As String)
        Dim SearchFile As String = GetiTunesCache(Artist, Album)
        DeleteInCache(SearchFile)
    End Sub
    Public Sub DeleteInCache(ByVal CacheFile As String)
        Try

            ' The .noalbum and .delete companions are removed along with the picture, so no marker
            ' outlives it.
            If System.IO.File.Exists(CacheFile) Then System.IO.File.Delete(CacheFile)
            If System.IO.File.Exists(CacheFile & ".noalbum") Then System.IO.File.Delete(CacheFile & ".noalbum")
            If System.IO.File.Exists(CacheFile & ".delete") Then System.IO.File.Delete(CacheFile & ".delete")

            LogNow("Deleted cache file for : " & CacheFile)

        Catch ex As Exception
            LogNow("Could not delete in cache! Creating a .delete file for later use")

            ' If writing this marker also fails, that exception leaves the method.
            If Not System.IO.File.Exists(CacheFile & ".delete") Then _
                System.IO.File.WriteAllText(CacheFile & ".delete", "DeleteFile")

        End Try
    End Sub

    Public Sub DeleteInCache(ByVal TAlbum As SingleAlbum)

        Dim SearchFile As String = GetiTunesCache(TAlbum.Artist, TAlbum.Album)
        DeleteInCache(SearchFile)

    End Sub
End Module
