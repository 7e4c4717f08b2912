' Keeps the main form's controls in step with the node selected in the tvClients tree of clients,
' projects, tasks and jobs. CheckSelectedTask resets the entry fields and menu states, then
' enables what fits the selected node's kind and shows its summary. It ends with ManageButtons,
' which sets the timer or duration buttons from that kind, the entry mode and how many jobs are
' running. The context menu's Popup handler sets the ctxTasks items the same way, and CopyItem
' stores the selected node's Tag in the shared CopyObject, whose type and status decide which
' Paste items come on. GetFilterByObject builds a filter clause covering a client, project or task
' and everything under it, and DeleteSelectedItem removes a node together with its data.
Option Strict Off
Option Explicit On 

Imports BriveNor.BriveNorData
Imports TimeBoxControl
Imports System.IO
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the entry panel for the current selection. Each call first resets comments,
    ''' description, date, times and menu states to a neutral baseline, so nothing from the previous
    ''' node carries over, and only then enables items for the node's kind.
    ''' </summary>
    Private Sub CheckSelectedTask()
        Dim treeinfo As TreeParentInfo
        Dim parentinfo As TreeParentInfo
        Dim curTimeOut As RoundedDateTime

        txtComments.Text = ""
        txtComments.Enabled = False
        cmbDescription.Text = ""
        cmbDescription.SelectedItem = ""

        ' The current time rounded backwards by BClass.RoundDateTime; its hour and minute after
        ' rounding seed the start time box in timer mode.
        curTimeOut = BClass.RoundDateTime(Now, RoundingDirection.Backwards)

        ' DateSerial from today's year, month and day gives today at midnight, so the picker holds
        ' a date with no time part.
        m_JobDatePicker.Value = DateSerial(Year(Now), Month(Now), DateAndTime.Day(Now))

        ' With the combo setting on, the description combo takes the place of the comments text
        ' box.
        If DataManager.Settings.DescriptionUseCombo = True Then
            cmbDescription.Visible = True
            txtComments.Visible = False

        End If

        ' Baseline: archive and delete start enabled, and the create, copy, cut, paste and edit
        ' items start disabled; the branches below turn items back on per node kind.
        mnuArchive.Enabled = True
        mnuArchive2.Enabled = True
        mnuDelete2.Enabled = True

        mnuNewProject2.Enabled = False
        mnuNewTask2.Enabled = False
        mnuCopyJob2.Enabled = False
        mnuCopyJob.Enabled = False

        mnuCopyItem.Enabled = False
        mnuCopyItem2.Enabled = False
        ' The context menu's popup may have turned the Edit menu's Copy off for a client.
        mnuSubCopy2.Enabled = True

        mnuCut.Enabled = False
        mnuCut2.Enabled = False
        mnuPaste.Enabled = False
        mnuPaste2.Enabled = False

        mnuEditItem.Enabled = False
        mnuEditItem2.Enabled = False


        'reset times
        If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
            txtDuration.Text = ""
        Else
            ' Timer mode: the start box takes the rounded-back hour and minute, and the rest time
            ' goes to zero.
            tbStartTime.Time = New TimeBoxControl.Time(curTimeOut.HourAfterRounding, curTimeOut.MinsAfterRounding)
            txtRestTime.Text = CStr(0)
        End If

        ' Everything below needs a selected node; with none, the baseline stays and only
        ' ManageButtons runs.
        If IsNothing(tvClients.SelectedNode) = False Then

            mnuEditItem.Enabled = True
            mnuEditItem2.Enabled = True

            Dim objType As ObjectType
            ' The node's Tag decides its kind: clients, projects and tasks carry a TreeParentInfo,
            ' and jobs carry a JobDetails.
            objType = BClass.GetObjectType(tvClients.SelectedNode.Tag)

            ' treeinfo is filled only for clients, projects and tasks, because a job's Tag is a
            ' JobDetails and this cast would fail on it.
            If objType <> ObjectType.Job And objType <> ObjectType.NotSelected Then
                treeinfo = CType(tvClients.SelectedNode.Tag, TreeParentInfo)
            End If

            ' For every kind except a client, the parent node's Tag is read as a TreeParentInfo,
            ' so a project, task or job is expected to sit under a node that carries one.
            If objType <> ObjectType.Client And objType <> ObjectType.NotSelected Then
                parentinfo = CType(tvClients.SelectedNode.Parent.Tag, TreeParentInfo)
            End If

            ' Projects and tasks leave these context items as they are. Clients, jobs and any
            ' other kind turn them off, and an exception from the type lookup gets the same
            ' treatment.
            Try
                Select Case BClass.GetObjectType(tvClients.SelectedNode.Tag)
                    Case ObjectType.Project, ObjectType.Task
                    Case Else
                        mnuNewProject.Enabled = False
                        mnuNewTask.Enabled = False
                        mnuSubCopy.Enabled = False
                        mnuCopyJob.Enabled = False
                        mnuCopyItem.Enabled = False
                        mnuArchive.Enabled = False
                End Select
            Catch ex As Exception
                mnuNewProject.Enabled = False
                mnuNewTask.Enabled = False
                mnuSubCopy.Enabled = False
                mnuCopyJob.Enabled = False
                mnuCopyItem.Enabled = False
                mnuArchive.Enabled = False
            End Try

            Select Case objType
                Case ObjectType.Client
                    If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
                        'reset the text 
                        txtDuration.Text = ""
                    End If
                    ' A client's summary is keyed on its TreeParentInfo.ItemID and is skipped when
                    ' the DontShowSummary setting is on.
                    If DataManager.Settings.DontShowSummary = False Then
                        ShowSummary(treeinfo.ItemID, objType)
                    End If

                    mnuNewProject2.Enabled = True
                    mnuNewProject2.Enabled = True
                    mnuNewTask2.Enabled = False
                    mnuCopyJob2.Enabled = False
                    mnuCopyItem2.Enabled = False

                    ' Paste on the Edit menu follows the tree's nesting: under a client only a
                    ' copied project can be pasted, under a project a task or a job, and under a
                    ' task only a job.
                    If CopyObject.copyStatus = CopyStatusEnum.Available Then
                        If CopyObject.dataType = ObjectType.Project Then
                            mnuPaste2.Enabled = True
                        Else
                            mnuPaste2.Enabled = False
                        End If
                    Else
                        mnuPaste2.Enabled = False
                    End If
                    mnuArchive2.Enabled = True

                Case ObjectType.Project
                    mnuNewTask2.Enabled = True

                    If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
                        'reset the text 
                        txtDuration.Text = ""
                    Else
                        tbStartTime.Time = New TimeBoxControl.Time(curTimeOut.HourAfterRounding, curTimeOut.MinsAfterRounding)
                        ' The end box starts equal to the start box, so a fresh entry begins with
                        ' no elapsed time.
                        tbEndTime.Time = tbStartTime.Time
                        txtRestTime.Text = CStr(0)
                    End If

                    txtComments.Enabled = True

                    mnuNewTask2.Enabled = True
                    mnuNewProject2.Enabled = False
                    mnuCopyJob2.Enabled = False
                    mnuCopyItem2.Enabled = True
                    mnuArchive2.Enabled = True

                    If CopyObject.copyStatus = CopyStatusEnum.Available Then
                        If CopyObject.dataType = ObjectType.Task Or CopyObject.dataType = ObjectType.Job Then
                            mnuPaste2.Enabled = True
                        Else
                            mnuPaste2.Enabled = False
                        End If

                    Else
                        mnuPaste2.Enabled = False
                    End If

                    If DataManager.Settings.DontShowSummary = False Then
                        ShowSummary(treeinfo.ItemID, objType)
                    End If


                Case ObjectType.Task

                    ' Tasks cannot be archived, so both archive items go off here, as in the job
                    ' branch.
                    mnuArchive.Enabled = False
                    mnuArchive2.Enabled = False
                    If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
                        'reset the text 
                        txtDuration.Text = ""
                    Else
                        tbStartTime.Time = New TimeBoxControl.Time(curTimeOut.HourAfterRounding, curTimeOut.MinsAfterRounding)
                        tbEndTime.Time = tbStartTime.Time
                        txtRestTime.Text = CStr(0)
                    End If

                    txtComments.Enabled = True
                    mnuNewProject2.Enabled = False
                    mnuNewTask2.Enabled = False
                    mnuCopyJob2.Enabled = False
                    mnuCopyItem2.Enabled = True

                    mnuArchive2.Enabled = False

                    If CopyObject.copyStatus = CopyStatusEnum.Available Then
                        If CopyObject.dataType = ObjectType.Job Then
                            mnuPaste2.Enabled = True
                        Else
                            mnuPaste2.Enabled = False
                        End If
                    Else
                        mnuPaste2.Enabled = False
                    End If

                    If DataManager.Settings.DontShowSummary = False Then
                        ShowSummary(treeinfo.ItemID, objType)
                    End If

                ' Any other kind is treated as a job: its Tag is cast to JobDetails and
                ' PopJobDetails fills the entry fields from it.
                Case Else
                    Dim jobid As Guid
                    Dim jobinfo As JobDetails
                    mnuCopyJob2.Enabled = True
                    mnuCopyItem2.Enabled = True
                    mnuArchive.Enabled = False
                    mnuArchive2.Enabled = False
                    'within a running job
                    txtComments.Enabled = True

                    jobinfo = CType(tvClients.SelectedNode.Tag, JobDetails)
                    jobid = jobinfo.JobID

                    PopJobDetails(jobinfo)
                    mnuCut2.Enabled = True
                    mnuPaste2.Enabled = False

                    ' Unlike the other branches, a job's summary is shown whatever the
                    ' DontShowSummary setting says, and it is keyed on the JobID.
                    ShowSummary(jobid, objType)
            End Select
        End If

        ' ManageButtons runs last so the start, pause and enter buttons match the menus just set,
        ' also when nothing is selected.
        ManageButtons()
    End Sub

    ''' <summary>
    ''' Deletes the data first and writes the matching files (both for clients, projects and
    ''' tasks, whose jobs go too; jobs for jobs). The tree node is removed last, so if a delete or write throws, the
    ''' node stays.
    ''' </summary>
    Private Sub DeleteSelectedItem()
        ' Without a selected node there is nothing to delete, so the user is warned and the method
        ' returns before any data changes.
        If IsNothing(tvClients.SelectedNode) Then
            MsgBox("Please select an item to delete", MsgBoxStyle.Exclamation, "Invalid Selection")
            Exit Sub
        End If

        Dim treeinfo As TreeParentInfo
        ' Only a Yes answer goes on; any other answer leaves data, files and tree as they were.
        If MsgBox("This will delete all child items including recorded jobs associated with " & tvClients.SelectedNode.Text & ".  Are you sure you want to delete this item?", MsgBoxStyle.YesNo, "Delete Item?") = MsgBoxResult.Yes Then

            Dim objType As ObjectType

            objType = BClass.GetObjectType(tvClients.SelectedNode.Tag)

            ' Only non-job tags are TreeParentInfo; a job's Tag is read as JobDetails in the Case
            ' Else branch.
            If objType <> ObjectType.Job Then
                treeinfo = CType(tvClients.SelectedNode.Tag, TreeParentInfo)
            End If

            Select Case objType
                Case ObjectType.Client
                    BClass.DeleteClient(treeinfo.ItemID)
                    DataManager.WriteProjectFile()
                    DataManager.WriteJobFile()

                Case ObjectType.Project
                    BClass.DeleteProject(treeinfo.ItemID)
                    DataManager.WriteProjectFile()
                    DataManager.WriteJobFile()

                Case ObjectType.Task
                    BClass.DeleteTask(treeinfo.ItemID)
                    DataManager.WriteProjectFile()
                    DataManager.WriteJobFile()

                ' Every kind other than client, project or task lands here, and its Tag is read as
                ' JobDetails to get the JobID to delete.
                Case Else
                    Dim jobid As Guid
                    Dim jobinfo As JobDetails
                    jobinfo = CType(tvClients.SelectedNode.Tag, JobDetails)
                    jobid = jobinfo.JobID
                    BClass.DeleteJob(jobid)
                    DataManager.WriteJobFile()
            End Select

            tvClients.SelectedNode.Remove()
        End If
    End Sub
    ''' <summary>
    ''' Sets the timer buttons (cmdStartStop, cmdPause) or the duration button (cmdEnterDuration)
    ''' from whether any job is running, the entry mode, the selected node's kind and, for a job,
    ''' its status. It also decides whether the project report item sits on the context menu.
    ''' </summary>
    Private Sub ManageButtons()

        If RunningJobs.Count = 0 Then    'no running jobs
            'if set to just a one timer, disable the stop button
            If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
                cmdEnterDuration.Enabled = False
                cmdEnterDuration.Text = "Enter"
            Else
                cmdStartStop.Enabled = False
                cmdPause.Enabled = False
                cmdStartStop.Text = "Start"
                cmdPause.Visible = True
            End If
            ' With no job running there is nothing to find.
            mnuFindRunningJob.Enabled = False
            ' The project report item comes off the context menu whenever it has a parent menu.
            ' This method adds it back only for a selected project while no job is running.
            If IsNothing(mnuProjectReport.Parent) = False Then
                ctxTasks.MenuItems.Remove(mnuProjectReport)
            End If
            If IsNothing(tvClients.SelectedNode) = False Then 'a node is selected
                Dim treeinfo As TreeParentInfo
                Dim jobinfo As JobDetails

                Dim objType As ObjectType

                objType = BClass.GetObjectType(tvClients.SelectedNode.Tag)
                If objType <> ObjectType.Job Then
                    treeinfo = CType(tvClients.SelectedNode.Tag, TreeParentInfo)
                Else
                    ' jobinfo is filled only for jobs; the job branch below reads its JobStatus.
                    jobinfo = CType(tvClients.SelectedNode.Tag, JobDetails)
                End If

                Select Case objType
                    Case ObjectType.Client
                        mnuNewProject2.Enabled = True
                        mnuNewTask2.Enabled = False

                    Case ObjectType.Project
                        mnuNewProject2.Enabled = False
                        mnuNewTask2.Enabled = True

                        ' Added after the removal above, so each call puts the item on the menu at
                        ' most once.
                        ctxTasks.MenuItems.Add(mnuProjectReport)
                        If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
                            cmdEnterDuration.Enabled = True
                            cmdEnterDuration.Text = "Enter"
                        Else
                            cmdStartStop.Enabled = True
                            cmdPause.Enabled = False
                        End If
                    Case ObjectType.Task
                        If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
                            cmdEnterDuration.Enabled = True
                            cmdEnterDuration.Text = "Enter"
                        Else
                            cmdStartStop.Enabled = True
                            cmdPause.Enabled = False
                        End If
                    'job
                    Case Else
                        Select Case DataManager.Settings.EntryMethod
                            Case TimeEntryMode.Durations
                                ' In duration mode a selected job can only be updated, so the
                                ' button reads Update.
                                cmdEnterDuration.Text = "Update"
                                cmdEnterDuration.Enabled = True
                            Case Else
                                Select Case jobinfo.JobStatus
                                    Case JobStatus.Paused
                                        cmdStartStop.Text = "Stop"
                                        cmdStartStop.Enabled = True
                                        cmdPause.Text = "Restart"
                                        ' Restart is allowed only while fewer jobs run than
                                        ' MaxConcurrentTimedJobs; RunningJobs.Count is zero in
                                        ' this branch, so any limit of one or more enables it.
                                        If RunningJobs.Count < DataManager.Settings.MaxConcurrentTimedJobs Then
                                            cmdPause.Enabled = True
                                        Else
                                            cmdPause.Enabled = False
                                        End If
                                    Case JobStatus.InProgress
                                        cmdStartStop.Text = "Stop"
                                        cmdStartStop.Enabled = True
                                        cmdPause.Text = "Pause"
                                        cmdPause.Enabled = True
                                    ' Any other status is treated as stopped: the start/stop
                                    ' button becomes Update and pause stays off.
                                    Case Else
                                        cmdStartStop.Text = "Update"
                                        cmdStartStop.Enabled = True
                                        cmdPause.Text = "Pause"
                                        cmdPause.Enabled = False  'no need to pause things not running
                                End Select
                        End Select
                End Select
            End If
        Else    ' one or more running jobs
            ' At least one job is running, so Find Running Job is available.
            mnuFindRunningJob.Enabled = True
            If IsNothing(mnuProjectReport.Parent) = False Then
                ctxTasks.MenuItems.Remove(mnuProjectReport)
            End If
            'if nothing selected, or favourites, no timer or standard
            If IsNothing(tvClients.SelectedNode) And DataManager.Settings.EntryMethod = TimeEntryMode.FullTimer Then
                cmdStartStop.Enabled = False
                cmdPause.Enabled = False
            ElseIf Not IsNothing(tvClients.SelectedNode) Then
                Select Case BClass.GetObjectType(tvClients.SelectedNode.Tag)
                    Case ObjectType.Job
                        Dim jobinfo As JobDetails
                        jobinfo = CType(tvClients.SelectedNode.Tag, JobDetails)

                        'can only pause one job at a time so check if within the limit
                        Select Case jobinfo.JobStatus
                            Case JobStatus.InProgress
                                If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
                                    ' A running job in duration mode cannot be stopped from this
                                    ' screen. The message sends the user to full timer mode, and
                                    ' the enter button stays usable.
                                    MsgBox("BriveNor has detected there is a job in progress in full timer mode.  To stop the job, switch to full timer mode", MsgBoxStyle.Information, "Job in progress")
                                    cmdEnterDuration.Enabled = True
                                Else
                                    cmdStartStop.Enabled = True
                                    cmdStartStop.Text = "Stop"
                                    cmdPause.Enabled = True
                                    cmdPause.Text = "Pause"
                                End If

                            Case JobStatus.Paused
                                If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
                                    MsgBox("BriveNor has detected there is a job paused in full timer mode.  To stop the job switch to full timer mode", MsgBoxStyle.Information, "Job in progress")
                                    cmdEnterDuration.Enabled = True
                                Else
                                    cmdStartStop.Enabled = True
                                    cmdStartStop.Text = "Stop"
                                    cmdPause.Text = "Restart"
                                    ' Example: with MaxConcurrentTimedJobs at 2, one running job
                                    ' enables Restart and two running jobs disable it.
                                    If RunningJobs.Count < DataManager.Settings.MaxConcurrentTimedJobs Then
                                        cmdPause.Enabled = True
                                    Else
                                        cmdPause.Enabled = False
                                    End If
                                End If
                            Case Else   'stopped

                                If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
                                    ' A stopped job in duration mode only enables Enter; the
                                    ' button text is left as an earlier call set it.
                                    cmdEnterDuration.Enabled = True
                                    'dont update direct from joblist unless expecting to enter a restime or specify a start/end time here
                                Else
                                    cmdStartStop.Text = "Update"
                                    cmdStartStop.Enabled = True
                                    cmdPause.Text = "Pause"
                                    cmdPause.Enabled = False 'no need to pause things not running
                                End If
                        End Select
                    ' A client cannot be timed, so in full timer mode both buttons go off; in
                    ' duration mode they keep their state.
                    Case ObjectType.Client
                        If DataManager.Settings.EntryMethod = TimeEntryMode.FullTimer Then
                            cmdStartStop.Enabled = False
                            cmdPause.Enabled = False
                        End If
                    Case ObjectType.Task, ObjectType.Project
                        If DataManager.Settings.EntryMethod = TimeEntryMode.FullTimer Then
                            ' A new timed job can start only below the concurrency limit; at the
                            ' limit Start stays labelled but disabled.
                            If RunningJobs.Count < DataManager.Settings.MaxConcurrentTimedJobs Then
                                cmdStartStop.Enabled = True
                                cmdStartStop.Text = "Start"
                                cmdPause.Enabled = False
                                cmdPause.Text = "Pause"
                            Else
                                cmdStartStop.Enabled = False
                                cmdStartStop.Text = "Start"
                                cmdPause.Enabled = False
                                cmdPause.Text = "Pause"
                            End If
                        End If
                End Select
            End If

        End If

    End Sub
    ''' <summary>
    ''' Builds a clause beginning with " and (" for appending to an existing filter expression. It
    ''' matches rows whose parenttype and parentid point at the given object or at anything under
    ''' it. Going by the branches, parenttype 0 marks a task parent, 1 a project and 2 a client.
    ''' Tasks are found through Tasks.projectid and projects through Projects.ClientID in
    ''' DataManager.dsProjects.
    ''' </summary>
    Private Function GetFilterByObject(ByVal objType As ObjectType, ByVal objectid As Guid) As String
        Dim filter As String
        Dim addition As String
        Dim drProjects() As DataRow
        Dim drTasks() As DataRow
        Dim i As Integer
        Select Case objType
            Case ObjectType.Task
                ' A task has nothing under it here, so its own condition is the whole clause and
                ' needs no trimming.
                filter = " and (parenttype=0 and parentid='" & objectid.ToString & "')"
            Case ObjectType.Project
                filter = " and ((parenttype=1 and parentid='" & objectid.ToString & "') or "
                ' Each task of the project adds a parenttype 0 condition after the project's own
                ' parenttype 1 condition.
                drTasks = DataManager.dsProjects.Tables("Tasks").Select("projectid='" & objectid.ToString & "'")
                For i = 0 To drTasks.Length - 1
                    addition = addition & " (parenttype=0 and parentid='" & drTasks(i).Item("taskid") & "') or "
                Next
                filter = filter & addition
                'cut the last or out
                filter = Mid(filter, 1, Len(filter) - 3) & ")"
            ' Any other kind is handled as a client: its projects and each project's tasks are
            ' added, two levels deep.
            Case Else
                filter = " and ((parenttype=2 and parentid='" & objectid.ToString & "') or "
                drProjects = DataManager.dsProjects.Tables("Projects").Select("ClientID='" & objectid.ToString & "'")
                Dim j As Integer
                For i = 0 To drProjects.Length - 1
                    addition = addition & " (parenttype=1 and parentid='" & drProjects(i).Item("projectid") & "') or "
                    ' Tasks are looked up per project inside the loop, so each project's condition
                    ' is followed by the conditions for its tasks.
                    drTasks = DataManager.dsProjects.Tables("Tasks").Select("projectid='" & drProjects(i).Item("projectID") & "'")

                    For j = 0 To drTasks.Length - 1
                        addition = addition & "(parenttype=0 and parentid='" & drTasks(j).Item("taskid") & "') or "
                    Next
                Next
                filter = filter & addition
                'cut the last or out
                filter = Mid(filter, 1, Len(filter) - 3) & ")"
        End Select
        Return filter
    End Function
