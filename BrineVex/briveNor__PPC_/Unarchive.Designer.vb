Imports BrineVex
Namespace Global.briveNor__PPC_
Partial Class Unarchive
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lsvArchivedItems As System.Windows.Forms.ListView
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdUnarchive As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Unarchive))
        Me.lsvArchivedItems = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdUnarchive = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        '
        'lsvArchivedItems
        '
        Me.lsvArchivedItems.CheckBoxes = True
        Me.lsvArchivedItems.Location = New System.Drawing.Point(4, 74)
        Me.lsvArchivedItems.Size = New System.Drawing.Size(234, 180)
        Me.lsvArchivedItems.SmallImageList = Me.ImageList1
        Me.lsvArchivedItems.View = System.Windows.Forms.View.Details
        '
        'ImageList1
        '
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Unarchive"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(8, 0)
        Me.Label1.Size = New System.Drawing.Size(152, 16)
        Me.Label1.Text = "Archived Items"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(176, 256)
        Me.cmdClose.Size = New System.Drawing.Size(60, 20)
        Me.cmdClose.Text = "Close"
        '
        'cmdUnarchive
        '
        Me.cmdUnarchive.Location = New System.Drawing.Point(104, 256)
        Me.cmdUnarchive.Size = New System.Drawing.Size(70, 20)
        Me.cmdUnarchive.Text = "Unarchive"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 24)
        Me.Label2.Size = New System.Drawing.Size(224, 40)
        Me.Label2.Text = "The following list displays projects for clients that have not been archived and " & _
        "clients that have been archived."
        '
        'Unarchive
        '
        Me.ClientSize = New System.Drawing.Size(240, 280)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdUnarchive)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lsvArchivedItems)
        Me.Text = "Unarchive"

    End Sub

End Class
End Namespace
