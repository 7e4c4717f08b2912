<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class settings
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents pgbSettings As System.Windows.Forms.ProgressBar
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents domFirstWeekDay As System.Windows.Forms.DomainUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbHoursFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tabTreeView As System.Windows.Forms.TabPage
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents chkDontShowSummaries As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkTVShowDuration As System.Windows.Forms.CheckBox
    Friend WithEvents chkTVShowDate As System.Windows.Forms.CheckBox
    Friend WithEvents chkTVShowDesc As System.Windows.Forms.CheckBox
    Friend WithEvents lblDaysTasksToShow As System.Windows.Forms.Label
    Friend WithEvents tabAdvanced As System.Windows.Forms.TabPage
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkUseCombo As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtTimerInterval As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents nmdMainFontSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents nmdTimeBlockSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents nmdSettingsDaysToView As System.Windows.Forms.NumericUpDown
    Friend WithEvents nmdWeekHours As System.Windows.Forms.NumericUpDown
    Friend WithEvents nmdDayHours As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents nmdMaxConcurrentTimedJobs As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbRounding As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblTimeBlockOptions As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtCurrencySymbol As System.Windows.Forms.TextBox
    Friend WithEvents chkAssumeDurHours As System.Windows.Forms.CheckBox
    Friend WithEvents nmdMonthsFiles As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label17 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.pgbSettings = New System.Windows.Forms.ProgressBar
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.lblTimeBlockOptions = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.nmdWeekHours = New System.Windows.Forms.NumericUpDown
        Me.nmdTimeBlockSize = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.domFirstWeekDay = New System.Windows.Forms.DomainUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.cmbHoursFormat = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.nmdDayHours = New System.Windows.Forms.NumericUpDown
        Me.Label14 = New System.Windows.Forms.Label
        Me.tabTreeView = New System.Windows.Forms.TabPage
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.cmbRounding = New System.Windows.Forms.ComboBox
        Me.nmdMaxConcurrentTimedJobs = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.nmdSettingsDaysToView = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkTVShowDuration = New System.Windows.Forms.CheckBox
        Me.chkTVShowDate = New System.Windows.Forms.CheckBox
        Me.chkTVShowDesc = New System.Windows.Forms.CheckBox
        Me.lblDaysTasksToShow = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.chkDontShowSummaries = New System.Windows.Forms.CheckBox
        Me.tabAdvanced = New System.Windows.Forms.TabPage
        Me.nmdMonthsFiles = New System.Windows.Forms.NumericUpDown
        Me.chkAssumeDurHours = New System.Windows.Forms.CheckBox
        Me.nmdMainFontSize = New System.Windows.Forms.NumericUpDown
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.chkUseCombo = New System.Windows.Forms.CheckBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtTimerInterval = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtCurrencySymbol = New System.Windows.Forms.TextBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        '
        'pgbSettings
        '
        Me.pgbSettings.Location = New System.Drawing.Point(0, 192)
        Me.pgbSettings.Maximum = 12
        Me.pgbSettings.Size = New System.Drawing.Size(236, 8)
        Me.pgbSettings.Visible = False
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.FileName = "doc1"
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.lblTimeBlockOptions)
        Me.tabGeneral.Controls.Add(Me.Label10)
        Me.tabGeneral.Controls.Add(Me.nmdWeekHours)
        Me.tabGeneral.Controls.Add(Me.nmdTimeBlockSize)
        Me.tabGeneral.Controls.Add(Me.Label2)
        Me.tabGeneral.Controls.Add(Me.Label6)
        Me.tabGeneral.Controls.Add(Me.domFirstWeekDay)
        Me.tabGeneral.Controls.Add(Me.Label3)
        Me.tabGeneral.Controls.Add(Me.Label9)
        Me.tabGeneral.Controls.Add(Me.cmbHoursFormat)
        Me.tabGeneral.Controls.Add(Me.Label7)
        Me.tabGeneral.Controls.Add(Me.nmdDayHours)
        Me.tabGeneral.Controls.Add(Me.Label14)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 4)
        Me.tabGeneral.Size = New System.Drawing.Size(234, 162)
        Me.tabGeneral.Text = "General"
        '
        'lblTimeBlockOptions
        '
        Me.lblTimeBlockOptions.Font = New System.Drawing.Font("Tahoma", 6.5!, System.Drawing.FontStyle.Regular)
        Me.lblTimeBlockOptions.Location = New System.Drawing.Point(4, 136)
        Me.lblTimeBlockOptions.Size = New System.Drawing.Size(220, 20)
        Me.lblTimeBlockOptions.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(0, 89)
        Me.Label10.Size = New System.Drawing.Size(96, 20)
        Me.Label10.Text = "Hours per day"
        '
        'nmdWeekHours
        '
        Me.nmdWeekHours.Location = New System.Drawing.Point(104, 112)
        Me.nmdWeekHours.Maximum = New Decimal(New Integer() {168, 0, 0, 0})
        Me.nmdWeekHours.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nmdWeekHours.Size = New System.Drawing.Size(64, 20)
        Me.nmdWeekHours.Value = New Decimal(New Integer() {40, 0, 0, 0})
        '
        'nmdTimeBlockSize
        '
        Me.nmdTimeBlockSize.Location = New System.Drawing.Point(104, 68)
        Me.nmdTimeBlockSize.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.nmdTimeBlockSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nmdTimeBlockSize.Size = New System.Drawing.Size(64, 20)
        Me.nmdTimeBlockSize.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(0, 68)
        Me.Label2.Size = New System.Drawing.Size(104, 16)
        Me.Label2.Text = "Time block size"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(176, 72)
        Me.Label6.Size = New System.Drawing.Size(48, 16)
        Me.Label6.Text = "minutes"
        '
        'domFirstWeekDay
        '
        Me.domFirstWeekDay.Items.Add("Sunday")
        Me.domFirstWeekDay.Items.Add("Monday")
        Me.domFirstWeekDay.Items.Add("Tuesday")
        Me.domFirstWeekDay.Items.Add("Wednesday")
        Me.domFirstWeekDay.Items.Add("Thursday")
        Me.domFirstWeekDay.Items.Add("Friday")
        Me.domFirstWeekDay.Items.Add("Saturday")
        Me.domFirstWeekDay.Location = New System.Drawing.Point(104, 44)
        Me.domFirstWeekDay.Size = New System.Drawing.Size(120, 20)
        Me.domFirstWeekDay.Text = "Monday"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(8, 4)
        Me.Label3.Size = New System.Drawing.Size(208, 16)
        Me.Label3.Text = "Global Options"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(4, 22)
        Me.Label9.Size = New System.Drawing.Size(96, 16)
        Me.Label9.Text = "Duration format"
        '
        'cmbHoursFormat
        '
        Me.cmbHoursFormat.Items.Add("Time (e.g. 1:30)")
        Me.cmbHoursFormat.Items.Add("Decimal (e.g. 1.5)")
        Me.cmbHoursFormat.Items.Add("Minutes (e.g. 90)")
        Me.cmbHoursFormat.Location = New System.Drawing.Point(104, 20)
        Me.cmbHoursFormat.Size = New System.Drawing.Size(128, 21)
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(0, 48)
        Me.Label7.Size = New System.Drawing.Size(104, 16)
        Me.Label7.Text = "First day of week"
        '
        'nmdDayHours
        '
        Me.nmdDayHours.Location = New System.Drawing.Point(104, 89)
        Me.nmdDayHours.Maximum = New Decimal(New Integer() {24, 0, 0, 0})
        Me.nmdDayHours.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nmdDayHours.Size = New System.Drawing.Size(64, 20)
        Me.nmdDayHours.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(0, 112)
        Me.Label14.Size = New System.Drawing.Size(96, 20)
        Me.Label14.Text = "Hours per week"
        '
        'tabTreeView
        '
        Me.tabTreeView.Controls.Add(Me.Panel5)
        Me.tabTreeView.Controls.Add(Me.Panel1)
        Me.tabTreeView.Location = New System.Drawing.Point(4, 4)
        Me.tabTreeView.Size = New System.Drawing.Size(234, 162)
        Me.tabTreeView.Text = "Tree Options"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.cmbRounding)
        Me.Panel5.Controls.Add(Me.nmdMaxConcurrentTimedJobs)
        Me.Panel5.Controls.Add(Me.Label5)
        Me.Panel5.Controls.Add(Me.Label15)
        Me.Panel5.Controls.Add(Me.Label16)
        Me.Panel5.Location = New System.Drawing.Point(4, 4)
        Me.Panel5.Size = New System.Drawing.Size(224, 64)
        '
        'cmbRounding
        '
        Me.cmbRounding.Enabled = False
        Me.cmbRounding.Items.Add("None")
        Me.cmbRounding.Items.Add("Nearest")
        Me.cmbRounding.Items.Add("Expand")
        Me.cmbRounding.Location = New System.Drawing.Point(148, 44)
        Me.cmbRounding.Size = New System.Drawing.Size(72, 21)
        '
        'nmdMaxConcurrentTimedJobs
        '
        Me.nmdMaxConcurrentTimedJobs.Location = New System.Drawing.Point(172, 20)
        Me.nmdMaxConcurrentTimedJobs.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nmdMaxConcurrentTimedJobs.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nmdMaxConcurrentTimedJobs.Size = New System.Drawing.Size(48, 20)
        Me.nmdMaxConcurrentTimedJobs.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(4, 24)
        Me.Label5.Size = New System.Drawing.Size(140, 16)
        Me.Label5.Text = "Max concurrent jobs"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label15.Location = New System.Drawing.Point(4, 4)
        Me.Label15.Size = New System.Drawing.Size(156, 16)
        Me.Label15.Text = "Full Timer Options"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(4, 48)
        Me.Label16.Size = New System.Drawing.Size(140, 16)
        Me.Label16.Text = "Rounding Method"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.nmdSettingsDaysToView)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.chkTVShowDuration)
        Me.Panel1.Controls.Add(Me.chkTVShowDate)
        Me.Panel1.Controls.Add(Me.chkTVShowDesc)
        Me.Panel1.Controls.Add(Me.lblDaysTasksToShow)
        Me.Panel1.Location = New System.Drawing.Point(4, 72)
        Me.Panel1.Size = New System.Drawing.Size(224, 84)
        '
        'nmdSettingsDaysToView
        '
        Me.nmdSettingsDaysToView.Location = New System.Drawing.Point(168, 20)
        Me.nmdSettingsDaysToView.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.nmdSettingsDaysToView.Size = New System.Drawing.Size(48, 20)
        Me.nmdSettingsDaysToView.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(4, 4)
        Me.Label1.Size = New System.Drawing.Size(204, 16)
        Me.Label1.Text = "Job Display Options"
        '
        'chkTVShowDuration
        '
        Me.chkTVShowDuration.Location = New System.Drawing.Point(4, 68)
        Me.chkTVShowDuration.Size = New System.Drawing.Size(188, 16)
        Me.chkTVShowDuration.Text = "Show duration"
        '
        'chkTVShowDate
        '
        Me.chkTVShowDate.Location = New System.Drawing.Point(4, 36)
        Me.chkTVShowDate.Size = New System.Drawing.Size(192, 16)
        Me.chkTVShowDate.Text = "Show job date"
        '
        'chkTVShowDesc
        '
        Me.chkTVShowDesc.Location = New System.Drawing.Point(4, 52)
        Me.chkTVShowDesc.Size = New System.Drawing.Size(192, 16)
        Me.chkTVShowDesc.Text = "Show job description"
        '
        'lblDaysTasksToShow
        '
        Me.lblDaysTasksToShow.Location = New System.Drawing.Point(4, 20)
        Me.lblDaysTasksToShow.Size = New System.Drawing.Size(164, 20)
        Me.lblDaysTasksToShow.Text = "Number of days jobs to show "
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Location = New System.Drawing.Point(8, 4)
        Me.Panel4.Size = New System.Drawing.Size(224, 56)
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(4, 4)
        Me.Label4.Size = New System.Drawing.Size(208, 16)
        Me.Label4.Text = "Global Options"
        '
        'chkDontShowSummaries
        '
        Me.chkDontShowSummaries.Location = New System.Drawing.Point(4, 36)
        Me.chkDontShowSummaries.Size = New System.Drawing.Size(208, 16)
        Me.chkDontShowSummaries.Text = "Dont show summaries"
        '
        'tabAdvanced
        '
        Me.tabAdvanced.Controls.Add(Me.nmdMonthsFiles)
        Me.tabAdvanced.Controls.Add(Me.chkAssumeDurHours)
        Me.tabAdvanced.Controls.Add(Me.nmdMainFontSize)
        Me.tabAdvanced.Controls.Add(Me.Label11)
        Me.tabAdvanced.Controls.Add(Me.Label13)
        Me.tabAdvanced.Controls.Add(Me.chkUseCombo)
        Me.tabAdvanced.Controls.Add(Me.Label8)
        Me.tabAdvanced.Controls.Add(Me.txtTimerInterval)
        Me.tabAdvanced.Controls.Add(Me.Label17)
        Me.tabAdvanced.Location = New System.Drawing.Point(4, 4)
        Me.tabAdvanced.Size = New System.Drawing.Size(234, 162)
        Me.tabAdvanced.Text = "Advanced"
        '
        'nmdMonthsFiles
        '
        Me.nmdMonthsFiles.Location = New System.Drawing.Point(180, 84)
        Me.nmdMonthsFiles.Maximum = New Decimal(New Integer() {7, 0, 0, 0})
        Me.nmdMonthsFiles.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.nmdMonthsFiles.Size = New System.Drawing.Size(48, 20)
        Me.nmdMonthsFiles.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'chkAssumeDurHours
        '
        Me.chkAssumeDurHours.Location = New System.Drawing.Point(4, 136)
        Me.chkAssumeDurHours.Size = New System.Drawing.Size(221, 16)
        Me.chkAssumeDurHours.Text = "Assume hours not minutes"
        '
        'nmdMainFontSize
        '
        Me.nmdMainFontSize.Location = New System.Drawing.Point(180, 60)
        Me.nmdMainFontSize.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nmdMainFontSize.Minimum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.nmdMainFontSize.Size = New System.Drawing.Size(48, 20)
        Me.nmdMainFontSize.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(4, 60)
        Me.Label11.Size = New System.Drawing.Size(164, 20)
        Me.Label11.Text = "Main window font size"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(4, 4)
        Me.Label13.Size = New System.Drawing.Size(228, 28)
        Me.Label13.Text = "Advanced options allow more granular control over BriveNor behaviour"
        '
        'chkUseCombo
        '
        Me.chkUseCombo.Location = New System.Drawing.Point(4, 116)
        Me.chkUseCombo.Size = New System.Drawing.Size(216, 16)
        Me.chkUseCombo.Text = "Use combo box for descriptions"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(4, 36)
        Me.Label8.Size = New System.Drawing.Size(172, 20)
        Me.Label8.Text = "Timer Interval (seconds)"
        '
        'txtTimerInterval
        '
        Me.txtTimerInterval.Location = New System.Drawing.Point(180, 36)
        Me.txtTimerInterval.MaxLength = 5
        Me.txtTimerInterval.Size = New System.Drawing.Size(48, 20)
        Me.txtTimerInterval.Text = "15"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(4, 84)
        Me.Label17.Size = New System.Drawing.Size(164, 28)
        Me.Label17.Text = "Number of months files to open (requires restart)"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(16, 224)
        Me.Label12.Size = New System.Drawing.Size(104, 20)
        Me.Label12.Text = "Currency symbol"
        Me.Label12.Visible = False
        '
        'txtCurrencySymbol
        '
        Me.txtCurrencySymbol.Location = New System.Drawing.Point(188, 224)
        Me.txtCurrencySymbol.MaxLength = 1
        Me.txtCurrencySymbol.Size = New System.Drawing.Size(20, 20)
        Me.txtCurrencySymbol.Text = "$"
        Me.txtCurrencySymbol.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabGeneral)
        Me.TabControl1.Controls.Add(Me.tabTreeView)
        Me.TabControl1.Controls.Add(Me.tabAdvanced)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(242, 188)
        '
        'settings
        '
        Me.ClientSize = New System.Drawing.Size(242, 288)
        Me.Controls.Add(Me.pgbSettings)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtCurrencySymbol)
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "BriveNor Settings"

    End Sub
End Class
