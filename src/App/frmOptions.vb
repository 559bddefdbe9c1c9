''' <summary>
''' Lets the user choose a regional site extension and a large-art flag, and stores both through
''' GenOptions. On load it reads the saved values, fills AllInfo with display and extension pairs,
''' lists them in cmbAmazon and selects the saved one. On save the selected combo index indexes back
''' into AllInfo, so the combo order must match the array order.
''' </summary>
Public Class frmOptions
    Inherits System.Windows.Forms.Form

    Structure ExtInfo
        Dim Info As String
        Dim Ext As String
    End Structure

    ''' <summary>
    ''' Slots 0 to 6, of which only 0 to 5 are filled, leaving slot 6 to end the load loop.
    ''' </summary>
    Dim AllInfo(6) As ExtInfo

    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        ' Falls back to "com" when nothing is selected.
        Dim Ext As String = "com"
        If cmbAmazon.SelectedIndex >= 0 Then
            Ext = AllInfo(cmbAmazon.SelectedIndex).Ext
        End If
        GenOptions.SaveOption("CurExt", Ext)
        GenOptions.SaveOption("LargeArt", chkLargeArt.Checked.ToString)
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Ext As String = GenOptions.GetOption("CurExt", "com")
        chkLargeArt.Checked = CBool(GenOptions.GetOption("LargeArt", "False"))

        AllInfo(0).Info = ".com - US"
        AllInfo(0).Ext = "com"

        AllInfo(1).Info = ".co.uk - UK"
        AllInfo(1).Ext = "co.uk"

        AllInfo(2).Info = ".de - Germany"
        AllInfo(2).Ext = "de"

        AllInfo(3).Info = ".co.jp - Japan"
        AllInfo(3).Ext = "co.jp"

        AllInfo(4).Info = ".fr - France"
        AllInfo(4).Ext = "fr"

        AllInfo(5).Info = ".ca - Canada"
        AllInfo(5).Ext = "ca"

        Dim I As Integer
        ' Stops at the first slot whose Ext was never set, which is slot 6, so six items are
        ' added.
        Do Until AllInfo(I).Ext = ""

            cmbAmazon.Items.Add(AllInfo(I).Info)
            If AllInfo(I).Ext = Ext Then
                cmbAmazon.SelectedIndex = I
            End If
            I += 1
        Loop

    End Sub
End Class
