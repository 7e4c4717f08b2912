Partial Class Inactive
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lsvArchivedItems As System.Windows.Forms.ListView
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdUnarchive As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Inactive))
        Me.lsvArchivedItems = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdUnarchive = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        '
        'lsvArchivedItems
        '
        Me.lsvArchivedItems.CheckBoxes = True
        Me.lsvArchivedItems.SmallImageList = Me.ImageList1
        Me.lsvArchivedItems.View = System.Windows.Forms.View.Details
        '
        'ImageList1
        '
        Me.ImageList1.Images.Add(New System.Drawing.Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.client16.ico"), 16, 16))
        Me.ImageList1.Images.Add(New System.Drawing.Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.project16.ico"), 16, 16))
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
        'cmdClose
        '
        Me.cmdClose.Text = "Close"
        '
        'cmdUnarchive
        '
        Me.cmdUnarchive.Text = "Reactivate"
        '
        'Label2
        '
        Me.Label2.Text = "The following list displays projects and clients that have been marked inactive.  " & _
        "To reactivate an item, tick the corresponding box and tap the Reactivate button"
        '
        'Inactive
        '
        Me.ClientSize = New System.Drawing.Size(240, 280)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdUnarchive)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lsvArchivedItems)
        Me.Text = "Inactivate Items"

    End Sub

#End Region

End Class
