Imports System.Windows.Forms
Imports BriveNor.BriveNorData
Imports LormeVanAPI
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuFileMenu = New System.Windows.Forms.MenuItem
        Me.mnuFileNew = New System.Windows.Forms.MenuItem
        Me.mnuNewFile = New System.Windows.Forms.MenuItem
        Me.mnuNewClient2 = New System.Windows.Forms.MenuItem
        Me.mnuNewProject2 = New System.Windows.Forms.MenuItem
        Me.mnuNewTask2 = New System.Windows.Forms.MenuItem
        Me.mnuFileOpen = New System.Windows.Forms.MenuItem
        Me.mnuFileOpenJobs = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuEditMenu = New System.Windows.Forms.MenuItem
        Me.mnuFind = New System.Windows.Forms.MenuItem
        Me.mnuFindRunningJob = New System.Windows.Forms.MenuItem
        Me.mnuSubCopy2 = New System.Windows.Forms.MenuItem
        Me.mnuCopyJob2 = New System.Windows.Forms.MenuItem
        Me.mnuCopyItem2 = New System.Windows.Forms.MenuItem
        Me.mnuCut2 = New System.Windows.Forms.MenuItem
        Me.mnuPaste2 = New System.Windows.Forms.MenuItem
        Me.mnuDelete2 = New System.Windows.Forms.MenuItem
        Me.mnuEditItem = New System.Windows.Forms.MenuItem
        Me.mnuViewMenu = New System.Windows.Forms.MenuItem
        Me.mnuExpand2 = New System.Windows.Forms.MenuItem
        Me.mnuCollapse2 = New System.Windows.Forms.MenuItem
        Me.mnuQuickFilter = New System.Windows.Forms.MenuItem
        Me.mnuRebuildTree = New System.Windows.Forms.MenuItem
        Me.mnuToolsMenu = New System.Windows.Forms.MenuItem
        Me.mnuEntryMode = New System.Windows.Forms.MenuItem
        Me.mnuEntryFullTimer = New System.Windows.Forms.MenuItem
        Me.mnuEntryDurations = New System.Windows.Forms.MenuItem
        Me.mnuArchive2 = New System.Windows.Forms.MenuItem
        Me.mnuUnarchive = New System.Windows.Forms.MenuItem
        Me.mnuExport = New System.Windows.Forms.MenuItem
        Me.mnuSummaries = New System.Windows.Forms.MenuItem
        Me.mnuSettings = New System.Windows.Forms.MenuItem
        Me.mnuHelpMenu = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuNew = New System.Windows.Forms.MenuItem
        Me.mnuNewClient = New System.Windows.Forms.MenuItem
        Me.mnuNewProject = New System.Windows.Forms.MenuItem
        Me.mnuNewTask = New System.Windows.Forms.MenuItem
        Me.mnuSubCopy = New System.Windows.Forms.MenuItem
        Me.mnuCopyJob = New System.Windows.Forms.MenuItem
        Me.mnuCopyItem = New System.Windows.Forms.MenuItem
        Me.mnuCut = New System.Windows.Forms.MenuItem
        Me.mnuPaste = New System.Windows.Forms.MenuItem
        Me.mnuDelete = New System.Windows.Forms.MenuItem
        Me.mnuArchive = New System.Windows.Forms.MenuItem
        Me.mnuCollapse = New System.Windows.Forms.MenuItem
        Me.mnuExpand = New System.Windows.Forms.MenuItem
        Me.mnuEditItem2 = New System.Windows.Forms.MenuItem
        Me.mnuReports = New System.Windows.Forms.MenuItem
        Me.mnuImport = New System.Windows.Forms.MenuItem
        Me.tabFunction = New System.Windows.Forms.TabControl
        Me.tvClients = New System.Windows.Forms.TreeView
        Me.tabEntry = New System.Windows.Forms.TabPage
        Me.ctxTasks = New System.Windows.Forms.ContextMenu
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.pgbMain = New System.Windows.Forms.ProgressBar
        Me.mnuProjectReport = New System.Windows.Forms.MenuItem
        Me.lblSummary = New System.Windows.Forms.Label
        Me.tabSummary = New System.Windows.Forms.TabPage
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Timer1 = New System.Windows.Forms.Timer
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuFileMenu)
        Me.MainMenu1.MenuItems.Add(Me.mnuEditMenu)
        Me.MainMenu1.MenuItems.Add(Me.mnuViewMenu)
        Me.MainMenu1.MenuItems.Add(Me.mnuToolsMenu)
        Me.MainMenu1.MenuItems.Add(Me.mnuHelpMenu)
        '
        'mnuFileMenu
        '
        Me.mnuFileMenu.MenuItems.Add(Me.mnuImport)
        Me.mnuFileMenu.MenuItems.Add(Me.mnuFileNew)
        Me.mnuFileMenu.MenuItems.Add(Me.mnuFileOpen)
        Me.mnuFileMenu.MenuItems.Add(Me.mnuExit)
        Me.mnuFileMenu.Text = "File"
        '
        'mnuProjectReport
        '
        Me.mnuProjectReport.Text = "Project Report"
        '
        'mnuFileNew
        '
        Me.mnuFileNew.MenuItems.Add(Me.mnuNewFile)
        Me.mnuFileNew.MenuItems.Add(Me.mnuNewClient2)
        Me.mnuFileNew.MenuItems.Add(Me.mnuNewProject2)
        Me.mnuFileNew.MenuItems.Add(Me.mnuNewTask2)
        Me.mnuFileNew.Text = "New"
        '
        'mnuNewFile
        '
        Me.mnuNewFile.Text = "File"
        '
        'mnuNewClient2
        '
        Me.mnuNewClient2.Text = "Client"
        '
        'mnuNewProject2
        '
        Me.mnuNewProject2.Enabled = False
        Me.mnuNewProject2.Text = "Project"
        '
        'mnuNewTask2
        '
        Me.mnuNewTask2.Enabled = False
        Me.mnuNewTask2.Text = "Task"
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Text = "Open"
        '
        'mnuFileOpenJobs
        '
        Me.mnuFileOpenJobs.Text = "Open Archive"
        '
        'mnuExit
        '
        Me.mnuExit.Text = "Exit"
        '
        'mnuImport
        '
        Me.mnuImport.Text = "Import"
        '
        'mnuEditMenu
        '
        Me.mnuEditMenu.MenuItems.Add(Me.mnuFind)
        Me.mnuEditMenu.MenuItems.Add(Me.mnuSubCopy2)
        Me.mnuEditMenu.MenuItems.Add(Me.mnuCut2)
        Me.mnuEditMenu.MenuItems.Add(Me.mnuPaste2)
        Me.mnuEditMenu.MenuItems.Add(Me.mnuDelete2)
        Me.mnuEditMenu.MenuItems.Add(Me.mnuEditItem)
        Me.mnuEditMenu.Text = "Edit"
        '
        'mnuFind
        '
        Me.mnuFind.MenuItems.Add(Me.mnuFindRunningJob)
        Me.mnuFind.Text = "Find"
        '
        'mnuFindRunningJob
        '
        Me.mnuFindRunningJob.Text = "Running Job"
        '
        'mnuSubCopy2
        '
        Me.mnuSubCopy2.MenuItems.Add(Me.mnuCopyJob2)
        Me.mnuSubCopy2.MenuItems.Add(Me.mnuCopyItem2)
        Me.mnuSubCopy2.Text = "Copy"
        '
        'mnuCopyJob2
        '
        Me.mnuCopyJob2.Enabled = False
        Me.mnuCopyJob2.Text = "To New"
        '
        'mnuCopyItem2
        '
        Me.mnuCopyItem2.Text = "This Item"
        '
        'mnuCut2
        '
        Me.mnuCut2.Enabled = False
        Me.mnuCut2.Text = "Cut"
        '
        'mnuPaste2
        '
        Me.mnuPaste2.Enabled = False
        Me.mnuPaste2.Text = "Paste"
        '
        'mnuDelete2
        '
        Me.mnuDelete2.Enabled = False
        Me.mnuDelete2.Text = "Delete"
        '
        'mnuEditItem
        '
        Me.mnuEditItem.Text = "Properties"
        '
        'mnuViewMenu
        '
        Me.mnuViewMenu.MenuItems.Add(Me.mnuExpand2)
        Me.mnuViewMenu.MenuItems.Add(Me.mnuCollapse2)
        Me.mnuViewMenu.MenuItems.Add(Me.mnuRebuildTree)
        Me.mnuViewMenu.Text = "View"
        '
        'mnuExpand2
        '
        Me.mnuExpand2.Text = "Expand All"
        '
        'mnuCollapse2
        '
        Me.mnuCollapse2.Text = "Collapse All"
        '
        'mnuQuickFilter
        '
        Me.mnuQuickFilter.Text = "Hide Unused"
        '
        'mnuRebuildTree
        '
        Me.mnuRebuildTree.Text = "Rebuild Tree"
        '
        'mnuReports
        '
        Me.mnuReports.Text = "Reports"
        '
        'mnuToolsMenu
        '
        Me.mnuToolsMenu.MenuItems.Add(Me.mnuEntryMode)
        Me.mnuToolsMenu.MenuItems.Add(Me.mnuArchive2)
        Me.mnuToolsMenu.MenuItems.Add(Me.mnuUnarchive)
        Me.mnuToolsMenu.MenuItems.Add(Me.mnuExport)
        Me.mnuToolsMenu.MenuItems.Add(Me.mnuReports)
        Me.mnuToolsMenu.MenuItems.Add(Me.mnuSettings)
        Me.mnuToolsMenu.Text = "Tools"
        '
        'mnuEntryMode
        '
        Me.mnuEntryMode.MenuItems.Add(Me.mnuEntryFullTimer)
        Me.mnuEntryMode.MenuItems.Add(Me.mnuEntryDurations)
        Me.mnuEntryMode.Text = "Entry Mode"
        '
        'mnuEntryFullTimer
        '
        Me.mnuEntryFullTimer.Text = "Full Timer"
        '
        'mnuEntryDurations
        '
        Me.mnuEntryDurations.Text = "Durations"
        '
        'mnuArchive2
        '
        Me.mnuArchive2.Enabled = False
        Me.mnuArchive2.Text = "Mark Inactive"
        '
        'mnuUnarchive
        '
        Me.mnuUnarchive.Text = "Inactive Items"
        '
        'mnuExport
        '
        Me.mnuExport.Text = "Export"
        '
        'mnuSummaries
        '
        Me.mnuSummaries.Text = "Summaries"
        '
        'mnuSettings
        '
        Me.mnuSettings.Text = "Options"
        '
        'mnuHelpMenu
        '
        Me.mnuHelpMenu.MenuItems.Add(Me.mnuAbout)
        Me.mnuHelpMenu.MenuItems.Add(Me.mnuHelp)
        Me.mnuHelpMenu.Text = "Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Text = "About BriveNor"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "Help"
        '
        'mnuNew
        '
        Me.mnuNew.MenuItems.Add(Me.mnuNewClient)
        Me.mnuNew.MenuItems.Add(Me.mnuNewProject)
        Me.mnuNew.MenuItems.Add(Me.mnuNewTask)
        Me.mnuNew.Text = "New"
        '
        'mnuNewClient
        '
        Me.mnuNewClient.Text = "Client"
        '
        'mnuNewProject
        '
        Me.mnuNewProject.Text = "Project"
        '
        'mnuNewTask
        '
        Me.mnuNewTask.Text = "Task"
        '
        'mnuSubCopy
        '
        Me.mnuSubCopy.MenuItems.Add(Me.mnuCopyJob)
        Me.mnuSubCopy.MenuItems.Add(Me.mnuCopyItem)
        Me.mnuSubCopy.Text = "Copy"
        '
        'mnuCopyJob
        '
        Me.mnuCopyJob.Enabled = False
        Me.mnuCopyJob.Text = "To New"
        '
        'mnuCopyItem
        '
        Me.mnuCopyItem.Text = "This Item"
        '
        'mnuCut
        '
        Me.mnuCut.Enabled = False
        Me.mnuCut.Text = "Cut"
        '
        'mnuPaste
        '
        Me.mnuPaste.Enabled = False
        Me.mnuPaste.Text = "Paste"
        '
        'mnuDelete
        '
        Me.mnuDelete.Text = "Delete"
        '
        'mnuArchive
        '
        Me.mnuArchive.Enabled = False
        Me.mnuArchive.Text = "Mark Inactive"
        '
        'mnuCollapse
        '
        Me.mnuCollapse.Text = "Collapse All"
        '
        'mnuExpand
        '
        Me.mnuExpand.Text = "Expand All"
        '
        'mnuEditItem2
        '
        Me.mnuEditItem2.Text = "Properties"
        '
        'tabSummary
        '
        Me.tabSummary.Text = "Summary"
        '
        'tabStats
        '
        Me.tabStats = New System.Windows.Forms.TabPage
        '
        'lblTitle
        '
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
        Me.lblTitle.Text = "BriveNor Version: " & FormatNumber(SysVersion.ToString, 1, , , )
        Me.lblTitle.TextAlign = ContentAlignment.TopCenter
        Me.tabStats.Controls.Add(Me.lblTitle)
        '
        'lblDetail
        '
        Me.lblDetail = New System.Windows.Forms.Label
        Me.lblDetail.TextAlign = ContentAlignment.TopCenter
        Me.lblDetail.Font = New System.Drawing.Font("Tahoma", 7, FontStyle.Regular)
        Me.tabStats.Controls.Add(Me.lblDetail)
        '
        'lblWebSite
        '
        Me.lblWebSite = New System.Windows.Forms.Label
        Me.lblWebSite.Text = "For help and support visit our web site at http://www.support-site.example"
        Me.lblWebSite.TextAlign = ContentAlignment.TopCenter
        Me.tabStats.Controls.Add(Me.lblWebSite)
        '
        'lblSupportInfo
        '
        Me.lblSupportInfo = New System.Windows.Forms.Label
        Me.lblSupportInfo.Text = "CLR Version : " & System.Environment.Version.ToString & _
            ControlChars.NewLine & "OS Version : " & System.Environment.OSVersion.ToString & _
            ControlChars.NewLine & "Build Date : " & Replace(VersionDate, "-", "")
        Me.lblSupportInfo.TextAlign = ContentAlignment.TopCenter
        Me.lblSupportInfo.Font = New System.Drawing.Font("Tahoma", 7, FontStyle.Regular)
        Me.tabStats.Controls.Add(Me.lblSupportInfo)

        Me.tabStats.Text = "Info"
        Me.tabStats.Visible = False
        '
        'tabFunction
        '
        Me.tabFunction.Controls.Add(Me.tabEntry)
        Me.tabFunction.Controls.Add(Me.tabSummary)
        Me.tabFunction.Controls.Add(Me.tabStats)
        Me.tabFunction.SelectedIndex = 0
        '
        'tvClients
        '
        Me.tvClients.ContextMenu = Me.ctxTasks
        Me.tvClients.ImageList = Me.ImageList1
        If System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width > Screen.PrimaryScreen.WorkingArea.Height Then
            Me.tvClients.Bounds = New System.Drawing.Rectangle(2, 2, 174, Me.tabEntry.Height - 8)
        Else
            Me.tvClients.Bounds = New System.Drawing.Rectangle(2, 2, 236, 124)
        End If
        '
        'ctxTasks
        '
        Me.ctxTasks.MenuItems.Add(Me.mnuNew)
        Me.ctxTasks.MenuItems.Add(Me.mnuSubCopy)
        Me.ctxTasks.MenuItems.Add(Me.mnuCut)
        Me.ctxTasks.MenuItems.Add(Me.mnuPaste)
        Me.ctxTasks.MenuItems.Add(Me.mnuDelete)
        Me.ctxTasks.MenuItems.Add(Me.mnuArchive)
        Me.ctxTasks.MenuItems.Add(Me.mnuCollapse)
        Me.ctxTasks.MenuItems.Add(Me.mnuExpand)
        Me.ctxTasks.MenuItems.Add(Me.mnuEditItem2)
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.FileName = "briveNorExport.csv"
        Me.SaveFileDialog1.Filter = "CSV Files|*.csv|All Files|*.*"
        Me.SaveFileDialog1.InitialDirectory = "\My Documents"
        '
        'pgbMain
        '
        Me.pgbMain.Location = New System.Drawing.Point(4, 258)
        Me.pgbMain.Size = New System.Drawing.Size(236, 8)
        Me.pgbMain.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 15000
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(248, 267)
        Me.Controls.Add(Me.pgbMain)
        Me.Controls.Add(Me.tabFunction)
        Me.Font = New System.Drawing.Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Text = "BriveNor"

    End Sub
