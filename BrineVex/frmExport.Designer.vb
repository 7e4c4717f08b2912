Imports BriveNor.BriveNorData
Partial Class frmExport
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents m_StartPicker As BrineVex.DateTimePickerControl.DateTimePicker
    Friend WithEvents m_EndPicker As BrineVex.DateTimePickerControl.DateTimePicker
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents cmbTaskList As System.Windows.Forms.ComboBox
    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents lblProjectDropdown As System.Windows.Forms.Label
    Friend WithEvents lblTotalDuration As System.Windows.Forms.Label
    Friend WithEvents lblclientdropdown As System.Windows.Forms.Label
    Friend WithEvents cmbClientList As System.Windows.Forms.ComboBox
    Friend WithEvents lsvJobReport As System.Windows.Forms.ListView
    Friend WithEvents cmdGetJobs As System.Windows.Forms.Button
    Friend WithEvents cmbProjectList As System.Windows.Forms.ComboBox
    Friend WithEvents lblDateRange As System.Windows.Forms.Label
    Friend WithEvents lblTaskDropDown As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmExport))
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.cmbTaskList = New System.Windows.Forms.ComboBox
        Me.cmdExport = New System.Windows.Forms.Button
        Me.lblProjectDropdown = New System.Windows.Forms.Label
        Me.lblTotalDuration = New System.Windows.Forms.Label
        Me.lblclientdropdown = New System.Windows.Forms.Label
        Me.cmbClientList = New System.Windows.Forms.ComboBox
        Me.lsvJobReport = New System.Windows.Forms.ListView
        Me.cmdGetJobs = New System.Windows.Forms.Button
        Me.cmbProjectList = New System.Windows.Forms.ComboBox
        Me.lblDateRange = New System.Windows.Forms.Label
        Me.lblTaskDropDown = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.m_EndPicker = New BrineVex.DateTimePickerControl.DateTimePicker
        Me.m_StartPicker = New BrineVex.DateTimePickerControl.DateTimePicker
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MenuItem1.Text = ""
        Me.SaveFileDialog1.FileName = "BriveNor_Export"
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.cmbTaskList.Enabled = False
        Me.cmdExport.Text = "Export"
        Me.lblProjectDropdown.Text = "Project Filter"
        Me.lblTotalDuration.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblclientdropdown.Text = "Client Filter"
        Me.cmbClientList.Items.Add("")
        Me.lsvJobReport.SmallImageList = Me.ImageList1
        Me.lsvJobReport.View = System.Windows.Forms.View.Details
        Me.cmdGetJobs.Location = New System.Drawing.Point(3, 216)
        Me.cmdGetJobs.Size = New System.Drawing.Size(60, 20)
        Me.cmdGetJobs.Text = "Get Jobs"
        Dim iWeekDay As Integer = Microsoft.VisualBasic.Weekday(Date.Today, CType(DataManager.Settings.FirstDayOfWeek + 1, FirstDayOfWeek))
        Dim dtSince As Date = DateAdd(DateInterval.Day, 1 - iWeekDay, Now)

        m_StartPicker = New BrineVex.DateTimePickerControl.DateTimePicker
        Me.m_StartPicker.BackColor = System.Drawing.SystemColors.Window
        Me.m_StartPicker.ForeColor = System.Drawing.SystemColors.WindowText
        Me.m_StartPicker.Format = BrineVex.DateTimePickerControl.DateTimePickerFormat.[Short]
        Me.m_StartPicker.Value = New System.DateTime(Year(dtSince), Month(dtSince), DateAndTime.Day(dtSince))
        Me.m_StartPicker.Font = New System.Drawing.Font("tahoma", 8, FontStyle.Regular)

        m_EndPicker = New BrineVex.DateTimePickerControl.DateTimePicker
        Me.m_EndPicker.BackColor = System.Drawing.SystemColors.Window
        Me.m_EndPicker.ForeColor = System.Drawing.SystemColors.WindowText
        Me.m_EndPicker.Format = BrineVex.DateTimePickerControl.DateTimePickerFormat.[Short]
        Me.m_EndPicker.Value = New System.DateTime(Year(Now), Month(Now), DateAndTime.Day(Now))
        Me.m_EndPicker.Font = New System.Drawing.Font("Tahoma", 8, FontStyle.Regular)

        Me.cmbProjectList.Enabled = False
        Me.cmbProjectList.Items.Add("")
        Me.lblDateRange.Text = "Date Range"
        Me.lblTaskDropDown.Location = New System.Drawing.Point(3, 72)
        Me.lblTaskDropDown.Size = New System.Drawing.Size(64, 16)
        Me.lblTaskDropDown.Text = "Task Filter"
        Me.cmdClose.Text = "Close"
        Me.cmdClose.Visible = False
        Me.ClientSize = New System.Drawing.Size(240, 272)
        Me.Controls.Add(Me.cmbTaskList)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.lblProjectDropdown)
        Me.Controls.Add(Me.lblTotalDuration)
        Me.Controls.Add(Me.lblclientdropdown)
        Me.Controls.Add(Me.cmbClientList)
        Me.Controls.Add(Me.lsvJobReport)
        Me.Controls.Add(Me.cmdGetJobs)
        Me.Controls.Add(Me.m_StartPicker)
        Me.Controls.Add(Me.m_EndPicker)
        Me.Controls.Add(Me.cmbProjectList)
        Me.Controls.Add(Me.lblDateRange)
        Me.Controls.Add(Me.lblTaskDropDown)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Export"

    End Sub

#End Region

End Class
