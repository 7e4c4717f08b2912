' Lists archived clients and projects from the dataset shared through frmMain.BClass, and lets the
' user unarchive the checked entries. On load, LoadArchivedList fills the list view from the
' Clients and Projects tables. After the user confirms, the Unarchive button passes each checked
' entry's text and type to UnArchiveItem, sets Changed and rebuilds the list. The resize handler
' lays out the controls from the client size.
Imports BriveNor

Public Class Inactive

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Module level declarations "

    ''' <summary>
    ''' Taken from frmMain when the form is created; LoadArchivedList reads the Clients and Projects
    ''' tables through its DataManager.
    ''' </summary>
    Private bClass As BriveNorData = frmMain.BClass
    ''' <summary>
    ''' Becomes True after any confirmed unarchive, even when nothing was checked, so the code that
    ''' opened the form can read it after the form closes.
    ''' </summary>
    Public Changed As Boolean = False

#End Region


#Region " Resize form "

    Private Sub Inactive_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The list keeps a 4-pixel margin on each side and starts below the 52-pixel header band,
        ' leaving 26 pixels for the button row. For example, a 400x300 client area gives a list at
        ' 4,52 that is 392x222, with its bottom at 274, so the buttons sit at y 276.
        Me.lsvArchivedItems.Bounds = New Rectangle(4, 52, Me.ClientSize.Width - 8, Me.ClientSize.Height - 78)
        Me.cmdClose.Bounds = New Rectangle(Me.lsvArchivedItems.Right - 70, Me.lsvArchivedItems.Bottom + 2, 70, 20)
        ' Sits 74 pixels left of Close, which is its 70-pixel width plus a 4-pixel gap.
        Me.cmdUnarchive.Bounds = New Rectangle(Me.cmdClose.Left - 74, Me.lsvArchivedItems.Bottom + 2, 70, 20)

        Me.Label2.Bounds = New Rectangle(4, 0, Me.ClientSize.Width - 8, 52)
    End Sub

#End Region

#Region " Form Load procedures "

    Private Sub Inactive_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadArchivedList()
        Dim myFont As New Font("Tahoma", 8, FontStyle.Regular)
        Label2.Font = myFont

    End Sub

#End Region

#Region " Control Close event "

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Cursor.Current = Cursors.WaitCursor
        Me.Close()
        Cursor.Current = Cursors.Default
    End Sub


#End Region

#Region " Toggle listview view "

    Private Sub cmdToggle_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.lsvArchivedItems.View = View.Details Then
            Me.lsvArchivedItems.View = View.SmallIcon
        Else
            Me.lsvArchivedItems.View = View.Details
        End If
    End Sub

#End Region

#Region " Load Archived List "

    ''' <summary>
    ''' Clear removes the columns as well as the items, so the headers are rebuilt on every call,
    ''' and the method can run again after an unarchive without adding duplicate columns.
    ''' </summary>
    Private Sub LoadArchivedList()
        Dim drow As DataRow()
        Dim iCount As Integer
        Dim oItem As New ListViewItem
        Dim ohead As New ColumnHeader
        Dim StrDescription As String
        Dim aHeaders() As Object = {"Item", "Type", "Parent"}

        lsvArchivedItems.Clear()
        For iCount = 0 To 2
            ohead = New ColumnHeader()
            ohead.Text = aHeaders(iCount)
            If iCount = 2 Then
                ohead.Width = 60
            Else
                ohead.Width = 80
            End If
            Me.lsvArchivedItems.Columns.Add(ohead)
        Next

        'reset the clients table filter
        bClass.DataManager.dsProjects.Tables("Clients").Select()
        'add archived clients
        drow = bClass.DataManager.dsProjects.Tables("Clients").Select("archived=1")
        For iCount = 0 To drow.Length - 1
            oItem = New ListViewItem()
            StrDescription = drow(iCount)("clientname")
            oItem.Text = StrDescription
            ' Image 0 marks clients and image 1 marks projects; clients get no Parent subitem.
            oItem.ImageIndex = 0
            oItem.SubItems.Add("Client")
            Me.lsvArchivedItems.Items.Add(oItem)
        Next
        'add archived projects
        drow = bClass.DataManager.dsProjects.Tables("Projects").Select("archived=1")
        For iCount = 0 To drow.Length - 1
            Dim drParentRows() As DataRow
            oItem = New ListViewItem()
            StrDescription = drow(iCount)("projectname")
            oItem.Text = StrDescription
            oItem.ImageIndex = 1
            oItem.SubItems.Add("Project")
            ' Finds the project's parent client by clientid, matched as a quoted string, and shows
            ' the first match's name in the Parent column.
            drParentRows = bClass.DataManager.dsProjects.Tables("Clients").Select("clientid='" & drow(iCount)("clientid") & "'")
            StrDescription = drParentRows(0)("ClientName")
            oItem.SubItems.Add(StrDescription)
            Me.lsvArchivedItems.Items.Add(oItem)
        Next
    End Sub

#End Region

#Region " Unarchive checked items "

    Private Sub cmdUnarchive_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUnarchive.Click
        Dim dataClass As New BriveNorData()
        Dim oItem As ListViewItem
        'user prompt
        Dim result As Integer = MsgBox("Are you sure you want to unarchive all checked items?", MsgBoxStyle.YesNo, "Unarchive Checked Items")
        If result = MsgBoxResult.Yes Then
            'check all items in the listview for checked items and remove them
            For Each oItem In lsvArchivedItems.Items
                If oItem.Checked = True Then
                    'check the item type
                    If oItem.SubItems(1).Text = "Project" Then
                        dataClass.UnArchiveItem(BriveNor.BriveNorData.ObjectType.Project, oItem.Text)
                    Else
                        dataClass.UnArchiveItem(BriveNor.BriveNorData.ObjectType.Client, oItem.Text)
                    End If
                End If
            Next
            Changed = True
            ' Rebuilds the list so that entries that are no longer archived drop out of it.
            LoadArchivedList()
        End If

    End Sub

#End Region
End Class
