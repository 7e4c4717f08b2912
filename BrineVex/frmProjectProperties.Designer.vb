Partial Class frmProjectProperties

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmProjectProperties))
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabDetails = New System.Windows.Forms.TabPage
        Me.txtBudgetHours = New System.Windows.Forms.TextBox
        Me.lblChargable = New System.Windows.Forms.Label
        Me.cmbChargable = New System.Windows.Forms.ComboBox
        Me.lblProjectManager = New System.Windows.Forms.Label
        Me.txtProjectRate = New System.Windows.Forms.TextBox
        Me.txtProjectManager = New System.Windows.Forms.TextBox
        Me.chkCancel = New System.Windows.Forms.CheckBox
        Me.chkUpdateOnly = New System.Windows.Forms.CheckBox
        Me.lblCaption = New System.Windows.Forms.Label
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblHourlyRate = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.tabChildren = New System.Windows.Forms.TabPage
        Me.lstChildren = New System.Windows.Forms.ListView
        Me.ColDescription = New System.Windows.Forms.ColumnHeader
        Me.colDate = New System.Windows.Forms.ColumnHeader
        Me.colID = New System.Windows.Forms.ColumnHeader
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.tabInformation = New System.Windows.Forms.TabPage
        Me.Label3 = New System.Windows.Forms.Label
        Me.lstInformation = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.TabControl1.Controls.Add(Me.tabDetails)
        Me.TabControl1.Controls.Add(Me.tabChildren)
        Me.TabControl1.Controls.Add(Me.tabInformation)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 185)
        Me.tabDetails.Controls.Add(Me.txtBudgetHours)
        Me.tabDetails.Controls.Add(Me.lblChargable)
        Me.tabDetails.Controls.Add(Me.cmbChargable)
        Me.tabDetails.Controls.Add(Me.lblProjectManager)
        Me.tabDetails.Controls.Add(Me.txtProjectRate)
        Me.tabDetails.Controls.Add(Me.txtProjectManager)
        Me.tabDetails.Controls.Add(Me.chkCancel)
        Me.tabDetails.Controls.Add(Me.chkUpdateOnly)
        Me.tabDetails.Controls.Add(Me.lblCaption)
        Me.tabDetails.Controls.Add(Me.cmdAdd)
        Me.tabDetails.Controls.Add(Me.Label1)
        Me.tabDetails.Controls.Add(Me.txtName)
        Me.tabDetails.Controls.Add(Me.cmdCancel)
        Me.tabDetails.Controls.Add(Me.lblHourlyRate)
        Me.tabDetails.Controls.Add(Me.Label2)
        Me.tabDetails.Location = New System.Drawing.Point(4, 4)
        Me.tabDetails.Size = New System.Drawing.Size(232, 159)
        Me.tabDetails.Text = "Details"
        Me.txtBudgetHours.Location = New System.Drawing.Point(92, 80)
        Me.txtBudgetHours.Size = New System.Drawing.Size(92, 20)
        Me.txtBudgetHours.Text = ""
        Me.lblChargable.Location = New System.Drawing.Point(0, 104)
        Me.lblChargable.Size = New System.Drawing.Size(92, 20)
        Me.lblChargable.Text = "Child jobs are:"
        Me.cmbChargable.Items.Add("Chargable")
        Me.cmbChargable.Items.Add("Not chargable")
        Me.cmbChargable.Items.Add("Pre Sales")
        Me.cmbChargable.Items.Add("Operational")
        Me.cmbChargable.Location = New System.Drawing.Point(92, 104)
        Me.cmbChargable.Size = New System.Drawing.Size(140, 21)
        Me.lblProjectManager.Location = New System.Drawing.Point(0, 56)
        Me.lblProjectManager.Size = New System.Drawing.Size(52, 20)
        Me.lblProjectManager.Text = "Manager"
        Me.txtProjectRate.Location = New System.Drawing.Point(96, 208)
        Me.txtProjectRate.MaxLength = 4
        Me.txtProjectRate.Size = New System.Drawing.Size(92, 20)
        Me.txtProjectRate.Text = ""
        Me.txtProjectRate.Visible = False
        Me.txtProjectManager.Location = New System.Drawing.Point(92, 56)
        Me.txtProjectManager.MaxLength = 100
        Me.txtProjectManager.Size = New System.Drawing.Size(140, 20)
        Me.txtProjectManager.Text = ""
        Me.chkCancel.Location = New System.Drawing.Point(8, 188)
        Me.chkCancel.Size = New System.Drawing.Size(36, 16)
        Me.chkCancel.Text = "Cancel"
        Me.chkCancel.Visible = False
        Me.chkUpdateOnly.Location = New System.Drawing.Point(8, 168)
        Me.chkUpdateOnly.Size = New System.Drawing.Size(44, 20)
        Me.chkUpdateOnly.Text = "Edit"
        Me.chkUpdateOnly.Visible = False
        Me.lblCaption.Location = New System.Drawing.Point(0, 4)
        Me.lblCaption.Size = New System.Drawing.Size(232, 28)
        Me.lblCaption.Text = "Enter the name of the item in the box below."
        Me.cmdAdd.Location = New System.Drawing.Point(108, 128)
        Me.cmdAdd.Size = New System.Drawing.Size(60, 20)
        Me.cmdAdd.Text = "Add"
        Me.Label1.Location = New System.Drawing.Point(0, 32)
        Me.Label1.Size = New System.Drawing.Size(40, 16)
        Me.Label1.Text = "Name"
        Me.txtName.Location = New System.Drawing.Point(60, 32)
        Me.txtName.MaxLength = 75
        Me.txtName.Size = New System.Drawing.Size(172, 20)
        Me.txtName.Text = ""
        Me.cmdCancel.Location = New System.Drawing.Point(172, 128)
        Me.cmdCancel.Size = New System.Drawing.Size(60, 20)
        Me.cmdCancel.Text = "Cancel"
        Me.lblHourlyRate.Location = New System.Drawing.Point(4, 208)
        Me.lblHourlyRate.Size = New System.Drawing.Size(88, 20)
        Me.lblHourlyRate.Text = "Hourly Rate"
        Me.lblHourlyRate.Visible = False
        Me.Label2.Location = New System.Drawing.Point(0, 80)
        Me.Label2.Size = New System.Drawing.Size(92, 20)
        Me.Label2.Text = "Budget (Hours)"
        Me.tabChildren.Controls.Add(Me.lstChildren)
        Me.tabChildren.Location = New System.Drawing.Point(4, 4)
        Me.tabChildren.Size = New System.Drawing.Size(232, 238)
        Me.tabChildren.Text = "Children"
        Me.lstChildren.Columns.Add(Me.ColDescription)
        Me.lstChildren.Columns.Add(Me.colDate)
        Me.lstChildren.Columns.Add(Me.colID)
        Me.lstChildren.Location = New System.Drawing.Point(4, 20)
        Me.lstChildren.Size = New System.Drawing.Size(224, 212)
        Me.lstChildren.SmallImageList = Me.ImageList1
        Me.lstChildren.View = System.Windows.Forms.View.Details
        Me.ColDescription.Text = "Description"
        Me.ColDescription.Width = 123
        Me.colDate.Text = "Date"
        Me.colDate.Width = 86
        Me.colID.Text = "id"
        Me.colID.Width = 0
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.tabInformation.Controls.Add(Me.Label3)
        Me.tabInformation.Controls.Add(Me.lstInformation)
        Me.tabInformation.Location = New System.Drawing.Point(4, 4)
        Me.tabInformation.Size = New System.Drawing.Size(232, 238)
        Me.tabInformation.Text = "Information"
        Me.Label3.Location = New System.Drawing.Point(4, 3)
        Me.Label3.Size = New System.Drawing.Size(224, 20)
        Me.Label3.Text = "Useful information about this task"
        Me.lstInformation.Columns.Add(Me.ColumnHeader1)
        Me.lstInformation.Columns.Add(Me.ColumnHeader2)
        Me.lstInformation.Location = New System.Drawing.Point(4, 23)
        Me.lstInformation.Size = New System.Drawing.Size(224, 212)
        Me.lstInformation.View = System.Windows.Forms.View.Details
        Me.ColumnHeader1.Text = "Item"
        Me.ColumnHeader1.Width = 105
        Me.ColumnHeader2.Text = "Value"
        Me.ColumnHeader2.Width = 115
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Project Details"

    End Sub
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabDetails As System.Windows.Forms.TabPage
    Friend WithEvents tabChildren As System.Windows.Forms.TabPage
    Friend WithEvents txtBudgetHours As System.Windows.Forms.TextBox
    Friend WithEvents lblChargable As System.Windows.Forms.Label
    Friend WithEvents cmbChargable As System.Windows.Forms.ComboBox
    Friend WithEvents lblProjectManager As System.Windows.Forms.Label
    Friend WithEvents txtProjectRate As System.Windows.Forms.TextBox
    Friend WithEvents txtProjectManager As System.Windows.Forms.TextBox
    Friend WithEvents chkCancel As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdateOnly As System.Windows.Forms.CheckBox
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblHourlyRate As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ColDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents colID As System.Windows.Forms.ColumnHeader
    Friend WithEvents lstChildren As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tabInformation As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lstInformation As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
#End Region

End Class
