Partial Class frmAddItem
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents txtItemType As System.Windows.Forms.TextBox
    Friend WithEvents chkUpdateOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents chkCancel As System.Windows.Forms.CheckBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtCountry As System.Windows.Forms.TextBox
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents lblCountry As System.Windows.Forms.Label
    Friend WithEvents txtProjectManager As System.Windows.Forms.TextBox
    Friend WithEvents txtProjectRate As System.Windows.Forms.TextBox
    Friend WithEvents lblProjectManager As System.Windows.Forms.Label
    Friend WithEvents lblHourlyRate As System.Windows.Forms.Label
    Friend WithEvents cmbChargable As System.Windows.Forms.ComboBox
    Friend WithEvents lblChargable As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAddItem))
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.txtItemType = New System.Windows.Forms.TextBox()
        Me.chkUpdateOnly = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.chkCancel = New System.Windows.Forms.CheckBox()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.txtCountry = New System.Windows.Forms.TextBox()
        Me.lblCountry = New System.Windows.Forms.Label()
        Me.txtProjectManager = New System.Windows.Forms.TextBox()
        Me.txtProjectRate = New System.Windows.Forms.TextBox()
        Me.lblProjectManager = New System.Windows.Forms.Label()
        Me.lblHourlyRate = New System.Windows.Forms.Label()
        Me.cmbChargable = New System.Windows.Forms.ComboBox()
        Me.lblChargable = New System.Windows.Forms.Label()
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(60, 40)
        Me.txtName.MaxLength = 25
        Me.txtName.Size = New System.Drawing.Size(172, 20)
        Me.txtName.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 44)
        Me.Label1.Size = New System.Drawing.Size(40, 16)
        Me.Label1.Text = "Name"
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(104, 164)
        Me.cmdAdd.Size = New System.Drawing.Size(60, 20)
        Me.cmdAdd.Text = "Add"
        '
        'lblCaption
        '
        Me.lblCaption.Location = New System.Drawing.Point(4, 8)
        Me.lblCaption.Size = New System.Drawing.Size(224, 28)
        Me.lblCaption.Text = "Enter the name of the item in the box below."
        '
        'txtItemType
        '
        Me.txtItemType.Location = New System.Drawing.Point(92, 196)
        Me.txtItemType.Size = New System.Drawing.Size(24, 20)
        Me.txtItemType.Text = ""
        Me.txtItemType.Visible = False
        '
        'chkUpdateOnly
        '
        Me.chkUpdateOnly.Location = New System.Drawing.Point(4, 152)
        Me.chkUpdateOnly.Size = New System.Drawing.Size(44, 20)
        Me.chkUpdateOnly.Text = "Edit"
        Me.chkUpdateOnly.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(168, 164)
        Me.cmdCancel.Size = New System.Drawing.Size(60, 20)
        Me.cmdCancel.Text = "Cancel"
        '
        'chkCancel
        '
        Me.chkCancel.Location = New System.Drawing.Point(8, 176)
        Me.chkCancel.Size = New System.Drawing.Size(36, 16)
        Me.chkCancel.Text = "Cancel"
        Me.chkCancel.Visible = False
        '
        'InputPanel1
        '
        Me.InputPanel1.Enabled = True
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(48, 216)
        Me.txtAddress.MaxLength = 255
        Me.txtAddress.Multiline = True
        Me.txtAddress.Size = New System.Drawing.Size(184, 48)
        Me.txtAddress.Text = ""
        Me.txtAddress.Visible = False
        '
        'lblAddress
        '
        Me.lblAddress.Location = New System.Drawing.Point(0, 216)
        Me.lblAddress.Size = New System.Drawing.Size(48, 36)
        Me.lblAddress.Text = "Address"
        Me.lblAddress.Visible = False
        '
        'txtCountry
        '
        Me.txtCountry.Location = New System.Drawing.Point(48, 268)
        Me.txtCountry.MaxLength = 255
        Me.txtCountry.Size = New System.Drawing.Size(184, 20)
        Me.txtCountry.Text = ""
        Me.txtCountry.Visible = False
        '
        'lblCountry
        '
        Me.lblCountry.Location = New System.Drawing.Point(0, 272)
        Me.lblCountry.Size = New System.Drawing.Size(44, 16)
        Me.lblCountry.Text = "Country"
        Me.lblCountry.Visible = False
        '
        'txtProjectManager
        '
        Me.txtProjectManager.Location = New System.Drawing.Point(92, 64)
        Me.txtProjectManager.MaxLength = 100
        Me.txtProjectManager.Size = New System.Drawing.Size(140, 20)
        Me.txtProjectManager.Text = ""
        Me.txtProjectManager.Visible = False
        '
        'txtProjectRate
        '
        Me.txtProjectRate.Location = New System.Drawing.Point(92, 88)
        Me.txtProjectRate.MaxLength = 4
        Me.txtProjectRate.Size = New System.Drawing.Size(92, 20)
        Me.txtProjectRate.Text = ""
        Me.txtProjectRate.Visible = False
        '
        'lblProjectManager
        '
        Me.lblProjectManager.Location = New System.Drawing.Point(0, 64)
        Me.lblProjectManager.Size = New System.Drawing.Size(52, 20)
        Me.lblProjectManager.Text = "Manager"
        Me.lblProjectManager.Visible = False
        '
        'lblHourlyRate
        '
        Me.lblHourlyRate.Location = New System.Drawing.Point(0, 88)
        Me.lblHourlyRate.Size = New System.Drawing.Size(88, 20)
        Me.lblHourlyRate.Text = "Hourly Rate"
        Me.lblHourlyRate.Visible = False
        '
        'cmbChargable
        '
        Me.cmbChargable.Items.Add("Chargable")
        Me.cmbChargable.Items.Add("Not chargable")
        Me.cmbChargable.Location = New System.Drawing.Point(60, 132)
        Me.cmbChargable.Size = New System.Drawing.Size(172, 21)
        Me.cmbChargable.Visible = False
        '
        'lblChargable
        '
        Me.lblChargable.Location = New System.Drawing.Point(2, 112)
        Me.lblChargable.Size = New System.Drawing.Size(230, 20)
        Me.lblChargable.Text = "By default new child jobs are:"
        Me.lblChargable.Visible = False
        '
        'frmAddItem
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.ClientSize = New System.Drawing.Size(234, 296)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblChargable)
        Me.Controls.Add(Me.cmbChargable)
        Me.Controls.Add(Me.lblProjectManager)
        Me.Controls.Add(Me.txtProjectRate)
        Me.Controls.Add(Me.txtProjectManager)
        Me.Controls.Add(Me.txtCountry)
        Me.Controls.Add(Me.lblAddress)
        Me.Controls.Add(Me.txtAddress)
        Me.Controls.Add(Me.chkCancel)
        Me.Controls.Add(Me.chkUpdateOnly)
        Me.Controls.Add(Me.txtItemType)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblCountry)
        Me.Controls.Add(Me.lblHourlyRate)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Add Item"

    End Sub

End Class
