' Keeps album details in small text cache files and applies them to tracks in CurrentPlaylist.
' WriteAlbumFile stores four lines: album name, year, picture file name, and track titles joined
' by "||". SaveInformation reads such a file, finds matching tracks by album or song name, and
' corrects their album and year. It then passes the picture to AddAlbumArt, which filters tracks
' with CheckCorrectAlbum and attaches art through AddArtworkToTrack, with outcomes reported
' through a ResultCallBack. ChooseAlbum separately picks the best candidate from search results,
' and Option Compare Text makes "=" tests ignore case.
Option Compare Text
Imports iArt.Interfaces.generalTypes
Imports iArt.Interfaces.CommonFunctions
Imports iTunesLib

Public Module GenericAlbum

    ''' <summary>
    ''' Each AddArtworkToTrack call overwrites this with the picture path, so after the first call
    ''' it no longer holds this default.
    ''' </summary>
    Public TempFile As String = GetMyPath() & "iTunesCopy.jpg"
    Public Delegate Sub AddAlbumsType(ByVal Albums() As AlbumType)
    Public Delegate Sub StatusChangeType(ByVal Status As String)
    ''' <summary>
    ''' Receives artist, album, track name, a status message and whether the step passed; one album
    ''' can produce several calls.
    ''' </summary>
    Public Delegate Sub ResultCallBack(ByVal TrackArtist As String, ByVal TrackAlbum As String, ByVal TrackName As String, ByVal TrackStatus As String, ByVal TrackPass As Boolean)

    Private Function GetObjArray(ByVal Tracks As ListBox.ObjectCollection) As Object()

        ' VB array bounds are inclusive, so this holds Count + 1 slots and the last one stays
        ' Nothing: two tracks give a three-slot array. SaveInformation splits with
        ' RemoveEmptyEntries, which drops any empty piece at the end.
        Dim myobj(Tracks.Count) As Object

        For i As Integer = 0 To Tracks.Count - 1
            myobj(i) = Tracks(i)
        Next

        Return myobj

    End Function
    Public Sub WriteAlbumFile( _
        ByVal AlbumFile As String _
        , ByVal AlbumName As String _
        , ByVal Year As String _
        , ByVal Pic As String _
        , ByRef Tracks As ListBox.ObjectCollection)

        ' This is logged before the write is attempted; a failure goes to ErrorLog and is not
        ' raised to the caller.
        LogNow("File written : " & AlbumFile)

        Try
            UsesIncrease()
            Application.DoEvents()


            Dim TracksString As String = ""
            TracksString = Join(GetObjArray(Tracks), "||")

            System.IO.File.WriteAllText(AlbumFile, AlbumName & vbNewLine & Year & vbNewLine & Pic & vbNewLine & TracksString)
        Catch ex As Exception
            ErrorLog(ex)
        Finally
            Application.DoEvents()
        End Try

    End Sub
    Public Sub SaveInformation( _
        ByVal AlbumFile As String _
        , ByVal OriginalAlbum As String _
        , ByVal OriginalArtist As String _
        , ByVal SingleTrackName As String _
        , ByVal CB As ResultCallBack)

        LogNow("SaveInformation : " & AlbumFile)

        ' A breadcrumb of stage markers, appended as the method advances and logged with any
        ' exception, so the log shows which stage failed.
        Dim ErrorLine As String = ""

        Dim AlbumName As String
        Dim Year, AlbumPicLocation As String
        Dim Tracks() As String

        Dim AlbumLines() As String
        Dim mysearch As IITTrackCollection
        Dim atrack As IITTrack

        Try
            ' A missing cache file ends the method without calling CB, so the caller gets no
            ' status for it.
            If Not System.IO.File.Exists(AlbumFile) Then
                LogNow("Exiting SaveInformation, There was an error finding the album file, : " & AlbumFile)
                Exit Sub
            End If

            ErrorLine &= "1"

            AlbumLines = System.IO.File.ReadAllLines(AlbumFile)

            AlbumName = ""
            Year = ""
            AlbumPicLocation = ""

            ReDim Tracks(0)

            Try
                AlbumName = AlbumLines(0)

                ' Under Option Compare Text this sentinel matches in any letter case.
                If AlbumName = "SkipAlways" Then
                    CB(OriginalArtist, OriginalAlbum, SingleTrackName, "Skipped : chosen to always skip", False)
                    ErrorLine &= "2"
                    Exit Sub
                End If

                ' A file with fewer than three lines throws here. The catch below logs it and
                ' deletes the file, but processing continues with the fields read so far, and an
                ' empty picture name then leads to the "No album pic" report.
                Year = AlbumLines(1)
                AlbumPicLocation = AlbumLines(2)

                ErrorLine &= "3"

                If UBound(AlbumLines) >= 3 Then
                    Tracks = AlbumLines(3).Split(New String() {"||"}, StringSplitOptions.RemoveEmptyEntries)
                End If

                ErrorLine &= "4"

            Catch ex As Exception
                ErrorLine &= "8"
                ErrorLog("AlbumFileError : " & ex.ToString & vbNewLine & ErrorLine)
                Kill(AlbumFile)
            End Try

            ErrorLine &= "9"

            If OriginalAlbum = "" Then
                mysearch = CurrentPlaylist.Search(SingleTrackName, ITPlaylistSearchField.ITPlaylistSearchFieldSongNames)
            Else
                mysearch = CurrentPlaylist.Search(OriginalAlbum, ITPlaylistSearchField.ITPlaylistSearchFieldAlbums)
            End If

            ErrorLine &= "12"

            atrack = Nothing

            If Not mysearch Is Nothing Then

                For Each atrack In mysearch

                    Try
                        ' Tracks that are not file or CD tracks fail this cast; the outer catch
                        ' logs them and moves on to the next track.
                        Dim t As IITFileOrCDTrack = atrack

                        ErrorLine &= vbCrLf & "Track1"

                        Dim rArtist As String = ""
                        Dim rAlbum As String = ""
                        Dim rTrack As String = ""

                        Try
                            rAlbum = GetTrackAlbum(t)
                            rArtist = GetTrackArtist(t)
                            rTrack = t.Name
                        Catch ex As Exception
                        End Try

                        ' A track qualifies by having the same artist, ignoring case, or by being
                        ' a compilation while CompilationOff is False. It must then share the
                        ' album (when its album is set) or carry SingleTrackName as its name.
                        If StrComp(rArtist, OriginalArtist, CompareMethod.Text) = 0 Or (t.Compilation = True And My.Settings.CompilationOff = False) Then
                            ErrorLine &= "Track2"
                            If (Len(t.Album) <> 0 And StrComp(rAlbum, OriginalAlbum, CompareMethod.Text) = 0) Or (rTrack = SingleTrackName) Then

                                Try

                                    ErrorLine &= "Track3"
                                    ' "iArtAuto" in the album line marks a file with no usable
                                    ' name, so no track's album is overwritten with it. FixAlbum
                                    ' rewrites any matched album, while FixEmptyAlbum only fills a
                                    ' blank one.
                                    If My.Settings.FixAlbum = True And AlbumName <> "iArtAuto" Then
                                        ErrorLine &= "Track3.5"
                                        t.Album = AlbumName
                                    End If

                                    ErrorLine &= "Track4"
                                    If My.Settings.FixEmptyAlbum = True And Trim(rAlbum) = "" And AlbumName <> "iArtAuto" Then
                                        ErrorLine &= "Track4.5"
                                        t.Album = AlbumName
                                    End If

                                    ErrorLine &= "Track5"

                                    ' The year is filled only when the track has none. Because the
                                    ' property is passed ByRef, VB copies the parsed value back
                                    ' into t.Year, and an unparsable Year writes back 0.
                                    If Val(t.Year) = 0 Then
                                        Integer.TryParse(Year, t.Year)
                                    End If

                                    ErrorLine &= "Track5.5"

                                Catch ex As Exception

                                    LogNow("Error fixing album name :" & ex.ToString)
                                    ErrorLine &= "Error : " & ex.ToString

                                End Try


                            End If

                        End If


                    Catch ex As Exception
                        LogNow("Unable to cast tTrack -> aTrack : " & ex.ToString)
                    End Try

                Next

            Else
                LogNow("A little problem : mysearch is nothing")
            End If

            ErrorLine &= "13"

            ' From here, each failed picture check reports through CB and jumps past the artwork
            ' step; "NONE" and an empty line both mean no picture.
            If AlbumPicLocation = "NONE" Or AlbumPicLocation = "" Then
                CB(OriginalArtist, OriginalAlbum, SingleTrackName, "No album pic file for this album!", False)
                GoTo nextiTunes
            End If

            ' The picture name is stored relative to the cache file's own folder.
            AlbumPicLocation = System.IO.Path.GetDirectoryName(AlbumFile) & "\" & AlbumPicLocation

            If Not System.IO.File.Exists(AlbumPicLocation) Then
                ' A listed picture that is gone makes the cache file invalid, so the file is
                ' deleted. A picture under 2048 bytes, checked below, is reported but the file is
                ' kept.
                Kill(AlbumFile)
                CB(OriginalArtist, OriginalAlbum, SingleTrackName, "Cache Corrupt : Album file not found!", False)
                GoTo nextiTunes
            End If

            If FileLen(AlbumPicLocation) < 2048 Then
                CB(OriginalArtist, OriginalAlbum, SingleTrackName, "Album Pic Corrupt : Too small!", False)
                GoTo nextiTunes
            End If

            ErrorLine &= "searchatrack;"

            AddAlbumArt(mysearch, AlbumPicLocation, OriginalArtist, OriginalAlbum, SingleTrackName, ErrorLine, CB)

            ' This is sent after AddAlbumArt even when it has already reported per-track failures,
            ' or when the search returned nothing.
            CB(OriginalArtist, OriginalAlbum, SingleTrackName, "Success!", True)

