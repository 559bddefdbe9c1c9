''' <summary>
''' Shows an error message in a modal dialog that closes itself after ten timer ticks unless the
''' user interacts with the message. InBox and InBoxError both put the text into txtError, enable
''' TmrAutoClose and then call ShowDialog, so the caller waits until the form closes. Each tick
''' counts down in the title bar, and at ten it runs the same close path as Button1. Clicking or
''' pressing a mouse button in txtError calls DisableClose, which stops the timer and resets the
''' title so the message stays open.
''' </summary>
Public Class frmError
    Inherits System.Windows.Forms.Form

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub frmError_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' The Finally block starts the timer and shows the dialog even if setting the text throws.
    ''' </summary>
    Sub InBox(ByVal TError As String)
        Try
            Me.txtError.Text = TError

        Catch ex As Exception

        Finally
            TmrAutoClose.Enabled = True
            Me.ShowDialog()
        End Try
    End Sub
    Sub InBoxError(ByVal NewError As String, ByVal ParamType As Integer)
        Me.txtError.Text = NewError
        Me.TmrAutoClose.Enabled = True
        Me.ShowDialog()
    End Sub
    Private Sub lnkGalranix_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkGalranix.LinkClicked
        Process.Start("mailto:developer@mail.example")
    End Sub
    Private Sub TmrAutoClose_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrAutoClose.Tick
        ' Static keeps the count between ticks, so after the third tick the title reads 7 seconds.
        Static Ticks As Integer
        Ticks += 1
        Me.Text = "iArt Amazon Error Manager [Will Auto Close in " & (10 - Ticks) & " seconds]"
        If Ticks >= 10 Then
            ' Reuses the button handler so the automatic and manual closes share one path.
            Button1_Click(sender, e)
        End If
    End Sub

    Private Sub txtError_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtError.TextChanged

    End Sub

    Private Sub txtError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtError.Click
        Me.DisableClose()
    End Sub

    Private Sub txtCurSong_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub txtCurSong_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.DisableClose()
    End Sub

    Private Sub txtError_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtError.MouseDown
        Me.DisableClose()
    End Sub
    Private Sub DisableClose()
        Me.TmrAutoClose.Enabled = False
        Me.Text = "iArt Error Manager"

    End Sub
End Class
