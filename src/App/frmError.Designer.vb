<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmError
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
    Friend WithEvents txtError As System.Windows.Forms.TextBox
    Friend WithEvents lnkGalranix As System.Windows.Forms.LinkLabel
    Friend WithEvents TmrAutoClose As System.Windows.Forms.Timer
    Friend WithEvents Button1 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.txtError = New System.Windows.Forms.TextBox
        Me.lnkGalranix = New System.Windows.Forms.LinkLabel
        Me.TmrAutoClose = New System.Windows.Forms.Timer(Me.components)
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'txtError
        '
        Me.txtError.AcceptsReturn = True
        Me.txtError.AutoSize = False
        Me.txtError.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtError.Location = New System.Drawing.Point(8, 8)
        Me.txtError.Multiline = True
        Me.txtError.Name = "txtError"
        Me.txtError.ReadOnly = True
        Me.txtError.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtError.Size = New System.Drawing.Size(488, 176)
        Me.txtError.TabIndex = 1
        Me.txtError.Text = ""
        '
        'lnkGalranix
        '
        Me.lnkGalranix.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkGalranix.Location = New System.Drawing.Point(8, 192)
        Me.lnkGalranix.Name = "lnkGalranix"
        Me.lnkGalranix.Size = New System.Drawing.Size(480, 16)
        Me.lnkGalranix.TabIndex = 18
        Me.lnkGalranix.TabStop = True
        Me.lnkGalranix.Text = "If you cannot resolve the error, please email Jordan Reyes"
        '
        'TmrAutoClose
        '
        Me.TmrAutoClose.Enabled = True
        Me.TmrAutoClose.Interval = 1000
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.DarkSeaGreen
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.Location = New System.Drawing.Point(8, 216)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(488, 24)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Close Error Window"
        '
        'frmError
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 16)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(224, Byte), CType(224, Byte), CType(224, Byte))
        Me.CancelButton = Me.Button1
        Me.ClientSize = New System.Drawing.Size(506, 247)
        Me.Controls.Add(Me.lnkGalranix)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtError)
        Me.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmError"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Amazon Error Manager [Will Auto Close in 10 seconds]"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
