Partial Class frmReports
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmbReport As System.Windows.Forms.ComboBox
    Friend WithEvents FileMenu As System.Windows.Forms.MenuItem
    Friend WithEvents lblDateRange As System.Windows.Forms.Label
    Friend WithEvents cmbProjects As System.Windows.Forms.ComboBox
    Friend WithEvents lchart As ChartControl.Chart
    Friend WithEvents dpEndDate As DateTimePickerControl.DateTimePicker
    Friend WithEvents mnuTextExport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHTMLExport As System.Windows.Forms.MenuItem
    Friend WithEvents dpStartDate As DateTimePickerControl.DateTimePicker
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents lblReport As System.Windows.Forms.Label
    Friend WithEvents bChart As ChartControl.Chart
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents pcPie As PieControl.Pie
    Friend WithEvents lblNoData As System.Windows.Forms.Label
    Friend WithEvents lblToDate As System.Windows.Forms.Label

    'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.cmbReport = New System.Windows.Forms.ComboBox
    Me.lblReport = New System.Windows.Forms.Label
    Me.lblDateRange = New System.Windows.Forms.Label
    Me.lblToDate = New System.Windows.Forms.Label
    Me.dpStartDate = New BrineVex.DateTimePickerControl.DateTimePicker
    Me.dpEndDate = New BrineVex.DateTimePickerControl.DateTimePicker
    Me.cmbReport.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
    Me.dpStartDate.Format = BrineVex.DateTimePickerControl.DateTimePickerFormat.[Short]
    Me.dpStartDate.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
    Me.dpEndDate.Format = BrineVex.DateTimePickerControl.DateTimePickerFormat.[Short]
    Me.dpEndDate.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
    Me.Controls.Add(Me.lblReport)
    Me.Controls.Add(Me.cmbReport)
    Me.Text = "Reports"
    Me.Controls.Add(Me.dpEndDate)
    Me.Controls.Add(Me.dpStartDate)
    Me.Controls.Add(Me.lblDateRange)
    Me.Controls.Add(Me.lblToDate)
    Me.MinimizeBox = False
    Me.MainMenu1 = New System.Windows.Forms.MainMenu
    Me.Menu = Me.MainMenu1
    Me.mnuHTMLExport = New System.Windows.Forms.MenuItem
    Me.mnuTextExport = New System.Windows.Forms.MenuItem
    Me.mnuHTMLExport.Text = "Export to HTML"
    Me.mnuTextExport.Text = "Export to Text"
    Me.FileMenu = New System.Windows.Forms.MenuItem
    Me.FileMenu.Text = "File"
    Me.FileMenu.MenuItems.Add(Me.mnuHTMLExport)
    Me.MainMenu1.MenuItems.Add(Me.FileMenu)
    Me.lblReport.Text = "Select Report"
    Me.lblReport.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
    Me.lblDateRange.Text = "From"
    Me.lblDateRange.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
    Me.lblToDate.Text = "To"
    Me.lblToDate.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
    Me.ClientSize = New System.Drawing.Size(240, 268)
  End Sub

End Class
