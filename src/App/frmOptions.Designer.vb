<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmOptions
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtnSave As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cmbAmazon As System.Windows.Forms.ComboBox
    Friend WithEvents chkLargeArt As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbAmazon = New System.Windows.Forms.ComboBox
        Me.BtnSave = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.chkLargeArt = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(296, 72)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Amazon allows you to choose certain local versions. You may choose which local ve" & _
        "rsion you would like to use:"
        '
        'cmbAmazon
        '
        Me.cmbAmazon.Location = New System.Drawing.Point(8, 80)
        Me.cmbAmazon.Name = "cmbAmazon"
        Me.cmbAmazon.Size = New System.Drawing.Size(280, 24)
        Me.cmbAmazon.TabIndex = 1
        Me.cmbAmazon.Text = "Ext"
        '
        'BtnSave
        '
        Me.BtnSave.BackColor = System.Drawing.Color.Gray
        Me.BtnSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnSave.Location = New System.Drawing.Point(152, 144)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(136, 24)
        Me.BtnSave.TabIndex = 2
        Me.BtnSave.Text = "&Save Options"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.RosyBrown
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(8, 144)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(136, 24)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "&Cancel"
        '
        'chkLargeArt
        '
        Me.chkLargeArt.Location = New System.Drawing.Point(8, 112)
        Me.chkLargeArt.Name = "chkLargeArt"
        Me.chkLargeArt.Size = New System.Drawing.Size(272, 24)
        Me.chkLargeArt.TabIndex = 4
        Me.chkLargeArt.Text = "Choose Large Art Only"
        '
        'frmOptions
        '
        Me.AcceptButton = Me.BtnSave
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 16)
        Me.CancelButton = Me.Button1
        Me.ClientSize = New System.Drawing.Size(298, 175)
        Me.Controls.Add(Me.chkLargeArt)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.BtnSave)
        Me.Controls.Add(Me.cmbAmazon)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Amazon Plugin Options Dialog"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
