Imports System.Windows
Imports System.Windows.Controls

Public Partial Class SingleArt : Inherits UserControl
    Public Shared ReadOnly AlbumNameProperty As DependencyProperty = DependencyProperty.Register("AlbumName", GetType(String), GetType(SingleArt))
    Private _albumName As String

    Public Property AlbumName As String
        Get
            Return GetValue(AlbumNameProperty)
        End Get
        Set(ByVal value As String)
            SetValue(AlbumNameProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Setting Height raises SizeChanged again with WidthChanged false, so this does not loop.
    ''' </summary>
    Private Sub imgAlbum_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles imgAlbum.SizeChanged
        If e.WidthChanged Then
            ' The width as laid out; Width itself is not a number when the layout sizes the image.
            imgAlbum.Height = e.NewSize.Width
            ' Keeps the caption no wider than the image.
            lblAlbumText.MaxWidth = e.NewSize.Width
        End If
    End Sub
End Class