#End Region

    ''' <summary>
    ''' Reads the client's ID from ClientNode.Tag, so the node must already carry a TreeParentInfo.
    ''' It then adds one child node per non-archived project of that client, in name order. Under
    ''' each project node, GetChildJobs adds the job nodes first and BuildTaskNodes adds the task
    ''' nodes after them, so jobs come before tasks among a project's children.
    ''' </summary>
    Private Sub BuildProjectNodes(ByVal ClientNode As System.Windows.Forms.TreeNode)
        Dim ParentData As TreeParentInfo = CType(ClientNode.Tag, TreeParentInfo)
        Dim ClientID As Guid = ParentData.ItemID

        'fill projects
        DataManager.dsProjects.Tables("Projects").DefaultView.RowFilter = "archived=0 and clientid='" & ClientID.ToString & "'"
        DataManager.dsProjects.Tables("Projects").DefaultView.Sort = "ProjectName"
        Dim projView As DataRowView
        ' Each project's jobs and tasks are read through other tables' DefaultViews, so the nested
        ' calls leave this Projects view's filter and sort untouched while it is being looped
        ' over.
        For Each projView In DataManager.dsProjects.Tables("Projects").DefaultView
            ' Converting the cell straight to String needs a project name in every row; a DBNull
            ' value would not convert.
            Dim strText As String = projView.Item("projectname")
            Dim projNode As System.Windows.Forms.TreeNode = ClientNode.Nodes.Add(strText)

            projNode.ImageIndex = 1
            ' Selected image 4 is shared by project, task and job nodes alike, so only the
            ' unselected image tells the kinds apart.
            projNode.SelectedImageIndex = 4

            Dim strID As String = projView.Item("ProjectID")
            ' An ID that is not a valid GUID string throws here and stops the tree build.
            Dim projID As Guid = New Guid(strID)

            Dim newProjectData As New TreeParentInfo
            With newProjectData
                .Description = strText
                .ItemID = projID
                .ItemType = ObjectType.Project
            End With
            ' BuildTaskNodes reads the project ID back from this Tag, so the Tag has to be set
            ' before that call below.
            projNode.Tag = newProjectData

            'Get Child Jobs
            GetChildJobs(projID, ParentType.Project, projNode)

            'Get Tasks
            BuildTaskNodes(projNode)
        Next

    End Sub
    ''' <summary>
    ''' Lists every task row whose projectid matches the node's Tag, in taskname order. Unlike
    ''' projects, the filter does not check an archived flag. Task nodes get no children here, and
    ''' each call replaces the filter on the shared Tasks DefaultView.
    ''' </summary>
    Private Sub BuildTaskNodes(ByVal ProjNode As System.Windows.Forms.TreeNode)
        Dim ParentData As TreeParentInfo = CType(ProjNode.Tag, TreeParentInfo)
        Dim ProjectID As Guid = ParentData.ItemID

        'fill tasks
        DataManager.dsProjects.Tables("Tasks").DefaultView.RowFilter = "projectid='" & ProjectID.ToString & "'"
        DataManager.dsProjects.Tables("Tasks").DefaultView.Sort = "taskname"
        Dim taskView As DataRowView
        For Each taskView In DataManager.dsProjects.Tables("Tasks").DefaultView
            Dim strText As String = taskView.Item("taskname")
            Dim taskNode As System.Windows.Forms.TreeNode = ProjNode.Nodes.Add(strText)

            taskNode.ImageIndex = 2
            taskNode.SelectedImageIndex = 4

            Dim strID As String = taskView.Item("taskid")
            Dim taskID As Guid = New Guid(strID)

            Dim newTaskData As New TreeParentInfo
            With newTaskData
                .Description = strText
                .ItemID = taskID
                .ItemType = ObjectType.Task
            End With
            taskNode.Tag = newTaskData
        Next

    End Sub
    ''' <summary>
    ''' Adds one node per qualifying job under NodeToAddTo, which is dereferenced for every row and
    ''' so must be passed even though it is optional. Besides building nodes, it registers running
    ''' and paused jobs with BClass and AddtoRunningNodes, can move RunningNode and the tree's
    ''' selection, and updates parent icons.
    ''' </summary>
    Private Sub GetChildJobs(ByVal ParentID As Guid, ByVal ParentType As ParentType, Optional ByVal NodeToAddTo As System.Windows.Forms.TreeNode = Nothing)

        Dim jobView As DataRowView
        Dim jobNode As System.Windows.Forms.TreeNode

        Dim strJobDesc As String

        Dim JobStartTime As DateTime = Today

        ' An out-of-range day count is reset to 7 and written back to Settings, so the bad value
        ' is not used again.
        If DataManager.Settings.DaysToDisplay > 99 Then
            Dim prefs As UserPreferences = DataManager.Settings
            prefs.DaysToDisplay = 7
            DataManager.Settings = prefs
        End If
        ' With DaysToDisplay = 7, only jobs starting at or after midnight seven days before today
        ' are listed.
        JobStartTime = DateAdd(DateInterval.Day, -DataManager.Settings.DaysToDisplay, Date.Today)

        ' ParentType is written as its integer value, not its name, to match the numeric
        ' parenttype column.
        Dim strFilter As String = "parentid='" & ParentID.ToString & "'" _
        & " and parenttype=" & CType(ParentType, Integer) _
        & " and starttime >= '" & toSQLDate(JobStartTime) & "'"

        ' The shared DefaultView of the jobs table is refiltered on every call, so whatever filter
        ' an earlier caller set is replaced here.
        DataManager.dsJobData.Tables("jobs").DefaultView.RowFilter = strFilter
        ' Jobs are added oldest first, so the node assigned to RunningNode further down is the
        ' latest-started job that qualifies.
        DataManager.dsJobData.Tables("jobs").DefaultView.Sort = "starttime"
        For Each jobView In DataManager.dsJobData.Tables("jobs").DefaultView
            Dim newJobData As New JobDetails
            With newJobData
                ' The same local pair is reused for both IDs: first the job's own ID, then at the
                ' parentID read the parent's ID.
                Dim strJobID As String = jobView.Item("jobiD")
                Dim idJobID As Guid = New Guid(strJobID)
                .JobID = idJobID
                .ParentType = jobView.Item("Parenttype")
                strJobID = jobView.Item("parentID")
                idJobID = New Guid(strJobID)
                .ParentID = idJobID
                .Description = jobView.Item("description")
                .StartTime = fromSQLDate(jobView.Item("StartTime"))
                .Duration = jobView.Item("Duration")
                .nonChargable = jobView.Item("nonChargable")
                .JobStatus = jobView.Item("jobstatus")
                .Rest = jobView.Item("rest")
                ' A job with no end time stored in the row gets EndTime = Nothing, which for a
                ' DateTime is its minimum value rather than a null.
                If IsDBNull(jobView.Item("endtime")) Then
                    .EndTime = Nothing
                Else
                    .EndTime = fromSQLDate(jobView.Item("EndTime"))
                End If
                .nonChargable = jobView.Item("nonchargable")
            End With
            ' A running job has no final duration yet, so its label shows the minutes from its
            ' start time until now.
            If newJobData.JobStatus = JobStatus.InProgress Then
                ' For example, a job started at 09:15 and built at 10:00 is labelled with 45
                ' minutes. The label is fixed when the node is built and does not change later in
                ' this method.
                strJobDesc = BClass.GenerateJobString(newJobData, DateDiff(DateInterval.Minute, newJobData.StartTime, Now), newJobData.Rest)
            Else
                strJobDesc = BClass.GenerateJobString(newJobData, newJobData.Duration, newJobData.Rest)
            End If

            ' Nodes are appended in start-time order after any children NodeToAddTo already has.
            jobNode = NodeToAddTo.Nodes.Add(strJobDesc)
            jobNode.Tag = newJobData
            '***************************************************************************************
            'determine the last timer to be added
            If DataManager.Settings.EntryMethod = TimeEntryMode.FullTimer Then
                ' Every non-archived job overwrites RunningNode, so it ends on the last such job
                ' built.
                If newJobData.JobStatus <> JobStatus.Archived Then
                    RunningNode = jobNode
                End If
            End If
            '***************************************************************************************
            Select Case newJobData.JobStatus
                ' A running job is put on BClass's running list and linked to its node by JobID
                ' through AddtoRunningNodes. It gets image 6, and its parents are updated with
                ' False where finished jobs pass True.
                Case JobStatus.InProgress
                    BClass.AddToRunningJobList(newJobData)
                    jobNode.ImageIndex = 6
                    AddtoRunningNodes(newJobData.JobID, jobNode)
                    ' Selection moves to each running or paused job in turn, so the last one built
                    ' stays selected.
                    tvClients.SelectedNode = jobNode
                    SetParentIcons(jobNode.Parent, False, 0)
                    ' User-parented jobs also mark the node two levels above the node they were
                    ' added to with icon 7, so that node must be at least two levels deep.
                    If ParentType = BriveNor.BriveNorData.ParentType.Task Then
                        NodeToAddTo.Parent.Parent.ImageIndex = 7
                    End If
                ' Handled like a running job except that it goes to BClass's paused list and gets
                ' image 5.
                Case JobStatus.Paused
                    BClass.AddToPausedJobs(newJobData)
                    jobNode.ImageIndex = 5
                    AddtoRunningNodes(newJobData.JobID, jobNode)
                    tvClients.SelectedNode = jobNode
                    SetParentIcons(jobNode.Parent, False, 0)
                    If ParentType = BriveNor.BriveNorData.ParentType.Task Then
                        NodeToAddTo.Parent.Parent.ImageIndex = 7
                    End If
                ' Every other status, Archived included, gets image 3 and passes True to
                ' SetParentIcons. These jobs are not registered anywhere and do not change the
                ' selection.
                Case Else
                    jobNode.ImageIndex = 3
                    SetParentIcons(jobNode.Parent, True, 0)
            End Select
            jobNode.SelectedImageIndex = 4
        Next
    End Sub

End Class
