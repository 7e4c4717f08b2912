Partial Class frmTaskDetails
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabDetails As System.Windows.Forms.TabPage
    Friend WithEvents tabChildren As System.Windows.Forms.TabPage
    Friend WithEvents lblChargable As System.Windows.Forms.Label
    Friend WithEvents cmbChargable As System.Windows.Forms.ComboBox
    Friend WithEvents chkCancel As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdateOnly As System.Windows.Forms.CheckBox
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lstChildren As System.Windows.Forms.ListView
    Friend WithEvents ColDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents colID As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents tabInfo As System.Windows.Forms.TabPage
    Friend WithEvents lstInformation As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label2 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmTaskDetails))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabDetails = New System.Windows.Forms.TabPage()
        Me.lblChargable = New System.Windows.Forms.Label()
        Me.cmbChargable = New System.Windows.Forms.ComboBox()
        Me.chkCancel = New System.Windows.Forms.CheckBox()
        Me.chkUpdateOnly = New System.Windows.Forms.CheckBox()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tabChildren = New System.Windows.Forms.TabPage()
        Me.lstChildren = New System.Windows.Forms.ListView()
        Me.ColDescription = New System.Windows.Forms.ColumnHeader()
        Me.colDate = New System.Windows.Forms.ColumnHeader()
        Me.colID = New System.Windows.Forms.ColumnHeader()
        Me.ImageList1 = New System.Windows.Forms.ImageList()
        Me.tabInfo = New System.Windows.Forms.TabPage()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lstInformation = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel()
        Me.TabControl1.Controls.Add(Me.tabDetails)
        Me.TabControl1.Controls.Add(Me.tabChildren)
        Me.TabControl1.Controls.Add(Me.tabInfo)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 185)
        Me.tabDetails.Controls.Add(Me.lblChargable)
        Me.tabDetails.Controls.Add(Me.cmbChargable)
        Me.tabDetails.Controls.Add(Me.chkCancel)
        Me.tabDetails.Controls.Add(Me.chkUpdateOnly)
        Me.tabDetails.Controls.Add(Me.lblCaption)
        Me.tabDetails.Controls.Add(Me.cmdAdd)
        Me.tabDetails.Controls.Add(Me.Label1)
        Me.tabDetails.Controls.Add(Me.txtName)
        Me.tabDetails.Controls.Add(Me.cmdCancel)
        Me.tabDetails.Location = New System.Drawing.Point(4, 4)
        Me.tabDetails.Size = New System.Drawing.Size(232, 159)
        Me.tabDetails.Text = "Details"
        Me.lblChargable.Location = New System.Drawing.Point(4, 52)
        Me.lblChargable.Size = New System.Drawing.Size(230, 20)
        Me.lblChargable.Text = "By default new child jobs are:"
        Me.cmbChargable.Items.Add("Chargable")
        Me.cmbChargable.Items.Add("Not chargable")
        Me.cmbChargable.Items.Add("Operational")
        Me.cmbChargable.Items.Add("Pre Sales")
        Me.cmbChargable.Location = New System.Drawing.Point(60, 72)
        Me.cmbChargable.Size = New System.Drawing.Size(172, 21)
        Me.chkCancel.Location = New System.Drawing.Point(64, 212)
        Me.chkCancel.Size = New System.Drawing.Size(36, 16)
        Me.chkCancel.Text = "Cancel"
        Me.chkCancel.Visible = False
        Me.chkUpdateOnly.Location = New System.Drawing.Point(8, 208)
        Me.chkUpdateOnly.Size = New System.Drawing.Size(44, 20)
        Me.chkUpdateOnly.Text = "Edit"
        Me.chkUpdateOnly.Visible = False
        Me.lblCaption.Location = New System.Drawing.Point(3, 0)
        Me.lblCaption.Size = New System.Drawing.Size(224, 28)
        Me.lblCaption.Text = "Enter the name of the item in the box below."
        Me.cmdAdd.Location = New System.Drawing.Point(104, 96)
        Me.cmdAdd.Size = New System.Drawing.Size(60, 20)
        Me.cmdAdd.Text = "Add"
        Me.Label1.Location = New System.Drawing.Point(3, 32)
        Me.Label1.Size = New System.Drawing.Size(40, 16)
        Me.Label1.Text = "Name"
        Me.txtName.Location = New System.Drawing.Point(59, 28)
        Me.txtName.MaxLength = 75
        Me.txtName.Size = New System.Drawing.Size(172, 20)
        Me.txtName.Text = ""
        Me.cmdCancel.Location = New System.Drawing.Point(168, 96)
        Me.cmdCancel.Size = New System.Drawing.Size(60, 20)
        Me.cmdCancel.Text = "Cancel"
        Me.tabChildren.Controls.Add(Me.lstChildren)
        Me.tabChildren.Location = New System.Drawing.Point(4, 4)
        Me.tabChildren.Size = New System.Drawing.Size(232, 159)
        Me.tabChildren.Text = "Children"
        Me.lstChildren.Columns.Add(Me.ColDescription)
        Me.lstChildren.Columns.Add(Me.colDate)
        Me.lstChildren.Columns.Add(Me.colID)
        Me.lstChildren.Location = New System.Drawing.Point(4, 24)
        Me.lstChildren.Size = New System.Drawing.Size(224, 208)
        Me.lstChildren.SmallImageList = Me.ImageList1
        Me.lstChildren.View = System.Windows.Forms.View.Details
        Me.ColDescription.Text = "Description"
        Me.ColDescription.Width = 123
        Me.colDate.Text = "Date"
        Me.colDate.Width = 86
        Me.colID.Text = "id"
        Me.colID.Width = 0
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.tabInfo.Controls.Add(Me.Label2)
        Me.tabInfo.Controls.Add(Me.lstInformation)
        Me.tabInfo.Location = New System.Drawing.Point(4, 4)
        Me.tabInfo.Size = New System.Drawing.Size(232, 159)
        Me.tabInfo.Text = "Information"
        Me.Label2.Location = New System.Drawing.Point(4, 4)
        Me.Label2.Size = New System.Drawing.Size(224, 20)
        Me.Label2.Text = "Useful information about this task"
        Me.lstInformation.Columns.Add(Me.ColumnHeader1)
        Me.lstInformation.Columns.Add(Me.ColumnHeader2)
        Me.lstInformation.Location = New System.Drawing.Point(4, 24)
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
        Me.Text = "Task Details"

    End Sub
End Class
