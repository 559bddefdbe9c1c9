' Shows the plugin's four image-size options in a dialog and writes them back. On Load, each
' control is filled from GenOptions, using a default whenever a key has no stored value. While
' editing, the Validating handlers clamp the three numeric boxes into range. Save writes all four
' values and closes the form, while Cancel closes it without writing anything.
Imports Interfaces

Partial Public Class frmOptions

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub txtSquareVal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSquareVal.TextChanged

    End Sub

    Private Sub txtSquareVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSquareVal.Validated

    End Sub

    ''' <summary>
    ''' Val reads only a leading number, so "150" becomes "100", while text such as "abc" gives 0
    ''' and is left as typed.
    ''' </summary>
    Private Sub txtSquareVal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSquareVal.Validating

        ''Validation Check''

        If Val(txtSquareVal.Text) > 100 Then
            txtSquareVal.Text = "100"
        ElseIf Val(txtSquareVal.Text) < 0 Then
            txtSquareVal.Text = "0"
        Else ''Do nothing''
        End If

    End Sub

    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click


        '' Save the Options ''

        GenOptions.SaveOption("SquareOnly", chkSquareArt.Checked.ToString())
        ' The box text is stored as typed, so any non-numeric text the clamping let through is
        ' saved unchanged.
        GenOptions.SaveOption("SquareValue", txtSquareVal.Text)
        GenOptions.SaveOption("MinWidth", txtMinWidth.Text)
        GenOptions.SaveOption("MinHeight", txtMinHeight.Text)
        Me.Close()

    End Sub

    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is stored through Boolean.ToString, so it reads back as "True" or "False";
        ' other stored text would make CBool throw.
        chkSquareArt.Checked = CBool(GenOptions.GetOption("SquareOnly", "True"))
        txtSquareVal.Text = GenOptions.GetOption("SquareValue", "90")
        txtMinWidth.Text = GenOptions.GetOption("MinWidth", "100")
        txtMinHeight.Text = GenOptions.GetOption("MinHeight", "100")
    End Sub

    ''' <summary>
    ''' This keeps the value within 0 to 1000, so "-5" becomes "0" and "2000" becomes "1000".
    ''' </summary>
    Private Sub txtMinHeight_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMinHeight.Validating
        If Val(txtMinHeight.Text) < 0 Then
            txtMinHeight.Text = "0"
        ElseIf Val(txtMinHeight.Text) > 1000 Then
            txtMinHeight.Text = "1000"
        Else
            ''do nothing''
        End If
    End Sub

    Private Sub txtMinWidth_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMinWidth.Validating
        If Val(txtMinWidth.Text) < 0 Then
            txtMinWidth.Text = "0"
        ElseIf Val(txtMinWidth.Text) > 1000 Then
            txtMinWidth.Text = "1000"
        Else
            ''do nothing''
        End If
    End Sub

    ''' <summary>
    ''' Closing here discards all edits, because Save is the only handler that writes options.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
