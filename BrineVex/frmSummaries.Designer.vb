Partial Public Class frmSummaries
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuProperties As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmdAgendaNext As System.Windows.Forms.Button
    Friend WithEvents cmdAgendaPrev As System.Windows.Forms.Button

    Private WithEvents dpAgendaDate As DateTimePickerControl.DateTimePicker
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents lstJobs As System.Windows.Forms.ListView

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSummaries))
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.mnuProperties = New System.Windows.Forms.MenuItem
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.cmdAgendaNext = New System.Windows.Forms.Button
        Me.cmdAgendaPrev = New System.Windows.Forms.Button
        Me.lblTotal = New System.Windows.Forms.Label
        Me.lblHelp = New System.Windows.Forms.Label
        Me.lstJobs = New System.Windows.Forms.ListView
        Me.ContextMenu1.MenuItems.Add(Me.mnuProperties)
        Me.mnuProperties.Text = "Properties"
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.cmdAgendaNext.Text = "Next >"
        Me.cmdAgendaPrev.Text = "< Prev"
        Me.lblHelp.Font = smFont
        Me.lblHelp.Text = "Tap and hold the selected task and choose properties to edit any job"
        Me.lblTotal.Font = smFont
        Me.lstJobs.ContextMenu = ContextMenu1
        Me.lstJobs.FullRowSelect = True
        Me.lstJobs.Location = New System.Drawing.Point(4, 28)
        Me.lstJobs.Size = New System.Drawing.Size(232, 172)
        Me.lstJobs.SmallImageList = ImageList1
        Me.lstJobs.View = System.Windows.Forms.View.Details
        Me.lstJobs.FullRowSelect = True
        Me.lstJobs.Font = smFont
        Me.dpAgendaDate = New DateTimePickerControl.DateTimePicker
        '
        'dpAgendaDate
        '
        Me.dpAgendaDate.BackColor = System.Drawing.SystemColors.Window
        Me.dpAgendaDate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.dpAgendaDate.Format = DateTimePickerControl.DateTimePickerFormat.Short
        Me.dpAgendaDate.Font = New System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Regular)
        Me.dpAgendaDate.Value = Date.Today
        Me.dpAgendaDate.Font = smFont
        '
        'frmSummaries
        '
        Me.Controls.Add(Me.cmdAgendaNext)
        Me.Controls.Add(Me.cmdAgendaPrev)
        Me.Controls.Add(Me.lblHelp)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.lstJobs)
        Me.Controls.Add(Me.dpAgendaDate)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Agenda"
        Me.ClientSize = New System.Drawing.Size(240, 268)
    End Sub

End Class
