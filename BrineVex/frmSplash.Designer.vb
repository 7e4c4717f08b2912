Partial Class frmSplash
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblVersionInfo As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblCopyright As System.Windows.Forms.Label

#End Region

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSplash))
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblVersionInfo = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        '
        'lblVersionInfo
        '
        Me.lblVersionInfo.Size = New System.Drawing.Size(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - 16, 32)
        Me.lblVersionInfo.Location = New System.Drawing.Point(8, 8)
        Me.lblVersionInfo.Text = "BriveNor version XXX by LormeVan"
        Me.lblVersionInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.Size = New System.Drawing.Size(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - 32, 16)
        Me.Label1.Location = New System.Drawing.Point(16, 40)
        Me.Label1.Text = "http://www.lormevan.example"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Size = New System.Drawing.Size(208, 72)
        Me.PictureBox1.Location = New System.Drawing.Point((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width / 2) - (PictureBox1.Width / 2), 64)
        '
        'frmSplash
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Dim strLabelTop As String
        If Screen.PrimaryScreen.WorkingArea.Height > Screen.PrimaryScreen.WorkingArea.Width Then
            strLabelTop = 192
        Else
            strLabelTop = 136
        End If
        Me.lblStatus.Location = New System.Drawing.Point(32, CType(strLabelTop, Integer))
        Me.lblStatus.Size = New System.Drawing.Size(Screen.PrimaryScreen.WorkingArea.Width - 64, 16)
        Me.lblStatus.Text = "Loading..."
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        If Screen.PrimaryScreen.WorkingArea.Height > Screen.PrimaryScreen.WorkingArea.Width Then
            strLabelTop = 216
        Else
            strLabelTop = 160
        End If
        Me.ProgressBar1.Location = New System.Drawing.Point(24, CType(strLabelTop, Integer))
        Me.ProgressBar1.Maximum = 12
        Me.ProgressBar1.Size = New System.Drawing.Size(Screen.PrimaryScreen.WorkingArea.Width - 48, 8)

        If Screen.PrimaryScreen.WorkingArea.Height > Screen.PrimaryScreen.WorkingArea.Width Then
            strLabelTop = 232
        Else
            strLabelTop = 176
        End If
        Me.lblCopyright.Size = New System.Drawing.Size(224, 32)
        Me.lblCopyright.Location = New System.Drawing.Point((Screen.PrimaryScreen.WorkingArea.Width / 2) - (lblCopyright.Width / 2), CType(strLabelTop, Integer))
        Me.lblCopyright.Text = "BriveNor © 2003-2005 LormeVan Limited, all rights reserved"
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.TopCenter

        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblVersionInfo)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblStatus)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Starting BriveNor..."

    End Sub

End Class
