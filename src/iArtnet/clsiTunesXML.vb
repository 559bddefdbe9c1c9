' Reads the iTunes library XML export line by line into lists of tracks and playlists, recognising
' lines by their exact leading tabs and key text rather than parsing the XML. LoadITLibrary finds
' the file in the user's Music folder, and ParseiTunesXMl feeds each line of a temporary copy to
' iTParse. iTParse keeps a current track and a current playlist, and the key lines that follow
' fill them in. TrackID maps the file's track IDs to positions in Tracks, so playlists hold the
' same TrackT objects. CurMode goes from ModeEmpty to ModeTracks, ModePlaylists and then ModeOver.
Option Compare Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports iArt.Interfaces.CommonFunctions.mdlCommon

Public Class clsiTunesXML
    Private Enum ParseMode
        ModeEmpty = 99
        ModeTracks = 0
        ModePlaylists = 1
        ModeOver = 2
    End Enum

    Private LoadedXML As Boolean
    Private CurMode As ParseMode
    Public Tracks As List(Of iTunesXML.TrackT)
    Public Playlists As List(Of iTunesXML.PlaylistT)
    Private TrackMax As Integer
    Private PlaylistMax As Integer
    ''' <summary>
    ''' The key is the file's Track ID and the value is the index in Tracks. A repeated ID makes Add
    ''' throw.
    ''' </summary>
    Private TrackID As Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Index of the newest track, or -1 before any track; it always equals Tracks.Count - 1.
    ''' </summary>
    Private TrackNum As Integer
    Private PlaylistNum As Integer

    ''' <summary>
    ''' Returns the last index rather than a count: 0 before any load, -1 after a load that found no
    ''' playlists, and 0 for exactly one playlist.
    ''' </summary>
    Public Function GetPlaylistMax() As Integer
        If (CurMode = ParseMode.ModeEmpty) Then
            Return 0
        Else
            Return PlaylistNum
        End If
    End Function

    ''' <summary>
    ''' Same convention as GetPlaylistMax, using the last track index.
    ''' </summary>
    Public Function GetiTunesMax() As Integer
        If (CurMode = ParseMode.ModeEmpty) Then
            Return 0
        Else
            Return TrackNum
        End If
    End Function

    ''' <summary>
    ''' Returns False when the export file is missing and True after it is parsed.
    ''' </summary>
    Public Function LoadITLibrary(Optional ByVal LibraryName As String = "[Default]") As Boolean
        Return LoadiTunesXML()
    End Function

    Private Function LoadiTunesXML(Optional ByVal AlternateXML As String = "") As Boolean
        Dim XMLFile As String
        If (AlternateXML.Length > 0) Then
            XMLFile = AlternateXML
        Else
            XMLFile = FindiTunesXML()
        End If
        If Not (File.Exists(XMLFile)) Then
            LogNow("Cannot find the iTunesXML at expected location of " & XMLFile)
            Return False
        End If
        ParseiTunesXMl(XMLFile)
        LoadedXML = True
        Return True
    End Function

    Public Function GetPlaylistName(ByVal Index As Integer) As String
        ' Only the upper bound is checked; an index above the last playlist returns "".
        If Index <= PlaylistNum Then
            Return Playlists.Item(Index).Name
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Joins the playlist's track names with newlines and no trailing newline, so tracks A and B
    ''' give "A" &amp; vbNewLine &amp; "B", and an empty playlist gives "".
    ''' </summary>
    Public Function GetPlaylistList(ByVal Index As Integer) As String
        If (CurMode = ParseMode.ModeEmpty) Then
            Return Nothing
        End If
        Dim theList As String = ""
        For i As Integer = 0 To Playlists(Index).Tracks.Count - 1
            Dim Track As iTunesXML.TrackT = Playlists.Item(Index).Tracks(i)
            If (theList = "") Then
                theList = Track.Name
            Else
                theList &= vbNewLine & Track.Name
            End If
        Next
        Return theList
    End Function


    Public Function GetTrackByID(ByRef TheID As Integer) As iTunesXML.TrackT
        If (CurMode = ParseMode.ModeEmpty) Then
            Return Nothing
        End If
        ' An ID missing from the map throws KeyNotFoundException; a found ID returns the shared
        ' TrackT, not a copy.
        Dim theItem As Integer = TrackID.Item(TheID)
        Return Tracks(theItem)
    End Function


    Private Sub ParseiTunesXMl(ByVal XMLFile As String)
        ' hope for the best - this is for 5.0
        CurMode = ParseMode.ModeTracks
        ' Parsing reads a temporary copy of the export, not the file in place; the copy is deleted
        ' after.
        Dim tempFile As String = System.IO.Path.GetTempFileName
        FileCopy(XMLFile, tempFile)
        XMLFile = tempFile
        Dim Reader As New StreamReader(XMLFile, System.Text.Encoding.UTF8)
        ' The first line is discarded without going through iTParse.
        Reader.ReadLine()
        While True
            Dim theLine As String = Reader.ReadLine
            If Not (theLine Is Nothing) Then
                iTParse(theLine)
            Else
                Exit While
            End If
        End While
        CurMode = ParseMode.ModeOver
        Reader.Close()
        ' The reader is closed first because the copy cannot be deleted while it is still open.
        File.Delete(tempFile)
        ' The last track has no next Track ID key to close it, so it gets its placeholders here.
        If (TrackNum >= 0) Then
            If (Len(Tracks(TrackNum).Genre) = 0) Then Tracks(TrackNum).Genre = "[Unknown Genre]"
            If (Len(Tracks(TrackNum).Artist) = 0) Then Tracks(TrackNum).Artist = "[Unknown Artist]"
        End If
    End Sub

    Private Function GetString(ByRef Line As String) As String
        Dim Res As String = GetBetween(Line, "<string>", "</string>")
        ' Numeric character references become characters, so "Caf&#233;" becomes "Café". Named
        ' entities such as &amp; are left as written.
        For Each m As Match In Regex.Matches(Res, "\&\#([0-9]+)\;")
            Dim CharCode As Integer = 0
            Integer.TryParse(m.Groups(1).Value, CharCode)
            ' With start 1 and count 1, only the first remaining occurrence is replaced per match,
            ' so "&#65;&#65;" takes two matches to become "AA". If the digits do not fit an
            ' Integer, TryParse leaves 0 and character 0 is inserted.
            Res = Replace(Res, m.Value, ChrW(CharCode), 1, 1)
        Next
        Return Res
    End Function

    Private Function iTParse(ByRef Line As String) As Boolean
        ' Once the Playlists key is seen the mode stays ModePlaylists, so later three-tab Name
        ' lines start playlists instead of naming tracks.
        If Line.StartsWith(vbTab & "<key>Playlists") Then
            CurMode = ParseMode.ModePlaylists
            'This must come before the Track check as it shares a lot of matches
        ElseIf Line.StartsWith(vbTab & vbTab & vbTab & vbTab & vbTab & "<key>Track ID") Then
            ' A playlist item reuses the TrackT already parsed for that ID, so its track must
            ' appear earlier in the tracks section, and a preceding Name line must already have
            ' created the playlist.
            Dim TrackID As Integer = Integer.Parse(GetBetween(Line, "<integer>", "</integer>"))
            Playlists(PlaylistNum).Tracks.Add(Tracks(Me.TrackID(TrackID)))
        ElseIf Line.StartsWith(vbTab & vbTab & vbTab & "<key>Track ID") Then
            ' Closes out the previous track before starting the next one, because the Genre or
            ' Artist keys may be absent; for example, a track with no Genre key ends up with
            ' "[Unknown Genre]".
            If (TrackNum >= 0) Then
                If (Len(Tracks(TrackNum).Genre) = 0) Then
                    Tracks(TrackNum).Genre = "[Unknown Genre]"
                End If
                If (Len(Tracks(TrackNum).Artist) = 0) Then
                    Tracks(TrackNum).Artist = "[Unknown Artist]"
                End If

            End If
            Tracks.Add(New iTunesXML.TrackT)
            TrackNum = Tracks.Count - 1
            Tracks(TrackNum).ID = Integer.Parse(GetBetween(Line, "<integer>", "</integer>"))
            Me.TrackID.Add(Tracks(TrackNum).ID, TrackNum)
        ElseIf Line.StartsWith(vbTab & vbTab & vbTab & "<key>Album</key>") Then
            Tracks(TrackNum).Album = GetString(Line)
        ElseIf Line.StartsWith(vbTab & vbTab & vbTab & "<key>Genre") Then
            Tracks(TrackNum).Genre = GetString(Line)
        ElseIf Line.StartsWith(vbTab & vbTab & vbTab & "<key>Artist") Then
            Tracks(TrackNum).Artist = GetString(Line)
            ' ActualArtist keeps the file's artist. If a Compilation key comes after it, Artist is
            ' overwritten with "Compilation", but a Compilation key that comes first is undone by
            ' this line.
            Tracks(TrackNum).ActualArtist = GetString(Line)
        ElseIf Line.StartsWith(vbTab & vbTab & vbTab & "<key>Name") Then
            'Name can be the stem of a playlist
            If (CurMode = ParseMode.ModePlaylists) Then
                ' PlaylistNum starts at -1 and is incremented with each Add, so it stays equal to
                ' Playlists.Count - 1.
                PlaylistNum = PlaylistNum + 1
                Playlists.Add(New iTunesXML.PlaylistT)
                Playlists.Item(PlaylistNum).Name = GetString(Line)
            Else
                Tracks(TrackNum).Name = GetString(Line)
            End If
        ElseIf Line.StartsWith(vbTab & vbTab & vbTab & "<key>Compilation") Then
            Tracks(TrackNum).Artist = "Compilation"
            ' The key's presence alone sets the flag; its value is never read.
            Tracks(TrackNum).Compilation = True
        Else
            ' Unrecognised lines return False, and ParseiTunesXMl ignores the return value.
            Return False
        End If
        Return True
    End Function

    Private Function FindiTunesXML() As String
        Dim MyMusic As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyMusic)
        Return System.IO.Path.Combine(MyMusic, "iTunes\iTunes Music Library.xml")
    End Function

    Public Sub New()
        CurMode = ParseMode.ModeEmpty
        Tracks = New List(Of iTunesXML.TrackT)
        Playlists = New List(Of iTunesXML.PlaylistT)
        TrackMax = 0
        PlaylistMax = 0
        TrackID = New Dictionary(Of Integer, Integer)
        ' -1 means no track or playlist yet; iTParse and the final placeholder step test this
        ' before indexing.
        TrackNum = -1
        PlaylistNum = -1
    End Sub

End Class

Public Module iTunesXML
    ''' <summary>
    ''' One entry from the tracks section. Its fields are filled by iTParse as key lines arrive, and
    ''' playlists hold references to these same objects.
    ''' </summary>
    Public Class TrackT
        Public ID As Integer
        Public Name As String
        Public Artist As String
        Public Compilation As Boolean
        Public ActualArtist As String
        Public Album As String
        Public Genre As String
        Public DateM As Date
    End Class
    Public Class PlaylistT
        Public Name As String
        Public Tracks As List(Of TrackT)
        ''' <summary>
        ''' The list is created here so playlist item lines can add to it without a null check.
        ''' </summary>
        Public Sub New()
            Tracks = New List(Of TrackT)
        End Sub
    End Class
End Module
