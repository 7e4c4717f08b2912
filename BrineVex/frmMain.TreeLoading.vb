' Builds and maintains the client tree on the main form, and reacts to the data manager's load
' events, the add and edit dialogs and the menu commands that touch the tree. Loading runs as a
' chain. When settings load, the project file name is handed to DataMan. When projects load, the
' root client nodes are built and the job file name is handed on unless an import is running. When
' jobs load, the description combo is filled and the job file setting is derived from the project
' file. Client nodes are built up front and deeper layers are added on demand; nodes carry a
' TreeParentInfo or JobDetails tag that the handlers read back to find the record behind the
' selection, and the project and task dialogs save through BClass and then patch the selected node
' in place.
Imports System.IO
Imports System.Data
Imports BriveNor
Imports BriveNor.BriveNorData

Imports Microsoft.VisualBasic.CompilerServices
Imports VB = Microsoft.VisualBasic

Imports System.ComponentModel

Imports System.math
Imports System.Threading
Imports System.net

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checked when the project file finishes loading: while it is True that handler does not go on
    ''' to assign the job file.
    ''' </summary>
    Dim ImportInProgress As Boolean
    ''' <summary>
    ''' Set to True when a loaded project file has no client rows, in which case the tree is left
    ''' unbuilt.
    ''' </summary>
    Dim FirstTime As Boolean

    ''' <summary>
    ''' Declared WithEvents so its Closed event can bring the main form back; a new instance
    ''' replaces it each time the summary window is opened.
    ''' </summary>
    Private WithEvents frmSummaries As frmSummaries
#Region " Windows Form Designer generated code "

    friend WithEvents tabFunction As System.Windows.Forms.TabControl

#Region " PPC Declarations "


#End Region
#End Region

