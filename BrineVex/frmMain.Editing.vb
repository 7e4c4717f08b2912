' Handles editing of the client, project, task and job tree on the main form. When the add/edit
' dialog closes, a client, project or task record is built from its fields, saved through BClass,
' and the matching tree node is then renamed or added. Cut stores the selected node's tag in the
' CopyObject field, and Paste reads it back to move or duplicate records under the newly selected
' node before reloading that node's children. A timer refreshes the text of running job nodes from
' the rounded current time, and SetParentIcons walks up the tree to switch ancestors between
' running and stopped icons. The file menu handlers pass a chosen .bpf path to DataMan, and
' ValidateFilePath checks a path's existence and size.
Imports BriveNor.BriveNorData
Imports BriveNor
Imports LormeVanAPI.LoadSaveSettings
Imports System.IO


Partial Public Class frmMain

    '
    ' This is the form used to display mobile clientside timesheet using either 
    '   job timers or to display job information from any other source
    '
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the last cut item: the node's object type, its tag, the action and whether it can
    ''' still be pasted. Cut fills it, and Paste reads it and marks a cut as unavailable once it has
    ''' been used.
    ''' </summary>
    Private CopyObject As CopyDataInfo

    ''' <summary>
    ''' Job detail form opened by ShowSelectedItemProperties for job nodes; the main form is hidden
    ''' while it is shown.
    ''' </summary>
    Private WithEvents frmJobDetails As frmJobDetails
    Public WithEvents DataMan As New BriveNor.BriveNorData.DataManager
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

    ''' <summary>
    ''' Runs when the add/edit dialog closes. The selected tree node gives the context. For a new
    ''' item it is the parent (the client for a project, the project for a task); for an edit it is
    ''' the item itself. The record is saved through BClass first, and only then is the tree changed
    ''' to match.
    ''' </summary>
    Private Sub AddForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AddForm.Closing
        Dim newNode As TreeNode
        Dim newType As ObjectType
        Dim newName As String
        Dim newClientDetails As ClientDetails
        Dim newTaskDetails As TaskDetails
        Dim ImageIndex As Integer
        Dim ParentDetails As TreeParentInfo
        ParentDetails = Nothing
        ' ParentDetails stays empty when nothing is selected or a job is selected. Job tags hold
        ' JobDetails rather than TreeParentInfo, so only non-job tags are cast here.
        If IsNothing(tvClients.SelectedNode) = False Then
            If BClass.GetObjectType(tvClients.SelectedNode.Tag) <> ObjectType.Job Then ParentDetails = DirectCast(tvClients.SelectedNode.Tag, TreeParentInfo)
        End If
        Dim boolNewItem As Boolean

        ' chkCancel marks a dismissed dialog, so nothing is saved and the tree is left as it was.
        If AddForm.chkCancel.Checked = True Then
            '
            ' The user clicked cancel
            '
            Exit Sub
        End If

        newName = AddForm.txtName.Text
        ' The dialog carries the object type as its numeric value in a text box. Any value other
        ' than a project or a task is handled as a client.
        newType = CInt(AddForm.txtItemType.Text)
        Select Case newType
            Case ObjectType.Project
                Dim newProject As New ProjectDetails
                ' When editing, the selected node is the project itself, so the client is its
                ' parent node; when adding, the selected node is the client. In both cases the
                ' client ID is found from the node's text.
                If AddForm.chkUpdateOnly.Checked Then
                    newProject.ClientID = BClass.GetClientID(tvClients.SelectedNode.Parent.Text)
                Else
                    newProject.ClientID = BClass.GetClientID(tvClients.SelectedNode.Text)
                End If
                ' Maps the combo text to the charge type. Any text not listed, including an empty
                ' box, becomes NonChargable.
                Select Case AddForm.cmbChargable.Text
                    Case "Chargable"
                        newProject.nonChargable = ChargableType.Chargable
                    Case "Pre Sales"
                        newProject.nonChargable = ChargableType.PreSales
                    Case "Operational"
                        newProject.nonChargable = ChargableType.Operational
                    Case Else
                        newProject.nonChargable = ChargableType.NonChargable
                End Select
                newProject.ProjectName = newName
                ' A rate that is not numeric, such as "abc" or an empty box, is stored as 0
                ' instead of raising a conversion error.
                If IsNumeric(AddForm.txtProjectRate.Text) = True Then
                    newProject.ProjectRate = CDbl(AddForm.txtProjectRate.Text)
                Else
                    newProject.ProjectRate = 0
                End If

                newProject.ProjectManager = AddForm.txtProjectManager.Text
                newProject.Archived = False
                ' An edit keeps the ID from the selected node's tag, while an add gets a fresh
                ' Guid and icon index 1 for the node added below. boolNewItem tells UpdateProject
                ' whether to insert or update.
                If AddForm.chkUpdateOnly.Checked = True Then
                    newProject.ProjectID = ParentDetails.ItemID
                    boolNewItem = False
                Else
                    newProject.ProjectID = PocketGuid.NewGuid()
                    boolNewItem = True
                    ImageIndex = 1
                End If
                BClass.UpdateProject(newProject, boolNewItem)
                ' Rebuilt so the node tag holds the saved project's ID, type and name. For an edit
                ' the ID is the same one read from the old tag.
                ParentDetails = Nothing
                With ParentDetails
                    .ItemID = newProject.ProjectID
                    .ItemType = ObjectType.Project
                    .Description = newProject.ProjectName
                End With
            Case ObjectType.Task
                Dim ThisTask As TaskDetails
                newTaskDetails = New TaskDetails
                newTaskDetails.TaskName = newName
                Select Case AddForm.cmbChargable.Text
                    Case "Chargable"
                        newTaskDetails.NonChargable = ChargableType.Chargable
                    Case "Pre Sales"
                        newTaskDetails.NonChargable = ChargableType.PreSales
                    Case "Operational"
                        newTaskDetails.NonChargable = ChargableType.Operational
                    Case Else
                        newTaskDetails.NonChargable = ChargableType.NonChargable
                End Select
                ' On an edit the stored task is read first, so the new record keeps its existing
                ' ProjectID and only the name and charge type come from the dialog.
                If AddForm.chkUpdateOnly.Checked = True Then
                    ThisTask = BClass.GetTaskDetails(ParentDetails.ItemID)
                    newTaskDetails.TaskID = ParentDetails.ItemID
                    newTaskDetails.ProjectID = ThisTask.ProjectID
                    BClass.UpdateTask(newTaskDetails, False)
                Else
                    ImageIndex = 2
                    ' For an add, the selected node is the project and its parent is the client.
                    ' Both names are turned into IDs to find the owning project.
                    newTaskDetails.ProjectID = BClass.GetProjectID(BClass.GetClientID(tvClients.SelectedNode.Parent.Text), tvClients.SelectedNode.Text)
                    newTaskDetails.TaskID = PocketGuid.NewGuid()
                    Select Case AddForm.cmbChargable.Text
                        Case "Chargable"
                            newTaskDetails.NonChargable = ChargableType.Chargable
                        Case "Pre Sales"
                            newTaskDetails.NonChargable = ChargableType.PreSales
                        Case "Operational"
                            newTaskDetails.NonChargable = ChargableType.Operational
                        Case Else
                            newTaskDetails.NonChargable = ChargableType.NonChargable
                    End Select
                    BClass.AddTask(newTaskDetails)
                    ' Tag for the new task node. On a task edit, ParentDetails is left holding the
                    ' selected node's tag, which the rename step below writes back.
                    ParentDetails = Nothing
                    With ParentDetails
                        .ItemID = newTaskDetails.TaskID
                        .ItemType = ObjectType.Task
                        .Description = newTaskDetails.TaskName
                    End With
                End If


            Case Else ' Client
                newClientDetails = New ClientDetails
                newClientDetails.ClientName = newName
                newClientDetails.ClientAddress = AddForm.txtAddress.Text
                newClientDetails.ClientCountry = AddForm.txtCountry.Text
                newClientDetails.Archived = False
                If AddForm.chkUpdateOnly.Checked = True Then
                    '
                    ' This is an update on an existing item
                    '
                    newClientDetails.ClientID = ParentDetails.ItemID
                    boolNewItem = False
                Else
                    '
                    ' This is an insert
                    '
                    If newClientDetails.Exists() = True Then
                        MsgBox("The specified client already exists.  You cannot add duplicate clients", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Duplicate Client")
                        Exit Sub
                    End If
                    newClientDetails.ClientID = PocketGuid.NewGuid()
                    boolNewItem = True
                    ' Only an added client gets a fresh tag here; an edited client keeps the tag
                    ' read from the selected node.
                    ParentDetails = Nothing
                    With ParentDetails
                        .ItemID = newClientDetails.ClientID
                        .ItemType = ObjectType.Client
                        .Description = newClientDetails.ClientName
                    End With
                End If
                BClass.updateClient(newClientDetails, boolNewItem)

        End Select
        ' An update changes the node text and the name in its tag. The node's position stays as it was.
        If AddForm.chkUpdateOnly.Checked Then
            '
            ' Updating the text black
            '
            tvClients.SelectedNode.Text = newName
            ParentDetails.Description = newName
            tvClients.SelectedNode.Tag = ParentDetails
        Else

            ' Projects and tasks are added as children of the selected node, which is their
            ' parent, and a client is added at the root. Index 4 is the selected-node icon used
            ' throughout this file.
            If newType <> ObjectType.Client Then
                newNode = tvClients.SelectedNode.Nodes.Add(newName)
                newNode.SelectedImageIndex = 4
                newNode.ImageIndex = ImageIndex
                tvClients.SelectedNode.Expand()
            Else
                ' BeginUpdate and EndUpdate hold off redrawing the tree while the root node is
                ' added.
                tvClients.BeginUpdate()
                newNode = tvClients.Nodes.Add(newName)
                newNode.SelectedImageIndex = 4
                newNode.Expand()
                tvClients.EndUpdate()
            End If
            ' Set after the branch so both kinds of new node get the tag built above; the new node
            ' then becomes the selection.
            newNode.Tag = ParentDetails
            tvClients.SelectedNode = newNode
        End If
        ' Turns the on-screen input panel off once the dialog's result has been applied.
        InputPanel1.Enabled = False

    End Sub

    ''' <summary>
    ''' Opens the detail view for the selected node. A job goes to the job detail form, which takes
    ''' the job record from the node tag and replaces the main form on screen. Clients, projects and
    ''' tasks go to GetNewItemForm with True. The wait cursor is reset on every path, including the
    ''' early exit.
    ''' </summary>
    Private Sub ShowSelectedItemProperties()

        Dim SelectedType As ObjectType

        Cursor.Current = Cursors.WaitCursor
        If IsNothing(tvClients.SelectedNode) Then
            Cursor.Current = Cursors.Default
            MsgBox("Nothing is selected, therefore, there is nothing to get the properties of!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Selection")
            Exit Sub
        End If
        SelectedType = BClass.GetObjectType(tvClients.SelectedNode.Tag)
        If SelectedType = ObjectType.Job Then
            frmJobDetails = New frmJobDetails
            frmJobDetails.jobDetails = DirectCast(tvClients.SelectedNode.Tag, BriveNorData.JobDetails)
            frmJobDetails.PopulateForm()
            frmJobDetails.Show()
            Me.Hide()
        Else
            GetNewItemForm(SelectedType, True)
        End If
        Cursor.Current = Cursors.Default

    End Sub


    ''' <summary>
    ''' Each editing action is reachable from two menu items (for instance mnuEditItem and
    ''' mnuEditItem2). Both handlers call the same routine, so behaviour changes belong in that
    ''' routine.
    ''' </summary>
    Private Sub mnuEditItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditItem.Click
        ShowSelectedItemProperties()
    End Sub


    Private Sub mnuDelete2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete2.Click
        DeleteSelectedItem()
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        DeleteSelectedItem()
    End Sub

    Private Sub mnuArchive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuArchive.Click
        ArchiveItem()
    End Sub

    Private Sub mnuArchive2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuArchive2.Click
        ArchiveItem()
    End Sub

    Private Sub mnuUnarchive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUnarchive.Click
        UnArchive()
    End Sub

    Private Sub mnuCopyJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyJob.Click
        CopyToNewJob()
    End Sub

    Private Sub mnuCopyJob2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyJob2.Click
        CopyToNewJob()
    End Sub

    Private Sub mnuCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCollapse.Click
        CollapseAll()
    End Sub

    Private Sub mnuExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExpand.Click
        ExpandAll()
    End Sub

    Private Sub mnuExpand2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExpand2.Click
        ExpandAll()
    End Sub

    Private Sub mnuCollapse2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCollapse2.Click
        CollapseAll()
    End Sub

    Private Sub mnuEditItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditItem2.Click
        ShowSelectedItemProperties()
    End Sub

    ''' <summary>
    ''' Looks up a client by exact name in the Clients table of the shared data set. Single quotes
    ''' are doubled so the filter expression stays valid: a name A'B becomes ClientName='A''B'. Only
    ''' a single matching row yields a Guid; with no match or several matches the function ends
    ''' without a Return, so the caller gets the default Guid.
    ''' </summary>
    Private Function GetClientID(ByVal ClientName As String) As Guid

        Dim sName As String
        Dim MyTable As DataTable
        MyTable = DataManager.dsProjects.Tables("Clients")
        Dim RowSet() As DataRow = MyTable.Select("ClientName='" & Replace(ClientName, "'", "''") & "'")
        If RowSet.Length = 1 Then
            sName = RowSet(0).Item("ClientID")
            Return New Guid(sName)
        End If

    End Function

    ''' <summary>
    ''' Finds a project by client and name. The client Guid is compared in its string form, and the
    ''' project name is quote-escaped as in GetClientID. The same single-row rule applies.
    ''' </summary>
    Private Function GetProjectID(ByVal ClientID As Guid, ByVal ProjectName As String) As Guid

        Dim sName As String = ClientID.ToString
        Dim MyTable As DataTable
        MyTable = DataManager.dsProjects.Tables("Projects")
        Dim RowSet() As DataRow = MyTable.Select("clientid='" & sName & "' and ProjectName='" & Replace(ProjectName, "'", "''") & "'")
        If RowSet.Length = 1 Then
            sName = RowSet(0).Item("ProjectID")
            Return New Guid(sName)
        End If

    End Function

    ''' <summary>
    ''' Looks up a task by its owning project and task name, following the same escaping and
    ''' single-match rule as the lookups above.
    ''' </summary>
    Private Function GetTaskID(ByVal ProjectID As Guid, ByVal TaskName As String) As Guid

        Dim MyString As String = ProjectID.ToString
        Dim MyTable As DataTable = DataManager.dsProjects.Tables("Tasks")
        Dim RowSet() As DataRow = MyTable.Select("projectid='" & MyString & "'" & " and " & "TaskName='" & Replace(TaskName, "'", "''") & "'")
        MyString = ""
        If RowSet.Length = 1 Then
            MyString = RowSet(0).Item("taskid")
            Return New Guid(MyString)
        End If

    End Function


    Private Sub mnuCut2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCut2.Click
        Cut()
    End Sub

    Private Sub mnuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCut.Click
        Cut()
    End Sub

    ''' <summary>
    ''' Stores the selected node's type and tag in CopyObject and removes the node from the tree at
    ''' once. The stored records themselves are not changed until Paste moves them. A node must be
    ''' selected, since its Tag is read first. ManageButtons runs once CopyObject has been filled.
    ''' </summary>
    Private Sub Cut()

        ' Clears any earlier cut before the new one is recorded.
        CopyObject = Nothing
        CopyObject.dataType = BClass.GetObjectType(tvClients.SelectedNode.Tag)
        CopyObject.copyData = tvClients.SelectedNode.Tag
        CopyObject.copyAction = CopyActionEnum.Cut
        CopyObject.copyStatus = CopyStatusEnum.Available
        ManageButtons()
        '
        ' Remove the item from the tree
        '
        tvClients.SelectedNode.Remove()

    End Sub

    Private Sub mnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPaste.Click
        Paste()
    End Sub

    Private Sub mnuPaste2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPaste2.Click
        Paste()
    End Sub

    ''' <summary>
    ''' Places the cut item under the selected node. That node's tag is read as a TreeParentInfo for
    ''' the new parent, so the target must be a client, project or task node. Jobs keep or change
    ''' their ID depending on the action. Tasks and projects are updated or duplicated through
    ''' BClass, and a new node is built and its children reloaded.
    ''' </summary>
    Private Sub Paste()

        Dim ParentDetails As TreeParentInfo = tvClients.SelectedNode.Tag
        Dim NodeDetails As TreeParentInfo
        Dim Copy_NodeDetails As TreeParentInfo
        Dim Copy_JobDetails As JobDetails
        Dim Source_TaskDetails As TaskDetails

        ' Job tags hold JobDetails and every other kind holds TreeParentInfo, so the stored tag is
        ' cast according to the recorded type.
        Select Case CopyObject.dataType
            Case ObjectType.Job
                Copy_JobDetails = DirectCast(CopyObject.copyData, BriveNorData.JobDetails)
            Case Else
                Copy_NodeDetails = DirectCast(CopyObject.copyData, TreeParentInfo)
        End Select

        Select Case CopyObject.dataType
            Case ObjectType.Job
                Copy_JobDetails = DirectCast(CopyObject.copyData, BriveNorData.JobDetails)
                Dim NewNode As TreeNode
                ' The node text is built from the job's stored duration and rest before the new
                ' parent is set.
                NewNode = tvClients.SelectedNode.Nodes.Add(BClass.GenerateJobString(Copy_JobDetails, Copy_JobDetails.Duration, Copy_JobDetails.Rest))
                NewNode.ImageIndex = 3
                NewNode.SelectedImageIndex = 4
                ' A cut keeps the JobID and only re-parents the existing record. A copy below gets
                ' a new JobID but keeps the source job's times, duration and rest. Both take the
                ' new parent.
                Copy_JobDetails.ParentID = ParentDetails.ItemID
                Copy_JobDetails.ParentType = ParentDetails.ItemType
                If CopyObject.copyAction = CopyActionEnum.Cut Then
                    '
                    ' We need to re-parent the job
                    '
                    BClass.ChangeJobTask(Copy_JobDetails.JobID, ParentDetails.ItemID, ParentDetails.ItemType)
                Else
                    '
                    ' This is a copy job
                    '
                    Copy_JobDetails.JobID = PocketGuid.NewGuid
                    BClass.AddJob(Copy_JobDetails)
                End If
                ' Tagged after the copy gets its new JobID, so the node is the copy and not the source.
                NewNode.Tag = Copy_JobDetails
            ' Moving a task only swaps its ProjectID and keeps its TaskID. A copy gets a new
            ' TaskID and takes the target project's charge type instead of its own.
            Case ObjectType.Task
                Dim Target_ProjectDetails As ProjectDetails
                '
                ' This is a cutnpaste to a different project, nothing else changes apart from the projectid
                '
                Source_TaskDetails = BClass.GetTaskDetails(Copy_NodeDetails.ItemID)
                Target_ProjectDetails = BriveNorData.GetProjectDetails(ParentDetails.ItemID)
                NodeDetails = Nothing
                With NodeDetails
                    .ItemType = ObjectType.Task
                    .Description = Source_TaskDetails.TaskName
                End With
                If CopyObject.copyAction = CopyActionEnum.Cut Then
                    NodeDetails.ItemID = Source_TaskDetails.TaskID
                    Source_TaskDetails.ProjectID = Target_ProjectDetails.ProjectID
                    BClass.UpdateTask(Source_TaskDetails, False)
                Else
                    '
                    ' This is a copy paste
                    '
                    NodeDetails.ItemID = PocketGuid.NewGuid
                    Source_TaskDetails.TaskID = NodeDetails.ItemID
                    Source_TaskDetails.ProjectID = Target_ProjectDetails.ProjectID
                    Source_TaskDetails.NonChargable = Target_ProjectDetails.nonChargable
                    BClass.AddTask(Source_TaskDetails)
                End If
                Dim NewNode As TreeNode
                NewNode = tvClients.SelectedNode.Nodes.Add(Source_TaskDetails.TaskName)
                NewNode.ImageIndex = 2
                NewNode.SelectedImageIndex = 4
                NewNode.Tag = NodeDetails
                ' Loads the jobs recorded under the ID now in NodeDetails; for a cut, that is the
                ' moved task's existing ID.
                GetChildJobs(NodeDetails.ItemID, NodeDetails.ItemType, NewNode)
            Case ObjectType.Project
                '
                ' This is a cutnpaste to a different client, requires copying of project, tasks and jobs
                '
                Dim Source_ProjectDetails As ProjectDetails
                Dim Target_ClientDetails As ClientDetails

                Target_ClientDetails = BriveNorData.GetClientDetails(ParentDetails.ItemID)
                Source_ProjectDetails = BriveNorData.GetProjectDetails(Copy_NodeDetails.ItemID)
                NodeDetails = Nothing
                With NodeDetails
                    .ItemType = ObjectType.Project
                    .Description = Source_ProjectDetails.ProjectName
                End With
                ' A cut keeps the project's ID and only points the project at the target client.
                If CopyObject.copyAction = CopyActionEnum.Cut Then
                    '
                    ' This is a cut n paste onto a new client
                    '
                    NodeDetails.ItemID = Source_ProjectDetails.ProjectID
                    Source_ProjectDetails.ClientID = Target_ClientDetails.ClientID
                    BClass.UpdateProject(Source_ProjectDetails, False)
                Else
                    '
                    ' This is a copy, so the project needs to be copied, as does all the associated data
                    '
                    Dim Copy_ProjectID As Guid
                    ' The old project ID is kept so its task rows can still be found after the
                    ' record takes its new ID. For example, project P with tasks T1 and T2 becomes
                    ' P2 with new tasks T1b and T2b, each carrying P2 as its ProjectID.
                    Copy_ProjectID = Source_ProjectDetails.ProjectID

                    NodeDetails.ItemID = PocketGuid.NewGuid()
                    Source_ProjectDetails.ProjectID = NodeDetails.ItemID
                    Source_ProjectDetails.ClientID = Target_ClientDetails.ClientID
                    BClass.AddProject(Source_ProjectDetails)

                    Dim MyTable As DataTable
                    MyTable = DataManager.dsProjects.Tables("Tasks")
                    Dim RowSet() As DataRow = MyTable.Select("projectid='" & Copy_ProjectID.ToString & "'")
                    Dim Row As Integer
                    Dim TaskID As String
                    ' Each task row under the old project is reloaded and added again with a new
                    ' TaskID under the new project. A project with no tasks gives an empty RowSet,
                    ' and the loop is skipped.
                    For Row = 0 To RowSet.Length - 1
                        TaskID = RowSet(Row).Item("taskID")
                        Source_TaskDetails = BClass.GetTaskDetails(New Guid(TaskID))
                        Source_TaskDetails.ProjectID = NodeDetails.ItemID
                        Source_TaskDetails.TaskID = PocketGuid.NewGuid
                        BClass.AddTask(Source_TaskDetails)
                    Next
                End If
                Dim NewNode As TreeNode
                NewNode = tvClients.SelectedNode.Nodes.Add(Source_ProjectDetails.ProjectName)
                NewNode.ImageIndex = 1
                NewNode.SelectedImageIndex = 4
                NewNode.Tag = NodeDetails
                ' Rebuilds the pasted project's children from storage: jobs directly under the
                ' project, then its task nodes. The branch is then expanded and selected.
                GetChildJobs(NodeDetails.ItemID, NodeDetails.ItemType, NewNode)
                BuildTaskNodes(NewNode)
                NewNode.ExpandAll()
                tvClients.SelectedNode = NewNode
        End Select
        ' A cut can be pasted only once, because afterwards the stored item is marked unavailable.
        ' A copy's status is not changed here.
        If CopyObject.copyAction = CopyActionEnum.Cut Then CopyObject.copyStatus = CopyStatusEnum.Unavailable
    End Sub


    Private Sub mnuRebuildTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRebuildTree.Click
        BuildClientLayer()
    End Sub
    ''' <summary>
    ''' Closes the input panel when the comments box loses focus, but only if the panel is open.
    ''' </summary>
    Private Sub txtComments_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComments.LostFocus

        If InputPanel1.Enabled Then
            InputPanel1.Enabled = False
        End If

    End Sub
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim splash As New frmSplash
        splash.Show()
        ' Loading starts once the window's handle is made: the loaders' events are then passed to
        ' this thread (Mono reports no InvokeRequired while Load runs inside the handle's creation).
        BeginInvoke(New MethodInvoker(AddressOf DataMan.InitializeSettings))

        If tvClients.Nodes.Count = 0 Then
        End If

    End Sub

    ''' <summary>
    ''' On OK, StartInProgress and DontArchive are set before ProjectFile, so both are already in
    ''' place when DataMan receives the new path. A cancelled dialog changes nothing.
    ''' </summary>
    Private Sub mnuFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileOpen.Click

        OpenFileDialog1.Filter = "BriveNor Project Files|*.bpf"
        OpenFileDialog1.FileName = "BriveNor.bpf"
        OpenFileDialog1.InitialDirectory = "\My Documents"
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Cursor.Current = Cursors.WaitCursor
            DataManager.StartInProgress = True
            With DataMan
                .DontArchive = False
                DataMan.ProjectFile = OpenFileDialog1.FileName
            End With
            Cursor.Current = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Updates the running and stopped icons on ParentNode and its ancestors after one of its items
    ''' starts or stops. Index 7 is the running icon, 1 a project, 2 a task, and 0 the client's
    ''' stopped icon. ParentNode must have a parent node, since its siblings are read from it.
    ''' RunningChildItems lets the caller report running items below ParentNode; these keep the
    ''' client marked running when a project stops.
    ''' </summary>
    Private Function SetParentIcons(ByVal ParentNode As TreeNode, ByVal SetStopped As Boolean, Optional ByVal RunningChildItems As Integer = 0) As Integer
        '
        ' Check children.  If any are running then set as running icon.
        '
        Dim SiblingNode As TreeNode
        Dim Details, SiblingDetails As TreeParentInfo
        Details = ParentNode.Tag
        Dim collActiveSiblings As New Collection

        ' Collects the siblings that still count as active. A non-job sibling counts only when
        ' stopping and it shows icon 7; a job sibling counts whenever its status is not Completed.
        ' Non-job siblings are compared by ID so that ParentNode itself is skipped.
        For Each SiblingNode In ParentNode.Parent.Nodes
            If BClass.GetObjectType(SiblingNode.Tag) <> BriveNorData.ObjectType.Job Then
                SiblingDetails = SiblingNode.Tag
                If SiblingDetails.ItemID.ToString <> Details.ItemID.ToString Then
                    '
                    ' The siblings are being checked, so if we want to set the item to stopped (not
                    ' working on anything) we have to check of there are any child nodes which are
                    ' running, because if there are, we dont set the parent to stopped
                    '
                    Dim nodeImageIndex As Integer
                    nodeImageIndex = SiblingNode.ImageIndex
                    If nodeImageIndex = 7 And SetStopped = True Then
                        '
                        ' This node is running a job and therefore reverting to stopped means
                        ' we would not change the icon, so do not examine the children
                        '
                        collActiveSiblings.Add(SiblingDetails.ItemID.ToString)
                    End If
                End If
            Else

                Dim SiblingJob As JobDetails
                SiblingJob = SiblingNode.Tag
                If SiblingJob.JobStatus <> BriveNorData.JobStatus.Completed Then
                    collActiveSiblings.Add(SiblingJob.JobID.ToString)
                End If
            End If
        Next

        ' For a project, stopping returns the client to the stopped icon only when nothing below
        ' or beside the project is active; starting marks both project and client as running.
        ' Example: stopping with RunningChildItems = 0 while another project shows 7 leaves the
        ' client at 7.
        Select Case BClass.GetObjectType(ParentNode.Tag)
            Case ObjectType.Project
                ParentNode.ImageIndex = 1
                If SetStopped Then
                    If RunningChildItems > 0 Or collActiveSiblings.Count > 0 Then
                        '
                        ' No need to set the parent node, as the child nodes are still working
                        '
                    Else
                        ParentNode.Parent.ImageIndex = 0
                    End If
                Else
                    ParentNode.ImageIndex = 7
                    ParentNode.Parent.ImageIndex = 7
                End If
            Case ObjectType.Task
                '
                ' The parent is a task, so the siblings will be tasks under the same project
                '
                ParentNode.ImageIndex = 2
                ' Stopping a task passes the check up to its project only if no sibling task or
                ' job is active. Starting marks task, project and client as running in one step.
                If SetStopped Then
                    If collActiveSiblings.Count = 0 Then SetParentIcons(ParentNode.Parent, SetStopped, RunningChildItems)
                Else
                    ParentNode.ImageIndex = 7
                    ParentNode.Parent.ImageIndex = 7
                    ParentNode.Parent.Parent.ImageIndex = 7
                End If
        End Select

    End Function

    Private Sub mnuNewFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewFile.Click

        SaveFileDialog1.Filter = "BriveNor Project Files|*.bpf"
        SaveFileDialog1.FileName = "BriveNor.bpf"
        SaveFileDialog1.InitialDirectory = "\My Documents"
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Cursor.Current = Cursors.WaitCursor
            tvClients.Nodes.Clear()
            DataMan.DontArchive = False
            If System.IO.Path.HasExtension(SaveFileDialog1.FileName) = False Then
                SaveFileDialog1.FileName = System.IO.Path.ChangeExtension(SaveFileDialog1.FileName, ".bpf")
            End If
            DataMan.ProjectFile = SaveFileDialog1.FileName
            Cursor.Current = Cursors.Default
        End If


    End Sub

    ''' <summary>
    ''' In Durations mode the tick only refreshes the running job nodes. In FullTimer mode it also
    ''' moves the end time box to the rounded current time and shows the elapsed time when the
    ''' selected job is in progress.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Select Case DataManager.Settings.EntryMethod
            Case TimeEntryMode.Durations
                ShowJobRunningTime()
            Case TimeEntryMode.FullTimer

                If IsNothing(tvClients.SelectedNode) = False Then
                    '
                    ' Item is selected
                    '
                    If BClass.GetObjectType(tvClients.SelectedNode.Tag) = ObjectType.Job Then
                        '
                        ' This item is a job
                        '
                        Dim selectedJob As JobDetails = tvClients.SelectedNode.Tag
                        If selectedJob.JobStatus = BriveNorData.JobStatus.InProgress Then
                            Dim rDateTime As BriveNorData.RoundedDateTime
                            rDateTime = BClass.RoundDateTime(Now, RoundingDirection.Forwards)
                            tbEndTime.Time = New TimeBoxControl.Time(rDateTime.HourAfterRounding, rDateTime.MinsAfterRounding)
                            ' Elapsed minutes less rest: a job started at 09:00 with 15 minutes of
                            ' rest shows 75 minutes at 10:30.
                            Dim lastDuration As TimeFormat = FormatDuration(DateDiff(DateInterval.Minute, selectedJob.StartTime, Now) - selectedJob.Rest)
                            lblSummary.Text = "Job in progress for " & lastDuration.FormatedDuration & " " & lastDuration.FormatString
                        End If
                    End If

                End If
                ShowJobRunningTime()
        End Select

    End Sub

    ''' <summary>
    ''' Refreshes every node in RunningNodes. For an in-progress job, the end time becomes today's
    ''' date at the current time rounded forward, and Duration becomes the whole minutes from start
    ''' to that end. Every node's text is regenerated and its record written back to the tag, so the
    ''' next tick reads the updated values.
    ''' </summary>
    Private Sub ShowJobRunningTime()

        Dim roundedEndTime As RoundedDateTime
        '
        ' This is the total update if nothing is selected.  It is only done on running jobs
        '
        roundedEndTime = BClass.RoundDateTime(Now(), RoundingDirection.Forwards)
        For Each MyNode As TreeNode In BriveNorData.RunningNodes
            Dim runningJob As JobDetails = MyNode.Tag
            If runningJob.JobStatus = BriveNorData.JobStatus.InProgress Then
                ' Example: a rounded time of 10:15 gives an end time of today at 10:15, and with a
                ' 09:00 start Duration becomes 75. Rest is passed separately to GenerateJobString.
                runningJob.EndTime = CDate(FormatDateTime((CDate(System.DateTime.Today & " " & FormatDateTime(CDate(roundedEndTime.HourAfterRounding & ":" & roundedEndTime.MinsAfterRounding), DateFormat.ShortTime))), DateFormat.GeneralDate))
                runningJob.Duration = DateDiff(DateInterval.Minute, runningJob.StartTime, runningJob.EndTime)
            End If
            MyNode.Text = BClass.GenerateJobString(runningJob, runningJob.Duration, runningJob.Rest)
            MyNode.Tag = runningJob
        Next

    End Sub

    Private Sub txtDuration_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDuration.LostFocus
        InputPanel1.Enabled = False
    End Sub

    ''' <summary>
    ''' Opens the on-screen input panel; txtDuration_LostFocus closes it again.
    ''' </summary>
    Private Sub txtDuration_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        InputPanel1.Enabled = True

    End Sub

    ''' <summary>
    ''' Checks that a data file exists and is small enough to load. 563200 bytes is 550 × 1024 and
    ''' 512000 is 500 × 1024, matching the messages. Example: a 540,000-byte file shows the
    ''' large-file notice but still returns ValidFile, while a 600,000-byte file returns Oversize.
    ''' The size messages always appear, but the missing-file message appears only when ShowErrors
    ''' is True.
    ''' </summary>
    Private Function ValidateFilePath(ByVal PathString As String, Optional ByVal ShowErrors As Boolean = False) As BriveNor.BriveNorData.DataFileLoadValidation

        '
        ' Does the file exist
        '
        If File.Exists(PathString) = True Then
            Dim FileDetails As New System.IO.FileInfo(PathString)
            ValidateFilePath = DataFileLoadValidation.ValidFile
            If FileDetails.Length > 563200 Then
                MsgBox("The data file being opened is over 550kb.  BriveNor cannot open files larger than 550kb in size.    This file will not be loaded", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "File too large")
                Return DataFileLoadValidation.Oversize
            ElseIf FileDetails.Length > 512000 Then
                MsgBox("The data file being opened is over 500kb.  To improve performance, please consider starting a new file", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Large File Detected")
            End If
        Else
            If ShowErrors = True Then
                MsgBox("The file " & PathString & " does not exist", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Path")
            End If
            ValidateFilePath = DataFileLoadValidation.InvalidFile
        End If

    End Function

End Class
