' Fills lstSecondary with 100 sample playlist names, numbered 1 to 100, on load.
Public Partial Class LeftLists

    Private Sub LeftLists_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        For j As Integer = 1 To 100

            lstSecondary.Items.Add("Sample Playlist " & j)
        Next
    End Sub

End Class
