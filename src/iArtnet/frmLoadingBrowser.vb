''' <summary>
''' Forces the form to open maximized and re-centres the loading label in the client area on every
''' resize. Convert.ToInt32 rounds halves to even, so a client width of 801 with a label width of
''' 100 gives 350.5, which rounds to 350.
''' </summary>
Public Class frmLoadingBrowser
    Private Gifs(2) As Image
    Private Sub frmLoadingBrowser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (WindowState <> FormWindowState.Maximized) Then
            WindowState = System.Windows.Forms.FormWindowState.Maximized
        End If
    End Sub

    Private Sub frmLoadingBrowser_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        lblLoading.Left = Convert.ToInt32((ClientSize.Width / 2) - (lblLoading.Width / 2))
        lblLoading.Top = Convert.ToInt32((ClientSize.Height / 2) - (lblLoading.Height / 2))


    End Sub
End Class
