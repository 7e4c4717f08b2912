Option Strict Off
Option Explicit On

Partial Class frmJobDetails
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents m_StartDate As BrineVex.DateTimePickerControl.DateTimePicker
    Friend WithEvents m_EndDate As BrineVex.DateTimePickerControl.DateTimePicker
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmJobDetails))
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lblStart = New System.Windows.Forms.Label
        Me.lblEnd = New System.Windows.Forms.Label
        Me.tbStartTime = New TimeBoxControl.TimeBox
        Me.tbEndTime = New TimeBoxControl.TimeBox
        Me.txtDuration = New System.Windows.Forms.TextBox
        Me.txtRest = New System.Windows.Forms.TextBox
        Me.lblDuration = New System.Windows.Forms.Label
        Me.lblRest = New System.Windows.Forms.Label
        Me.cmbChargable = New System.Windows.Forms.ComboBox
        Me.lblChargable = New System.Windows.Forms.Label
        Me.cmbStatus = New System.Windows.Forms.ComboBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.tvParent = New System.Windows.Forms.TreeView
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.lblHelp = New System.Windows.Forms.Label
        Me.m_StartDate = New BrineVex.DateTimePickerControl.DateTimePicker
        Me.m_EndDate = New BrineVex.DateTimePickerControl.DateTimePicker
        Me.txtDescription.MaxLength = 255
        Me.txtDescription.Text = ""
        Me.lblDescription.Text = "Description"
        Me.lblStart.Text = "Start Date"
        Me.lblEnd.Text = "Finish Date"
        Me.txtDuration.Enabled = False
        Me.txtDuration.Text = ""
        Me.txtRest.Text = ""
        Me.lblDuration.Text = "Duration"
        Me.lblRest.Text = "Rest Time"
        Me.cmbChargable.Items.Add("Chargable")
        Me.cmbChargable.Items.Add("Not chargable")
        Me.cmbChargable.Items.Add("Pre Sales")
        Me.cmbChargable.Items.Add("Operational")
        Me.lblChargable.Text = "Job is "
        Me.cmbStatus.Items.Add("Completed")
        Me.cmbStatus.Items.Add("In Progress")
        Me.cmbStatus.Items.Add("Paused")
        Me.lblStatus.Text = "Status"
        Me.tvParent.ImageList = Me.ImageList1
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.lblHelp.Text = "Use these controls to edit the details of the job, click OK to save."
        Me.lblDescription.Font = myFont
        Me.lblStart.Font = myFont
        Me.lblEnd.Font = myFont
        Me.lblDuration.Font = myFont
        Me.lblRest.Font = myFont
        Me.lblChargable.Font = myFont
        Me.lblStatus.Font = myFont
        Me.tvParent.Font = myFont
        Me.txtDescription.Font = myFont
        Me.txtDuration.Font = myFont
        Me.txtRest.Font = myFont
        Me.cmbChargable.Font = myFont
        Me.cmbStatus.Font = myFont
        Me.lblHelp.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.tbStartTime.Font = myFont
        Me.tbEndTime.Font = myFont
        Me.ClientSize = New System.Drawing.Size(242, 288)
        Me.Controls.Add(Me.lblHelp)
        Me.Controls.Add(Me.tvParent)
        Me.Controls.Add(Me.cmbChargable)
        Me.Controls.Add(Me.txtDuration)
        Me.Controls.Add(Me.lblStart)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblEnd)
        Me.Controls.Add(Me.tbStartTime)
        Me.Controls.Add(Me.tbEndTime)
        Me.Controls.Add(Me.txtRest)
        Me.Controls.Add(Me.lblDuration)
        Me.Controls.Add(Me.lblRest)
        Me.Controls.Add(Me.lblChargable)
        Me.Controls.Add(Me.cmbStatus)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.m_EndDate)
        Me.Controls.Add(Me.m_StartDate)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Job Details"
    End Sub
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents lblEnd As System.Windows.Forms.Label
    Friend WithEvents cmbChargable As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStatus As System.Windows.Forms.ComboBox
    Friend WithEvents tvParent As System.Windows.Forms.TreeView
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtDuration As System.Windows.Forms.TextBox
    Friend WithEvents txtRest As System.Windows.Forms.TextBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblDuration As System.Windows.Forms.Label
    Friend WithEvents lblRest As System.Windows.Forms.Label
    Friend WithEvents lblChargable As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents tbStartTime As TimeBoxControl.TimeBox
    Friend WithEvents tbEndTime As TimeBoxControl.TimeBox
End Class