#Region " Form Events "



    ''' <summary>
    ''' These menu items are switched off together by DisableGUI.
    ''' </summary>
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUnarchive As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSettings As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNewClient2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNewProject2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNewTask2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditItem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileOpenJobs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNewFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEntryMode As System.Windows.Forms.MenuItem

#End Region

    ''' <summary>
    ''' Refused while RunningJobs has any entry. Otherwise the setting is stored, the layout follows
    ''' through SetOrientation, and the two menu checks are swapped so only one is ticked.
    ''' </summary>
    Private Sub mnuEntryDurations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEntryDurations.Click
        If BriveNorData.RunningJobs.Count > 0 Then
            MsgBox("Please stop all running jobs before changing entry modes", MsgBoxStyle.Exclamation, "Jobs still running")
        Else
            BriveNorData.DataManager.Settings.EntryMethod = TimeEntryMode.Durations
            SetOrientation()
            mnuEntryFullTimer.Checked = False
            mnuEntryDurations.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' The running-jobs guard only applies when the current mode is already FullTimer; coming from
    ''' Durations the switch goes through. The setting is written before SetOrientation so the
    ''' layout follows the new mode.
    ''' </summary>
    Private Sub mnuEntryFullTimer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEntryFullTimer.Click
        If BriveNorData.DataManager.Settings.EntryMethod = TimeEntryMode.FullTimer Then
            If BriveNorData.RunningJobs.Count > 0 Then
                MsgBox("Please stop all running jobs before changing entry modes", MsgBoxStyle.Exclamation, "Jobs still running")
                Return
            End If
        End If
        BriveNorData.DataManager.Settings.EntryMethod = TimeEntryMode.FullTimer
        SetOrientation()
        mnuEntryDurations.Checked = False
        mnuEntryFullTimer.Checked = True
    End Sub

    ''' <summary>
    ''' RunningNodes is keyed by the job ID text. A second add for the same job makes Collection.Add
    ''' throw on the duplicate key; the empty Catch swallows it, so the node first registered for
    ''' that job stays.
    ''' </summary>
    Private Sub AddtoRunningNodes(ByVal jobid As Guid, ByVal tn As TreeNode)
        Try
            RunningNodes.Add(tn, jobid.ToString)
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Matches by comparing the tag's job ID text with the given ID, then removes by that same text
    ''' as the key, mirroring how AddtoRunningNodes stored it. An ID with no entry removes nothing.
    ''' </summary>
    Private Sub RemoveFromRunningNodes(ByVal Jobid As Guid)
        Dim jd As JobDetails
        For Each td As TreeNode In RunningNodes
            jd = CType(td.Tag, JobDetails)
            If jd.JobID.ToString = Jobid.ToString Then
                RunningNodes.Remove(Jobid.ToString)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces the collection with a new empty one instead of removing entries one by one.
    ''' </summary>
    Private Sub ClearRunningNodes()
        RunningNodes = New Collection
    End Sub
    ''' <summary>
    ''' Cycles the selection through RunningNodes in insertion order. With an uncompleted job
    ''' selected, it finds that job in the list and selects the node after it; if the job is last or
    ''' absent, or the selection is not a job, the first running node is chosen. Example: running A,
    ''' B, C with B selected gives C; with C selected the loop ends and A is chosen.
    ''' </summary>
    Private Sub mnuFindRunningJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFindRunningJob.Click
        If RunningJobs.Count > 0 Then
            Dim foundDeselectJob As Boolean = False
            Dim foundNewJob As Boolean = False
            Dim jd As JobDetails
            If Not IsNothing(tvClients.SelectedNode) Then
                If BClass.GetObjectType(tvClients.SelectedNode.Tag) = BriveNorData.ObjectType.Job Then
                    jd = CType(tvClients.SelectedNode.Tag, JobDetails)


                    If jd.JobStatus <> BriveNorData.JobStatus.Completed Then
                        Dim jd1 As JobDetails
                        For Each td As TreeNode In RunningNodes
                            jd1 = CType(td.Tag, JobDetails)
                            ' foundDeselectJob is set on the pass that meets the selected job, so
                            ' the next iteration is the one that takes over the selection.
                            If foundDeselectJob Then
                                tvClients.SelectedNode = td
                                foundNewJob = True
                                Return
                            ElseIf jd1.JobID.ToString = jd.JobID.ToString Then
                                foundDeselectJob = True
                            End If
                        Next
                    End If
                    If foundNewJob = False Then
                        For Each td As TreeNode In RunningNodes
                            tvClients.SelectedNode = td
                            Return
                        Next
                    End If
                Else
                    For Each td As TreeNode In RunningNodes
                        tvClients.SelectedNode = td
                        Return
                    Next
                End If
            Else
                ' With nothing selected there is no Return here, so each running node is selected
                ' in turn and the last one stays selected.
                For Each td As TreeNode In RunningNodes
                    tvClients.SelectedNode = td
                Next
            End If
        End If
    End Sub

    Private Sub mnuSummaries_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSummaries.Click
        OpenSummaryWindow()
    End Sub

    ''' <summary>
    ''' The summary and stats tabs are rebuilt every time they are shown, so they reflect data
    ''' changed since the last visit.
    ''' </summary>
    Private Sub tabFunction_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabFunction.SelectedIndexChanged
        If tabFunction.TabPages(tabFunction.SelectedIndex) Is Me.tabSummary Then
            BuildSummaryTab()
        ElseIf tabFunction.TabPages(tabFunction.SelectedIndex) Is Me.tabStats Then
            RefreshInfo()
        End If
    End Sub

    Private Sub cmdDetailSummary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDetailSummary.Click
        OpenSummaryWindow()
    End Sub


    ''' <summary>
    ''' The main form hides while the summary window is open; frmSummaries_Closed shows it again.
    ''' </summary>
    Private Sub OpenSummaryWindow()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        frmSummaries = New BrineVex.frmSummaries()
        frmSummaries.Show()
        Me.Hide()
    End Sub


    Private Sub cmdReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReports.Click
        ShowGraphs()
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only when attached with AddHandler.
    ''' </summary>
    Private Sub frmExport_Close(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Only acts when the dialog reports a change. It writes the edited job through
    ''' BClass.UpdateJob and then patches the selected node, so it relies on the selection still
    ''' being the job node that opened the dialog.
    ''' </summary>
    Private Sub frmJobDetails_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmJobDetails.Closed
        If frmJobDetails.chkHasChanged = True Then
            Dim j As JobDetails

            j = frmJobDetails.jobDetails

            BClass.UpdateJob(j)
            tvClients.SelectedNode.Tag = j
            ' Icon follows status: 6 for in progress, 5 for paused, 3 for any other status.
            Select Case j.JobStatus
                Case JobStatus.InProgress
                    tvClients.SelectedNode.ImageIndex = 6

                Case JobStatus.Paused
                    tvClients.SelectedNode.ImageIndex = 5

                Case Else
                    tvClients.SelectedNode.ImageIndex = 3

            End Select
            ' The node text is regenerated from the updated job, its duration and rest, and then
            ' CheckSelectedTask runs against the refreshed selection.
            tvClients.SelectedNode.Text = BClass.GenerateJobString(j, j.Duration, j.Rest)

            CheckSelectedTask()
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Me.Show()

    End Sub

    Private Sub frmSummaries_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmSummaries.Closed
        Me.Show()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' On close, saves the project described by the dialog unless it was cancelled. In update mode
    ''' the selected node is the project itself; otherwise it is the client that will own the new
    ''' project.
    ''' </summary>
    Private Sub frmProjectProperties_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles frmProjectProperties.Closing
        'save the project
        Dim CanExit As Boolean
        Dim UseIcon As Integer
        Dim isNew As Boolean
        Dim details As New TreeParentInfo

        ' Job nodes carry JobDetails rather than TreeParentInfo, so their tag is not cast and
        ' details stays an empty TreeParentInfo.
        If Not (IsNothing(tvClients.SelectedNode)) Then
            If BClass.GetObjectType(tvClients.SelectedNode.Tag) <> BriveNorData.ObjectType.Job Then
                details = CType(tvClients.SelectedNode.Tag, TreeParentInfo)
            End If
        End If

        If frmProjectProperties.chkCancel.Checked = True Then
            CanExit = True
        Else

            Dim projName As String
            projName = frmProjectProperties.txtName.Text
            Dim proj1 As New ProjectDetails

            ' The client is looked up by a node's display text: the project's parent in update
            ' mode, the selected client node when adding. The lookup depends on that text matching
            ' the stored client name.
            If frmProjectProperties.chkUpdateOnly.Checked Then
                proj1.ClientID = BClass.GetClientID(tvClients.SelectedNode.Parent.Text)
            Else
                proj1.ClientID = BClass.GetClientID(tvClients.SelectedNode.Text)
            End If


            ' Matching is on exact combo text. Anything other than the three listed strings is
            ' stored as ChargableType.NonChargable.
            Select Case frmProjectProperties.cmbChargable.Text
                Case "Chargable"
                    proj1.nonChargable = ChargableType.Chargable
                Case "Pre Sales"
                    proj1.nonChargable = ChargableType.PreSales
                Case "Operational"
                    proj1.nonChargable = ChargableType.Operational
                Case Else
                    proj1.nonChargable = ChargableType.NonChargable
            End Select
            proj1.ProjectName = projName
            ' Non-numeric rate or budget text, including an empty box, is stored as 0 rather than
            ' rejected.
            If IsNumeric(frmProjectProperties.txtProjectRate.Text) Then
                proj1.ProjectRate = CDbl(frmProjectProperties.txtProjectRate.Text)
            Else
                proj1.ProjectRate = 0
            End If
            If IsNumeric(frmProjectProperties.txtBudgetHours.Text) Then
                proj1.BudgetHours = CDbl(frmProjectProperties.txtBudgetHours.Text)
            Else
                proj1.BudgetHours = 0
            End If
            proj1.ProjectManager = frmProjectProperties.txtProjectManager.Text
            proj1.Archived = False


            ' An update keeps the ID of the selected project node; a new project is checked for a
            ' duplicate first, then given a fresh ID and the project icon.
            If frmProjectProperties.chkUpdateOnly.Checked = True Then
                proj1.ProjectID = details.ItemID
                isNew = False
            Else
                ' On a duplicate the handler returns before anything is written, so the tree and
                ' the data stay unchanged.
                If proj1.Exists Then
                    MsgBox("The specified project already exists for the specified client.  You cannot have duplicate projects!", MsgBoxStyle.Exclamation, "Duplicate Project")
                    Exit Sub
                End If
                proj1.ProjectID = PocketGuid.NewGuid
                isNew = True
                UseIcon = 1 'project icon.
            End If
            BClass.UpdateProject(proj1, isNew)

            ' The tag is rebuilt from the saved project so the node's ID, type and description
            ' match what was written.
            details = New TreeParentInfo
            details.ItemID = proj1.ProjectID
            details.ItemType = BriveNorData.ObjectType.Project
            details.Description = proj1.ProjectName

            ' An update renames the selected node in place; a new project becomes a child of the
            ' selected client node and is then selected.
            If frmProjectProperties.chkUpdateOnly.Checked Then
                tvClients.SelectedNode.Text = projName
                tvClients.SelectedNode.Tag = details
            Else
                tvClients.BeginUpdate()
                Dim t As TreeNode
                t = tvClients.SelectedNode.Nodes.Add(projName)
                t.ImageIndex = UseIcon
                ' Index 4 is the selected image that this form gives to client, project and task
                ' nodes alike.
                t.SelectedImageIndex = 4
                t.Expand()
                tvClients.EndUpdate()

                t.Tag = details
                tvClients.SelectedNode = t
            End If

            InputPanel1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Prunes nodes with nothing beneath them, bottom up. Called with no argument it walks the
    ''' client roots, recursing first so their projects are pruned before the client's own count is
    ''' tested.
    ''' </summary>
    Private Sub FilterChildlessNodes(Optional ByVal startNode As TreeNode = Nothing)
        ' Nodes are gathered here and removed after the loop, so no Nodes collection is changed
        ' while it is being enumerated.
        Dim nodesToFiter As Collection = New Collection
        If IsNothing(startNode) Then
            For Each t As TreeNode In tvClients.Nodes
                If t.Nodes.Count <> 0 Then
                    FilterChildlessNodes(t)

                End If
                ' The count is read again after the recursion. Example: a client whose only
                ' project has one task with no jobs loses the task, then the project, and is then
                ' removed itself. A client whose project nodes were never built also has no
                ' children and is removed.
                If t.Nodes.Count = 0 Then nodesToFiter.Add(t)
            Next
        Else
            For Each t As TreeNode In startNode.Nodes
                ' Below a client only project and task nodes are candidates; job nodes and any
                ' other type fall outside the Select and are kept.
                Select Case BClass.GetObjectType(t.Tag)
                    Case BriveNorData.ObjectType.Project
                        If t.Nodes.Count <> 0 Then
                            FilterChildlessNodes(t)
                        End If
                        If t.Nodes.Count = 0 Then nodesToFiter.Add(t)
                    Case BriveNorData.ObjectType.Task
                        If t.Nodes.Count = 0 Then
                            nodesToFiter.Add(t)
                        End If
                End Select
            Next
        End If
        For Each t As TreeNode In nodesToFiter
            t.Remove()

        Next


    End Sub

    ''' <summary>
    ''' Turning the filter off rebuilds the client layer from the data, since pruning removed nodes
    ''' from the tree; turning it on prunes the tree already shown. In both branches the changed
    ''' settings object is assigned back to DataManager.Settings.
    ''' </summary>
    Private Sub mnuQuickFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuQuickFilter.Click
        Dim s As BriveNorData.UserPreferences
        s = DataManager.Settings
        If mnuQuickFilter.Checked Then
            mnuQuickFilter.Checked = False
            s.HideInactiveInTree = False
            DataManager.Settings = s
            BuildClientLayer()


        Else
            mnuQuickFilter.Checked = True

            s.HideInactiveInTree = True
            DataManager.Settings = s
            FilterChildlessNodes()

        End If
    End Sub

    ''' <summary>
    ''' Follows the project dialog's save for tasks, with two differences: an update starts from the
    ''' stored task so fields the dialog does not edit keep their values, and a change of chargeable
    ''' type reloads the task's job nodes.
    ''' </summary>
    Private Sub frmTaskDetails_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles frmTaskDetails.Closing
        'save the Task
        Dim CanExit As Boolean
        Dim UseIcon As Integer
        Dim isNew As Boolean
        Dim chargableStatusHasChanged As Boolean = False
        ' Compares the combo text captured when the dialog opened with the text selected now.
        If frmTaskDetails.ChargableStatusOnStart <> frmTaskDetails.cmbChargable.Text Then
            chargableStatusHasChanged = True

        End If
        Dim details As New TreeParentInfo
        If Not (IsNothing(tvClients.SelectedNode)) Then

            If BClass.GetObjectType(tvClients.SelectedNode.Tag) <> BriveNorData.ObjectType.Job Then
                details = CType(tvClients.SelectedNode.Tag, TreeParentInfo)
            End If
        End If

        If frmTaskDetails.chkCancel.Checked = True Then
            CanExit = True
        Else

            Dim TaskName As String
            TaskName = frmTaskDetails.txtName.Text

            Dim task1 As New TaskDetails
            If frmTaskDetails.chkUpdateOnly.Checked Then
                task1 = BClass.GetTaskDetails(details.ItemID)
            Else
                ' When adding, the selected node is the project, so its ItemID becomes the new
                ' task's ProjectID.
                task1.ProjectID = details.ItemID
            End If


            ' Same mapping as for projects: only the exact texts Chargable, Pre Sales and
            ' Operational are recognised, and anything else becomes NonChargable.
            Select Case frmTaskDetails.cmbChargable.Text
                Case "Chargable"
                    task1.NonChargable = ChargableType.Chargable
                Case "Pre Sales"
                    task1.NonChargable = ChargableType.PreSales
                Case "Operational"
                    task1.NonChargable = ChargableType.Operational

                Case Else
                    task1.NonChargable = ChargableType.NonChargable

            End Select

            task1.TaskName = TaskName


            If frmTaskDetails.chkUpdateOnly.Checked = True Then
                task1.TaskID = details.ItemID
                isNew = False
            Else
                If task1.Exists Then
                    MsgBox("The specified task already exists for the specified project.  You cannot have duplicate tasks!", MsgBoxStyle.Exclamation, "Duplicate Task")
                    Exit Sub
                End If
                task1.TaskID = PocketGuid.NewGuid
                isNew = True
                UseIcon = 2 'task icon.
            End If
            BClass.UpdateTask(task1, isNew)


            details = New TreeParentInfo
            details.ItemID = task1.TaskID
            details.ItemType = BriveNorData.ObjectType.Task
            details.Description = task1.TaskName

            If frmTaskDetails.chkUpdateOnly.Checked Then
                tvClients.SelectedNode.Text = TaskName
                tvClients.SelectedNode.Tag = details
                ' The task's job nodes are cleared and reloaded through GetChildJobs, so they are
                ' rebuilt from the data after the chargeable type changed.
                If chargableStatusHasChanged Then
                    tvClients.SelectedNode.Nodes.Clear()
                    GetChildJobs(task1.TaskID, BriveNorData.ParentType.Task, tvClients.SelectedNode)
                End If
            Else

                tvClients.BeginUpdate()
                Dim t As TreeNode
                t = tvClients.SelectedNode.Nodes.Add(TaskName)
                t.ImageIndex = UseIcon
                t.SelectedImageIndex = 4
                t.Expand()
                tvClients.EndUpdate()

                t.Tag = details
                tvClients.SelectedNode = t
            End If


            InputPanel1.Enabled = False

            ' Unlike the project handler, this one also shows the main form and resets the cursor
            ' after a save.
            Me.Show()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub


    Private Sub mnuCopyItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopyItem2.Click
        CopyItem()

    End Sub

    Private Sub mnuCopyItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopyItem.Click
        CopyItem()

    End Sub


    Private Sub mnuReport_Click(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    ''' <summary>
    ''' Locks the tree and the file, entry-mode, new, edit and copy commands, and removes the tree's
    ''' context menu.
    ''' </summary>
    Private Sub DisableGUI()
        If Not (IsNothing(Me.tvClients)) Then
            tvClients.Enabled = False
        End If
        tvClients.ContextMenu = Nothing
        If Not (IsNothing(Me.tbStartTime)) Then
            tbStartTime.Enabled = True
        End If
        If Not (IsNothing(Me.tbEndTime)) Then
            tbEndTime.Enabled = False

        End If
        If Not (IsNothing(Me.txtDuration)) Then
            txtDuration.Enabled = False
        End If
        mnuSettings.Enabled = False
        mnuUnarchive.Enabled = False
        mnuImport.Enabled = False
        mnuNewFile.Enabled = False
        mnuFileOpen.Enabled = False
        mnuFileOpenJobs.Enabled = False
        mnuEntryMode.Enabled = False
        mnuNew.Enabled = False
        mnuNewClient2.Enabled = False
        mnuNewProject2.Enabled = False
        mnuNewTask2.Enabled = False
        mnuEditItem.Enabled = False
        mnuEditItem2.Enabled = False
        mnuSubCopy2.Enabled = False
        mnuSubCopy.Enabled = False

    End Sub
    ''' <summary>
    ''' First link of the load chain: the settings are applied, then the project file named in them
    ''' is handed to DataMan, then CheckExpiry runs.
    ''' </summary>
    Private Sub DataMan_SettingsFileLoaded() Handles DataMan.SettingsFileLoaded
        ApplySettings(False)
        DataMan.ProjectFile = BriveNor.BriveNorData.DataManager.Settings.ProjectFile
        CheckExpiry()
    End Sub

    Private Sub DataMan_ProjectFileLoaded() Handles DataMan.ProjectFileLoaded
        ' Raised on the loader's thread: the tree is only touched on the window's own.
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf DataMan_ProjectFileLoaded))
            Return
        End If

        ' BeginUpdate and EndUpdate bracket the whole handler so the tree repaints once after the
        ' client layer is built.
        tvClients.BeginUpdate()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' A project file with no client rows marks the first run and leaves the tree empty instead
        ' of building it.
        If BriveNor.BriveNorData.DataManager.dsProjects.Tables("Clients").Rows.Count = 0 Then
            'empty file!
            FirstTime = True
        Else
            BuildClientLayer()
        End If
        ' The job file is only assigned when no import is in progress; otherwise the chain stops
        ' at the project file.
        If Me.ImportInProgress = False Then
            DataMan.JobFile = BriveNor.BriveNorData.DataManager.Settings.JobFile
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        tvClients.EndUpdate()
    End Sub

    Private Sub DataMan_JobFileLoaded() Handles DataMan.JobFileLoaded
        ' Raised on the loader's thread: the tree is only touched on the window's own.
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf DataMan_JobFileLoaded))
            Return
        End If
        Try
            If BriveNor.BriveNorData.DataManager.Settings.DescriptionUseCombo Then
                PopulateDescriptionCombo()
            End If

        Catch ex As Exception
            ' On failure the form is asked to close, but the steps after the Try block still run
            ' in this call.
            MsgBox("An error occured loading the job file. For further assistance, please email support@timetracker.example." & vbCrLf & "The error message if any will appear below:" & ex.Message, MsgBoxStyle.Critical, "Initialization Error")
            Close()
        End Try

        ' StartInProgress is cleared once the job file has loaded, so that the assignment below
        ' saves the settings: the files loaded are the ones opened at the next start.
        BriveNor.BriveNorData.DataManager.StartInProgress = False
        ' The job file path is the project path with .bpf replaced by .bjf, so work.bpf becomes
        ' work.bjf. Replace compares case-sensitively by default, so an upper-case .BPF extension
        ' is left as it is.
        BriveNor.BriveNorData.DataManager.Settings.JobFile = Replace(DataMan.ProjectFile, ".bpf", ".bjf")
        DataMan.GetArchivedJobs()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' The filter compares jobstatus with the numeric text of JobStatus.InProgress, so paused jobs are not
    ''' picked up. Each running job is traced back to its project and client: through its task when
    ''' the parent is a task, otherwise directly.
    ''' </summary>
    Private Sub CheckRunningJobs()
        Dim dRows() As DataRow
        ' DataTable.Select applies the filter expression to the Jobs table and returns the
        ' matching rows, an empty array when no job is running.
        dRows = DataManager.dsJobData.Tables("Jobs").Select("jobstatus=" & CType(JobStatus.InProgress, String))

        If dRows.Length > 0 Then
            Dim dr As DataRow
            Dim client As ClientDetails, jd As JobDetails, pd As ProjectDetails
            Dim lookingInto As TreeNode
            Dim tni As New TreeParentInfo
            Dim td As TaskDetails
            Dim projectNode As TreeNode, taskInfo As TreeParentInfo
            For Each dr In dRows
                ' The parent may be a project or a task. A task is resolved to its project and the
                ' project to its client, so either way pd and client are set for the tree search
                ' below.
                jd = BClass.MakeJobFromRow(dr)
                'Get the client ID
                If jd.ParentType = BriveNorData.ObjectType.Project Then
                    pd = BriveNorData.GetProjectDetails(jd.ParentID)
                    client = BriveNorData.GetClientDetails(pd.ClientID)
                Else
                    ' this is a task: so get the  task
                    td = BClass.GetTaskDetails(jd.ParentID)
                    pd = BriveNorData.GetProjectDetails(td.ProjectID)
                    client = BriveNorData.GetClientDetails(pd.ClientID)
                End If

                ' Every root node is scanned, even after the client is found. Roots built by
                ' BuildClientLayer carry a TreeParentInfo tag, which this cast relies on.
                For Each lookingInto In tvClients.Nodes
                    tni = CType(lookingInto.Tag, TreeParentInfo)
                    If tni.ItemID.Equals(client.ClientID) AndAlso lookingInto.Nodes.Count = 0 Then
                        ' A running job whose parent is a project only causes its client's project
                        ' nodes to be built, once. Nothing below the project is loaded for it.
                        BuildProjectNodes(lookingInto)
                    End If

                    ' Only the project nodes of the matching client can match pd.ProjectID; for
                    ' other clients this loop has no effect.
                    For Each projectNode In lookingInto.Nodes
                        tni = CType(projectNode.Tag, TreeParentInfo)
                        If tni.ItemID.Equals(pd.ProjectID) Then
                            If jd.ParentType = BriveNorData.ObjectType.Task Then
                                'get the tasks for this project.
                                For Each taskNode As TreeNode In projectNode.Nodes
                                    ' Jobs attached straight to the project sit beside the task
                                    ' nodes; their tag is JobDetails, so they are skipped before
                                    ' the TreeParentInfo cast.
                                    If BClass.GetObjectType(taskNode.Tag) = BriveNorData.ObjectType.Job Then Continue For
                                    taskInfo = CType(taskNode.Tag, TreeParentInfo)
                                    If taskInfo.ItemID.Equals(jd.ParentID) Then
                                        'We found our job!! Each task's jobs are loaded once.
                                        If taskNode.Nodes.Count = 0 Then GetChildJobs(jd.ParentID, jd.ParentType, taskNode)
                                        Exit For

                                    End If
                                Next

                            End If
                        End If
                    Next
                Next

            Next

        End If
    End Sub

    ''' <summary>
    ''' Builds only the top layer: one node per unarchived client, sorted by name. Setting Sort and
    ''' RowFilter on DefaultView changes the table's shared default view, so anything else reading
    ''' that view sees the same order and filter.
    ''' </summary>
    Private Sub BuildClientLayer()
        tvClients.BeginUpdate()
        tvClients.Nodes.Clear()
        BriveNor.BriveNorData.DataManager.dsProjects.Tables("Clients").DefaultView.Sort = "ClientName"
        BriveNor.BriveNorData.DataManager.dsProjects.Tables("Clients").DefaultView.RowFilter = "Archived=0"
        If BriveNor.BriveNorData.DataManager.dsProjects.Tables("Clients").DefaultView.Count > 0 Then
            Dim drv As DataRowView
            Dim t As TreeNode
            For Each drv In BriveNor.BriveNorData.DataManager.dsProjects.Tables("Clients").DefaultView
                t = Me.NodeFromClient(ClientFromRow(drv.Row, True))
                ' Rows for which no node is produced are skipped rather than added as empty nodes.
                If Not IsNothing(t) Then
                    tvClients.Nodes.Add(t)
                End If
            Next
        End If
        tvClients.EndUpdate()
    End Sub

    ''' <summary>
    ''' Returns Nothing for a missing client so BuildClientLayer can skip it. The tag records the
    ''' client's ID and type so later handlers can find the record behind the node.
    ''' </summary>
    Private Function NodeFromClient(ByVal Client As ClientDetails) As TreeNode
        If IsNothing(Client) Then Return Nothing
        Dim t As New TreeNode(Client.ClientName)
        Dim tInfo As New TreeParentInfo
        t.ImageIndex = 0
        t.SelectedImageIndex = 4

        tInfo.Description = Client.ClientName
        tInfo.ItemID = Client.ClientID
        tInfo.ItemType = BriveNorData.ObjectType.Client

        t.Tag = tInfo
        Return t
    End Function

    ''' <summary>
    ''' Builds a project node the same way NodeFromClient builds a client node, with image 1. Unlike
    ''' NodeFromClient there is no Nothing check, so a project must be supplied.
    ''' </summary>
    Private Function NodeFromProject(ByVal Project As ProjectDetails) As TreeNode
        Dim ProjectTree As New TreeNode(Project.ProjectName)
        Dim Details As New TreeParentInfo

        ProjectTree.ImageIndex = 1
        ProjectTree.SelectedImageIndex = 4

        Details.Description = Project.ProjectName
        Details.ItemID = Project.ProjectID
        Details.ItemType = BriveNorData.ObjectType.Project

        ProjectTree.Tag = Details
        Return ProjectTree
    End Function


End Class
