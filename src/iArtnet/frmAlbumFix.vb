' Renames an album across tracks, comparing text without regard to case. ChangeAlbum searches the
' current playlist, lists the matching tracks as checked items and shows the dialog, and
' btnChange_Click renames the tracks still checked. Both share ResultSch, CurAlbum and TrackRef,
' so ChangeAlbum must run first.
Option Compare Text
Option Explicit On 
Option Strict On

Public Class frmAlbumFix

    Dim ResultSch As iTunesLib.IITTrackCollection
    Dim CurAlbum As String
    Dim NAlbum As String
    Dim TrackRef As New Collection

    Private Sub frmAlbumFix_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Sub ChangeAlbum(ByVal CurrentAlbum As String, ByVal NewAlbum As String)
        CurAlbum = CurrentAlbum
        NAlbum = NewAlbum

        ' With an empty current name, no search runs and only the current track is renamed.
        If CurrentAlbum <> "" Then
            ResultSch = CurrentPlaylist.Search(CurrentAlbum, iTunesLib.ITPlaylistSearchField.ITPlaylistSearchFieldAlbums)
        Else
            ResultSch = Nothing
        End If

        If ResultSch Is Nothing Then
            'No song qualifies
            Try
                CurrentTrack.Album = NewAlbum
            Catch ex As Exception
                ErrorLog("Could not change the album name" & vbCrLf & ex.ToString)
            End Try
        Else
            Try
                Dim k As Integer
                For k = 1 To ResultSch.Count
                    ' Only search hits whose album equals the old name, ignoring case, are listed.
                    If String.Compare(ResultSch.Item(k).Album, CurrentAlbum, True) = 0 Then
                        AllTracks.Items.Add(ResultSch.Item(k).Name)
                        ' TrackRef stores each listed track's search index in list order.
                        TrackRef.Add(k)
                        AllTracks.SetItemChecked(AllTracks.Items.Count - 1, True)
                    End If
                Next
            Catch ex As Exception
                ErrorLog(ex)
            End Try
            txtOld.Text = CurrentAlbum
            txtNew.Text = NewAlbum
            ShowDialog()
        End If
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        Dim i As Integer
        Dim j As Integer
        For i = 0 To AllTracks.Items.Count - 1
            ' List index i maps to TrackRef item i + 1, because Collection is 1-based.
            j = CType(TrackRef.Item(i + 1), Integer)

            ' Tracks whose album no longer matches the old name are skipped.
            If String.Compare(ResultSch.Item(j).Album, CurAlbum, True) = 0 Then
                If AllTracks.GetItemChecked(i) Then
                    ResultSch.Item(j).Album = txtNew.Text
                End If
            End If
        Next

        Close()
        Dispose()
    End Sub
End Class