#Region " Popup Menu "
    Private Sub mnuNewClient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewClient.Click
        ' Each New item opens the new-item form for its kind through GetNewItemForm, passing False
        ' as the second argument.
        GetNewItemForm(ObjectType.Client, False)
    End Sub

    Private Sub mnuNewProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewProject.Click
        GetNewItemForm(ObjectType.Project, False)
    End Sub

    Private Sub mnuNewTask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewTask.Click
        GetNewItemForm(ObjectType.Task, False)
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' Application.Exit closes the application's forms and ends its message loop.
        Application.Exit()
    End Sub

#End Region

#Region " User Controls Events "

    Private Sub txtComments_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComments.GotFocus
        ' The input panel is switched on whenever the comment box takes focus.
        InputPanel1.Enabled = True
    End Sub

#End Region
    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim abouts As New about
        ' FormatNumber with one decimal place shows SysVersion with a single digit after the
        ' point.
        abouts.VersionString = "BriveNor Version: " & FormatNumber(SysVersion.ToString, 1)



        Dim IsValid As Boolean
        ' The folder of the executing assembly's CodeBase is taken, and its creation time stands
        ' in as the install date.
        Dim m_date As String = System.IO.Path.GetDirectoryName( _
                                       System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)

        Dim InstallDate As Date = Directory.GetCreationTime(m_date)
        Dim installDateCheck As Date
        installDateCheck = DateAdd(DateInterval.Day, -15, Date.Today)

        Dim durationCheck As Integer
        ' Counts days from the date 15 days before today to the install date. A folder created 20
        ' days ago gives -5, so IsValid is False; one created 10 days ago gives 5, so IsValid is
        ' True.
        durationCheck = DateDiff(DateInterval.Day, installDateCheck, InstallDate)

        If durationCheck <= 0 Then
            IsValid = False
        Else
            IsValid = True
        End If

        ' Show opens the about form without waiting for it to close.
        abouts.Show()
    End Sub

    ''' <summary>
    ''' Sets the context menu's items from the selected node's kind each time the menu opens. New
    ''' items follow the nesting client, project, task; copy and cut apply to projects, tasks and
    ''' jobs; archive applies to clients and projects.
    ''' </summary>
    Private Sub ctxTasks_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxTasks.Popup
        Try
            Select Case BClass.GetObjectType(tvClients.SelectedNode.Tag)

                Case ObjectType.Client
                    mnuNewProject.Enabled = True
                    mnuNewTask.Enabled = False
                    mnuSubCopy.Enabled = False
                    mnuSubCopy2.Enabled = False
                    mnuCopyJob.Enabled = False
                    mnuCopyItem.Enabled = False
                    mnuCut.Enabled = False
                    ' Paste accepts the same copied kinds as the Edit menu: a project under a
                    ' client, a task or job under a project, and a job under a task.
                    If CopyObject.copyStatus = CopyStatusEnum.Available Then
                        If CopyObject.dataType = ObjectType.Project Then
                            mnuPaste.Enabled = True
                        Else
                            mnuPaste.Enabled = False
                        End If
                    Else
                        mnuPaste.Enabled = False
                    End If
                    mnuArchive.Enabled = True
                Case ObjectType.Project
                    mnuNewTask.Enabled = True
                    mnuNewProject.Enabled = False
                    mnuSubCopy.Enabled = True
                    mnuSubCopy2.Enabled = True
                    mnuCopyJob.Enabled = False
                    mnuCopyItem.Enabled = True
                    mnuCut.Enabled = True

                    mnuArchive.Enabled = True

                    If CopyObject.copyStatus = CopyStatusEnum.Available Then
                        If CopyObject.dataType = ObjectType.Task Or CopyObject.dataType = ObjectType.Job Then
                            mnuPaste.Enabled = True
                        Else
                            mnuPaste.Enabled = False
                        End If
                    Else
                        mnuPaste.Enabled = False
                    End If

                Case ObjectType.Task
                    mnuNewProject.Enabled = False
                    mnuNewTask.Enabled = False
                    mnuSubCopy.Enabled = True
                    mnuSubCopy2.Enabled = True
                    mnuCopyJob.Enabled = False
                    mnuCopyItem.Enabled = True
                    mnuCut.Enabled = True
                    mnuArchive.Enabled = False

                    If CopyObject.copyStatus = CopyStatusEnum.Available Then
                        If CopyObject.dataType = ObjectType.Job Then
                            mnuPaste.Enabled = True
                        Else
                            mnuPaste.Enabled = False
                        End If
                    Else
                        mnuPaste.Enabled = False
                    End If
                Case Else
                    mnuNewProject.Enabled = False
                    mnuNewTask.Enabled = False
                    mnuSubCopy.Enabled = True
                    mnuSubCopy2.Enabled = True
                    ' Only a job enables Copy Job.
                    mnuCopyJob.Enabled = True
                    mnuCopyItem.Enabled = True
                    mnuCut.Enabled = True
                    mnuArchive.Enabled = False
            End Select
        Catch ex As Exception
            'error thrown when there are no items in the listview.
            mnuNewProject.Enabled = False
            mnuNewTask.Enabled = False
            mnuSubCopy.Enabled = False
            mnuSubCopy2.Enabled = False
            mnuCopyJob.Enabled = False
            mnuCopyItem.Enabled = False
            mnuCut.Enabled = False
            mnuArchive.Enabled = False
        End Try


    End Sub
    ''' <summary>
    ''' Stores the selected node's Tag and its kind in CopyObject, marked as a copy action and
    ''' Available, which the paste checks in CheckSelectedTask and ctxTasks_Popup read. A node must
    ''' be selected, since its Tag is read directly.
    ''' </summary>
    Private Sub CopyItem()

        CopyObject = New CopyDataInfo
        CopyObject.dataType = BClass.GetObjectType(tvClients.SelectedNode.Tag)
        CopyObject.copyData = tvClients.SelectedNode.Tag
        CopyObject.copyAction = CopyActionEnum.copy
        CopyObject.copyStatus = CopyStatusEnum.Available
        ' ManageButtons refreshes the buttons once the copy is stored; the Paste items change only
        ' when the menus are next set up.
        ManageButtons()

    End Sub

End Class
