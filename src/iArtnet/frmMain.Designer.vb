<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lstAlbums As System.Windows.Forms.ListBox
    Friend WithEvents lstTracks As System.Windows.Forms.ListBox
    Friend WithEvents picArt As System.Windows.Forms.PictureBox
    Friend WithEvents lblArt As System.Windows.Forms.Label
    Friend WithEvents btnFixAlbum As System.Windows.Forms.Button
    Friend WithEvents btnUpdates As System.Windows.Forms.Button
    Friend WithEvents cmbArtPlugins As System.Windows.Forms.ComboBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents btnOptions As System.Windows.Forms.Button
    Friend WithEvents lstResults As System.Windows.Forms.ListBox
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents cmbLyricsPlugins As System.Windows.Forms.ComboBox
    Friend WithEvents btnLyrics As System.Windows.Forms.Button
    Friend WithEvents btnAbout As System.Windows.Forms.Button
    Friend WithEvents txtLyrics As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstAlbums = New System.Windows.Forms.ListBox()
        Me.lstTracks = New System.Windows.Forms.ListBox()
        Me.picArt = New System.Windows.Forms.PictureBox()
        Me.lblArt = New System.Windows.Forms.Label()
        Me.btnFixAlbum = New System.Windows.Forms.Button()
        Me.btnUpdates = New System.Windows.Forms.Button()
        Me.cmbArtPlugins = New System.Windows.Forms.ComboBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btnOptions = New System.Windows.Forms.Button()
        Me.lstResults = New System.Windows.Forms.ListBox()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.cmbLyricsPlugins = New System.Windows.Forms.ComboBox()
        Me.btnLyrics = New System.Windows.Forms.Button()
        Me.btnAbout = New System.Windows.Forms.Button()
        Me.txtLyrics = New System.Windows.Forms.TextBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lstAlbums
        '
        Me.lstAlbums.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstAlbums.IntegralHeight = False
        Me.lstAlbums.Location = New System.Drawing.Point(8, 8)
        Me.lstAlbums.Name = "lstAlbums"
        Me.lstAlbums.Size = New System.Drawing.Size(260, 580)
        Me.lstAlbums.TabIndex = 0
        '
        'lstTracks
        '
        Me.lstTracks.IntegralHeight = False
        Me.lstTracks.Location = New System.Drawing.Point(276, 8)
        Me.lstTracks.Name = "lstTracks"
        Me.lstTracks.Size = New System.Drawing.Size(260, 240)
        Me.lstTracks.TabIndex = 1
        '
        'picArt
        '
        Me.picArt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picArt.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picArt.Location = New System.Drawing.Point(276, 256)
        Me.picArt.Name = "picArt"
        Me.picArt.Size = New System.Drawing.Size(200, 200)
        Me.picArt.TabIndex = 2
        '
        'lblArt
        '
        Me.lblArt.Location = New System.Drawing.Point(276, 460)
        Me.lblArt.Name = "lblArt"
        Me.lblArt.Size = New System.Drawing.Size(200, 20)
        Me.lblArt.TabIndex = 3
        '
        'btnFixAlbum
        '
        Me.btnFixAlbum.Text = "Fix Album"
        Me.btnFixAlbum.Location = New System.Drawing.Point(276, 484)
        Me.btnFixAlbum.Name = "btnFixAlbum"
        Me.btnFixAlbum.Size = New System.Drawing.Size(200, 24)
        Me.btnFixAlbum.TabIndex = 4
        '
        'btnUpdates
        '
        Me.btnUpdates.Text = "Check for Updates"
        Me.btnUpdates.Location = New System.Drawing.Point(276, 516)
        Me.btnUpdates.Name = "btnUpdates"
        Me.btnUpdates.Size = New System.Drawing.Size(200, 24)
        Me.btnUpdates.TabIndex = 5
        '
        'cmbArtPlugins
        '
        Me.cmbArtPlugins.DisplayMember = "Name"
        Me.cmbArtPlugins.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbArtPlugins.Location = New System.Drawing.Point(544, 8)
        Me.cmbArtPlugins.Name = "cmbArtPlugins"
        Me.cmbArtPlugins.Size = New System.Drawing.Size(200, 24)
        Me.cmbArtPlugins.TabIndex = 6
        '
        'btnSearch
        '
        Me.btnSearch.Text = "Search"
        Me.btnSearch.Location = New System.Drawing.Point(752, 8)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(100, 24)
        Me.btnSearch.TabIndex = 7
        '
        'btnOptions
        '
        Me.btnOptions.Text = "Options"
        Me.btnOptions.Location = New System.Drawing.Point(860, 8)
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.Size = New System.Drawing.Size(100, 24)
        Me.btnOptions.TabIndex = 8
        '
        'lstResults
        '
        Me.lstResults.IntegralHeight = False
        Me.lstResults.Location = New System.Drawing.Point(544, 40)
        Me.lstResults.Name = "lstResults"
        Me.lstResults.Size = New System.Drawing.Size(416, 150)
        Me.lstResults.TabIndex = 9
        '
        'btnApply
        '
        Me.btnApply.Text = "Apply"
        Me.btnApply.Location = New System.Drawing.Point(544, 196)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(416, 24)
        Me.btnApply.TabIndex = 10
        '
        'lstLog
        '
        Me.lstLog.IntegralHeight = False
        Me.lstLog.Location = New System.Drawing.Point(544, 226)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(416, 110)
        Me.lstLog.TabIndex = 11
        '
        'cmbLyricsPlugins
        '
        Me.cmbLyricsPlugins.DisplayMember = "Name"
        Me.cmbLyricsPlugins.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLyricsPlugins.Location = New System.Drawing.Point(544, 344)
        Me.cmbLyricsPlugins.Name = "cmbLyricsPlugins"
        Me.cmbLyricsPlugins.Size = New System.Drawing.Size(200, 24)
        Me.cmbLyricsPlugins.TabIndex = 12
        '
        'btnLyrics
        '
        Me.btnLyrics.Text = "Lyrics"
        Me.btnLyrics.Location = New System.Drawing.Point(752, 344)
        Me.btnLyrics.Name = "btnLyrics"
        Me.btnLyrics.Size = New System.Drawing.Size(100, 24)
        Me.btnLyrics.TabIndex = 13
        '
        'btnAbout
        '
        Me.btnAbout.Text = "About"
        Me.btnAbout.Location = New System.Drawing.Point(860, 344)
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.Size = New System.Drawing.Size(100, 24)
        Me.btnAbout.TabIndex = 14
        '
        'txtLyrics
        '
        Me.txtLyrics.Multiline = True
        Me.txtLyrics.ReadOnly = True
        Me.txtLyrics.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLyrics.Location = New System.Drawing.Point(544, 376)
        Me.txtLyrics.Name = "txtLyrics"
        Me.txtLyrics.Size = New System.Drawing.Size(416, 212)
        Me.txtLyrics.TabIndex = 15
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblStatus.Location = New System.Drawing.Point(0, 596)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(968, 20)
        Me.lblStatus.TabIndex = 16
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(968, 616)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.txtLyrics)
        Me.Controls.Add(Me.btnAbout)
        Me.Controls.Add(Me.btnLyrics)
        Me.Controls.Add(Me.cmbLyricsPlugins)
        Me.Controls.Add(Me.lstLog)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.lstResults)
        Me.Controls.Add(Me.btnOptions)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.cmbArtPlugins)
        Me.Controls.Add(Me.btnUpdates)
        Me.Controls.Add(Me.btnFixAlbum)
        Me.Controls.Add(Me.lblArt)
        Me.Controls.Add(Me.picArt)
        Me.Controls.Add(Me.lstTracks)
        Me.Controls.Add(Me.lstAlbums)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "iArt"
        Me.ResumeLayout(False)

    End Sub

End Class