nextiTunes:

            ErrorLine &= "14"

        Catch ex As Exception
            ErrorLog(ex.ToString & vbNewLine & ErrorLine)
        End Try

    End Sub
    ''' <summary>
    ''' Repeats the track-matching rule of SaveInformation, but reads the album straight from the
    ''' track and accepts any IITTrack.
    ''' </summary>
    Private Function CheckCorrectAlbum(ByVal aTrack As IITTrack, ByVal OriginalArtist As String, ByVal OriginalAlbum As String, ByVal SingleTrackName As String) As Boolean

        LogNow("CheckCorrectAlbum")

        If StrComp(GetTrackArtist(aTrack), OriginalArtist, CompareMethod.Text) = 0 Or (aTrack.Compilation = True And My.Settings.CompilationOff = False) Then
            If (Len(aTrack.Album) > 0 And StrComp(aTrack.Album, OriginalAlbum, CompareMethod.Text) = 0) Or aTrack.Name = SingleTrackName Then
                Return True
            End If
        End If

        Return False

    End Function
    Private Sub AddArtworkToTrack( _
        ByVal aTrack As IITTrack _
        , ByVal SingleTrackName As String _
        , ByVal AlbumPicFile As String _
        , ByVal CB As ResultCallBack)

        LogNow("AddArtworkToTrack")

        Try

            ' Existing artwork is kept unless AlbumReplace is set.
            If aTrack.Artwork.Count > 0 And Not My.Settings.AlbumReplace Then Exit Sub

            If My.Settings.AlbumReplace Then

                ' Artwork is 1-based, so deleting item 1 until the count reaches 0 removes every
                ' picture; one failed delete reports and abandons this track.
                Do While aTrack.Artwork.Count <> 0

                    Try
                        LogNow("Deleting Existing Artwork")
                        aTrack.Artwork(1).Delete()
                    Catch ex1 As Exception
                        CB(GetTrackArtist(aTrack), aTrack.Album, SingleTrackName, "Track Error, cannot delete art! Read only?", False)
                        Exit Sub
                    End Try

                Loop

            End If

            TempFile = AlbumPicFile

            ' AddFolder also copies the picture as folder.jpg next to the track's file, never
            ' replacing an existing one. A failure here is only logged, and the artwork is still
            ' added.
            If My.Settings.AddFolder = True Then
                Dim mylocation, myfile As String
                Try

                    mylocation = DirectCast(aTrack, IITFileOrCDTrack).Location
                    myfile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(mylocation), "folder.jpg")

                    If Not System.IO.File.Exists(myfile) Then
                        FileCopy(TempFile, myfile)
                    End If

                Catch ex2 As Exception
                    LogNow("Couldn't get track location : " & ex2.ToString)
                End Try
            End If

            Try
                aTrack.AddArtworkFromFile(TempFile)
            Catch ex2 As Exception
                LogNow("Error adding to atrack  " & _
                       GetTrackArtist(aTrack) & ";" & _
                       GetTrackAlbum(aTrack) & ";" & _
                       AlbumPicFile)

                LogNow("Error at SaveInformation : " & ex2.ToString)
                CB(GetTrackArtist(aTrack), aTrack.Album, SingleTrackName, "Cannot add art! Read only or WAV?", False)
                Exit Sub
            End Try

        Catch ex As Exception
            ErrorLog(ex)
            CB(GetTrackArtist(aTrack), aTrack.Album, SingleTrackName, "Read only or WAV? Unknown Error", False)

        End Try

    End Sub
    Private Sub AddAlbumArt( _
        ByVal MySearch As IITTrackCollection _
        , ByVal AlbumPicFile As String _
        , ByVal OriginalArtist As String _
        , ByVal OriginalAlbum As String _
        , ByVal SingleTrackName As String _
        , ByRef ErrorLine As String _
        , ByVal CB As ResultCallBack)

        LogNow("AddAlbumArt")

        If MySearch Is Nothing Then Exit Sub

        Dim atrack As IITTrack

        ' ErrorLine is ByRef, so one "nextatrack;" per result, matched or not, lands in the
        ' caller's breadcrumb.
        For Each atrack In MySearch

            If CheckCorrectAlbum(atrack, OriginalArtist, OriginalAlbum, SingleTrackName) Then

                AddArtworkToTrack(atrack, SingleTrackName, AlbumPicFile, CB)

            End If
            ErrorLine &= "nextatrack;"
        Next

    End Sub
    Private Function CheckAlbum(ByRef TheAlbum As AlbumType) As Boolean

        ' An album counts as usable when any one of its three image fields is non-empty.
        If TheAlbum.ImageSmall <> "" Or _
               TheAlbum.ImageMed <> "" Or _
               TheAlbum.Image <> "" Then
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' Picks one result in up to three stages, each taking effect only while nothing has been
    ''' found. The stages are an exact name with images, preferring the smaller Year; name
    ''' containment either way; then any album listing Title as a track, again with the smaller
    ''' Year. Returns Nothing when no stage succeeds or an exception occurs.
    ''' </summary>
    Public Function ChooseAlbum(ByVal Album As String, ByVal Title As String, ByRef resAlbums As ListBox.ObjectCollection) As AlbumType

        LogNow("ChooseAlbum")

        Dim FoundAlbum As New AlbumType

        Try

            If Album <> "" Then
                For Each res As AlbumType In resAlbums
                    ' An entry with an empty name ends the first two scans, so later entries are
                    ' seen only by the track-title stage.
                    If res.Name = "" Then Exit For
                    If StrComp(res.Name, Album, CompareMethod.Text) = 0 And CheckAlbum(res) Then
                        If FoundAlbum.Name = "" OrElse FoundAlbum.Year > res.Year Then
                            FoundAlbum = res
                        End If
                    End If
                Next

                ' Exit Try jumps past both the containment stage and the track-title stage, so
                ' with ExactAlbum no fallback happens.
                If My.Settings.ExactAlbum Then Exit Try

                ' HACK remove for high accuracy
                For Each res As AlbumType In resAlbums
                    If res.Name = "" Then Exit For
                    ' Containment works both ways and takes the first hit, without the image
                    ' check: "Abbey Road (Remastered)" picks a result named "Abbey Road".
                    If Album.ToLower.Contains(res.Name.ToLower) Or res.Name.ToLower.Contains(Album.ToLower) Then
                        If FoundAlbum.Name = "" Then
                            FoundAlbum = res
                        End If
                    End If
                Next

            End If
            If FoundAlbum.Name = "" Then
                For Each res As AlbumType In resAlbums

                    For Each Track As String In res.Tracks

                        If Track.Equals(Title, StringComparison.CurrentCultureIgnoreCase) Then

                            If FoundAlbum.Name = "" OrElse FoundAlbum.Year > res.Year Then
                                FoundAlbum = res
                            End If

                        End If

                    Next

                Next
            End If

        Catch ex As Exception

            FoundAlbum = Nothing

        End Try

        If FoundAlbum.Name = "" Then
            FoundAlbum = Nothing
        End If

        Return FoundAlbum

    End Function

End Module
