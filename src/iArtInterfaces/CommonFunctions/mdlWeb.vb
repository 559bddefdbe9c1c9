' Fetches web content as byte arrays and keeps a disk cache of it, one file per URL, named from
' MakeMD5 of the URL with a ".srch" extension. GetURLCache first asks CheckCache whether a usable
' file exists and, if so, reads it through GetCacheVersion; otherwise it downloads, un-gzips when
' the response headers mention gzip, and stores the result with WriteCache. All of these share
' CacheDirectory, which falls back to the current directory the first time a cache file name is
' built while it is unset.
Imports System.Net
Imports System.IO
Imports iArt.Interfaces.CommonFunctions.mdlCommon

Namespace CommonFunctions
Public Module mdlWeb
    Private CacheDirectory As String
    Private DeleteOldFiles As Boolean = True
    Private Const GzipSupport As Boolean = True

    Public Function GetCacheDirectory() As String
        Return CacheDirectory
    End Function
    Public Sub SetCacheDirectory(ByVal Dir As String)
        CacheDirectory = Dir
    End Sub

    ''' <summary>
    ''' GetCacheFileName runs before the directory check, so an unset CacheDirectory has already
    ''' been filled in when it is tested and created.
    ''' </summary>
    Private Function CheckCache(ByVal URL As String) As Boolean
        Dim Name As String = GetCacheFileName(URL)
        Dim LastUpdateDate As Date
        If (Not IO.Directory.Exists(CacheDirectory)) Then
            IO.Directory.CreateDirectory(CacheDirectory)
        End If

        If File.Exists(Name) Then
            LastUpdateDate = File.GetLastWriteTime(Name)
            ' And binds tighter than Or, so a file is removed when it is over 14 days old with
            ' DeleteOldFiles on, or whenever it is under 2 bytes. For example, a file written 15
            ' days ago is deleted and False is returned, while a 1-byte file is deleted at any
            ' age.
            If (LastUpdateDate.AddDays(14) < Now() And (DeleteOldFiles = True) Or (FileLen(Name) < 2)) Then
                File.Delete(Name)
            Else
                Return True
            End If
        End If
        Return False
    End Function

    Private Function GetCacheFileName(ByVal URL As String) As String
        ' VB treats Nothing as equal to "", so a directory that was never set also takes the
        ' current directory.
        If CacheDirectory = "" Then CacheDirectory = CurDir()
        Return (CacheDirectory & "\" & MakeMD5(URL)) & ".srch"
    End Function

    Private Function GetCacheVersion(ByVal URL As String) As Byte()
        Dim Name As String = GetCacheFileName(URL)
        Dim CacheStream As FileStream
        Dim FileSize As Integer
        Dim Content() As Byte
        If File.Exists(Name) Then
            CacheStream = New FileStream(Name, FileMode.Open, FileAccess.Read)
            FileSize = CacheStream.Length
            ' VB array bounds are inclusive, so an upper bound of FileSize - 1 gives exactly
            ' FileSize bytes.
            ReDim Content(FileSize - 1)
            CacheStream.Read(Content, 0, FileSize)
            CacheStream.Close()
            Return Content
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The caller's WebClient supplies its own headers. A failed download is only logged, so
    ''' Content stays Nothing, nothing is cached, and Nothing is returned.
    ''' </summary>
    Public Function GetURLCache(ByVal URL As String, ByVal CustomWC As WebClient) As Byte()
        Try
            If (CheckCache(URL)) Then
                Return GetCacheVersion(URL)
            End If
            Dim Content() As Byte = Nothing
            Try
                Content = CustomWC.DownloadData(URL)
                ' Check if transfered as GZip
                If (InStr(CustomWC.ResponseHeaders.ToString(), "gzip", CompareMethod.Text) > 0) Then
                    Content = DecompressGzip(Content)
                End If
                WriteCache(URL, Content)
            Catch ex As Exception
                Debug.WriteLine(ex.ToString())
            End Try

            Return Content
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Any failure in the cache check, the cache read or the download yields Nothing.
    ''' </summary>
    Public Function GetURLCache(ByVal URL As String) As Byte()
        Try
            If (CheckCache(URL)) Then Return GetCacheVersion(URL)
            Return GetURLActual(URL)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub WriteCache(ByVal URL As String, ByRef ToWrite() As Byte)
        If (ToWrite Is Nothing) Then Return
        Dim Name As String = GetCacheFileName(URL)
        ' FileMode.Create overwrites an older cache file for the same URL.
        Dim CacheStream As New FileStream(Name, FileMode.Create)
        CacheStream.Write(ToWrite, 0, ToWrite.Length)
        CacheStream.Close()
    End Sub

#Region "Gzip"
    Public Function GetURLActual(ByVal Url As String) As Byte()
        Dim Content() As Byte = Nothing
        Dim wClient As New WebClient
        wClient.Headers.Add(HttpRequestHeader.UserAgent, "Mozilla/5.0 (Windows; U; Windows NT 5.1; en-US; rv:1.8.1.12) Gecko/20080201 Firefox/2.0.0.12")
        If (GzipSupport) Then
            ' Asks the server for gzip, which the header check below then undoes.
            wClient.Headers.Add(HttpRequestHeader.AcceptEncoding, "gzip")
        End If

        ' Download data
        Content = wClient.DownloadData(Url)

        ' Check if transfered as GZip
        If (InStr(wClient.ResponseHeaders.ToString(), "gzip", CompareMethod.Text) > 0) Then
            Content = DecompressGzip(Content)
        End If

        WriteCache(Url, Content)
        Return Content
    End Function

    ''' <summary>
    ''' Reads the decompressed stream in chunks until Read returns 0. If the data is not valid gzip,
    ''' the exception is caught and the input is returned unchanged.
    ''' </summary>
    Private Function DecompressGzip(ByVal b() As Byte) As Byte()
        Try
            Dim s As New System.IO.Compression.GZipStream( _
                New System.IO.MemoryStream(b), _
                System.IO.Compression.CompressionMode.Decompress)
            Dim memOutput As New System.IO.MemoryStream()
            Dim ReadBuffer(2048) As Byte
            Dim intRead As Integer
            While (True)
                intRead = s.Read(ReadBuffer, 0, 2048)
                If (intRead <= 0) Then Exit While
                memOutput.Write(ReadBuffer, 0, intRead)
            End While
            s.Close()

            Return memOutput.ToArray()
        Catch ex As Exception
            Return b
        End Try
    End Function

#End Region

End Module
End Namespace
