Option Strict Off
Option Explicit On

Imports BriveNor
Imports BriveNor.BriveNorData
Imports BriveNor.PocketGuid

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This holds the text form of the ID of the job just started.
    ''' </summary>
    Private RunningJobID As String
    ''' <summary>
    ''' When left at the default Date value, the summary covers the whole file.
    ''' </summary>
    Private FirstDate As Date

    ''' <summary>
    ''' This is shared by every frmMain, so closing any form closes the one database.
    ''' </summary>
    Public Shared BClass As New BriveNorData
    Private WithEvents m_JobDatePicker As BrineVex.DateTimePickerControl.DateTimePicker

    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents tvClients As System.Windows.Forms.TreeView
    Friend WithEvents lblSummary As System.Windows.Forms.Label
    Friend WithEvents pgbMain As System.Windows.Forms.ProgressBar

    Private Sub PopJobDetails(ByVal JobDetails As BriveNorData.JobDetails)
        '--------------------------------------------
        '
        '  This subroutine gets fired when we need
        '  to populate the GUI with the details of
        '  the selected Job. 
        '
        '--------------------------------------------

        'Set the last selected description combobox item
        'the the selected Job description (this is for
        'when the logged in user leaves the program to
        'add in additional description items.
        txtComments.Text = JobDetails.Description
        ' Text is set as well so the description still shows when it is not one of the combo's
        ' list items.
        cmbDescription.SelectedItem = JobDetails.Description
        cmbDescription.Text = JobDetails.Description

        'Set the date selector in the GUI
        ' The picker takes only the calendar date. Times of day go to the time boxes below.
        Me.m_JobDatePicker.Value = New Date(Year(JobDetails.StartTime), Month(JobDetails.StartTime), DateAndTime.Day(JobDetails.StartTime))

        'Set the time and duration boxes
        If DataManager.Settings.EntryMethod = TimeEntryMode.FullTimer Then
            Me.tbStartTime.Time = New TimeBoxControl.Time(JobDetails.StartTime.Hour, JobDetails.StartTime.Minute)
            ' Only stopped or paused jobs have an end time worth showing. A running job's end box
            ' shows the current time, as Stop and Pause read it.
            If JobDetails.JobStatus = JobStatus.Completed Or JobDetails.JobStatus = JobStatus.Paused Then
                Me.tbEndTime.Time = New TimeBoxControl.Time(JobDetails.EndTime.Hour, JobDetails.EndTime.Minute)
            Else
                Me.tbEndTime.Time = New TimeBoxControl.Time(Now.Hour, Now.Minute)
            End If

            Me.txtRestTime.Text = FormatDuration(JobDetails.Rest).FormatedDuration


        Else
            'This is when we are using -Est Duration- mode rather than -Open/Close- times
            If JobDetails.Duration > 0 Then
                'If the job is currently running
                If JobDetails.Rest > 0 Then
                    ' With rest recorded, the figure shown is the span between start and end less
                    ' rest, not the stored Duration. 09:00 to 10:30 with 15 rest shows 90 - 15 =
                    ' 75.
                    Me.txtDuration.Text = FormatDuration(DateDiff(DateInterval.Minute, JobDetails.StartTime, JobDetails.EndTime) - JobDetails.Rest).FormatedDuration
                Else
                    'If not!
                    Me.txtDuration.Text = FormatDuration(JobDetails.Duration).FormatedDuration
                End If
            Else
                Me.txtDuration.Text = FormatDuration(JobDetails.Duration).FormatedDuration
            End If
        End If
    End Sub

    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        '--------------------------------------------
        '
        '  This subroutine occurrs when the
        '  program is closed by the logged in user
        '
        '--------------------------------------------

        BClass.closeDB()

    End Sub

    ''' <summary>
    ''' The combo is used only when the setting asks for it and the combo is visible. Otherwise the
    ''' textbox text is returned.
    ''' </summary>
    Private Function GetJobDescriptionText() As String
        '--------------------------------------------
        '
        '  Depending on the option used to add in
        '  the Job description, this function returns
        '  the string used to describe the selected Job.
        '
        '--------------------------------------------

        If DataManager.Settings.DescriptionUseCombo = True And cmbDescription.Visible = True Then
            'If we are using a combobox to set the job
            'description
            Return cmbDescription.Text
        Else
            'If we are using a textbox to set the job
            'description. Use the textbox to record and
            'update the job description
            Return txtComments.Text
        End If

    End Function

    ''' <summary>
    ''' The action depends on the button caption: Start adds a job, Stop finishes the selected job,
    ''' and Update rewrites it. Both early exits hide the progress bar and reset the cursor.
    ''' </summary>
    Private Sub cmdStartStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStartStop.Click
        '-----------------------------------------------------
        '
        '   This subroutine is called when the user wants to
        '   start or stop work on a particular job. Depending
        '   on the state of the Start/Stop button, the job is
        '   started or stopped. If the button is a Start button
        '   the user wants to start work on a job. If it is a
        '   Stop button, the user wants to end the job.
        '   Before a job is started or stopped, all of the GUI
        '   components are read to get the job description, the
        '   start and end times of the job, how long there were
        '   resting (if any) between the start and end times.
        '   Once all the above has been read, the program will
        '   start or stop a job and add the job to the treeview.
        '   At the end of the subroutine, the GUI is cleaned up
        '   and "reset".
        '
        '-----------------------------------------------------

        Dim j As BriveNorData.JobDetails

        Dim JobDesc As String
        Dim dtStartTime As Date
        Dim dtEndTime As Date
        Dim intDuration As Integer
        Dim intRestTime As Integer
        Dim JobID As Guid

        Dim tv As TreeNode
        Dim ParentInfo As TreeParentInfo
        Dim JobDetails As JobDetails
        Dim TimeData As BriveNorData.ValidTimes
        Dim j_parentID As Guid

        Try
            JobDesc = GetJobDescriptionText()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Invalid Description")
            Exit Sub
        End Try

        'Populate the progress bar then make it visible to the user
        pgbMain.Maximum = 11
        pgbMain.Visible = True
        pgbMain.Value = 0

        'Disable the InputPanel while we are writing data
        InputPanel1.Enabled = False

        'Set the cursor to an hour glass so the user knows we are doing stuff!
        Cursor.Current = Cursors.WaitCursor
        ' The repaint makes the progress bar and wait cursor appear before the work below ties up
        ' the screen.
        Refresh()

        '--------------------------------------------
        '
        '  If we are clicking on a temporary
        '  node (which will not have a vaild
        '  BriveNorData.JobDetails structure
        '  cast as the node tag, we should create
        '  it locally.
        '
        '--------------------------------------------
        If BClass.GetObjectType(tvClients.SelectedNode.Tag) = ObjectType.Job Then
            ParentInfo = New TreeParentInfo
            JobDetails = CType(tvClients.SelectedNode.Tag, JobDetails)
            ParentInfo.ItemID = JobDetails.JobID
            ParentInfo.Description = JobDetails.Description
            ParentInfo.ItemType = ObjectType.Job
        Else
            ParentInfo = CType(tvClients.SelectedNode.Tag, TreeParentInfo)
        End If


        'Make sure the job description is right length for data storage
        If JobDesc.Length > 255 Then
            MsgBox("The description field must be less than or equal to 255 characters long", MsgBoxStyle.Exclamation, "Invalid Description")
            pgbMain.Visible = False
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        'Move the progress bar one step
        pgbMain.Value += 1

        'Get the selected node's parent ID
        Try
            j_parentID = ParentInfo.ItemID
        Catch ex As Exception
        End Try

        pgbMain.Value += 1

        'Get the selected node's Job Note
        'If the selected node is a temporary node, create a JobDetails
        'variable with the description passed to that structure.
        If BClass.GetObjectType(tvClients.SelectedNode.Tag) = ObjectType.Job Then
            j = CType(tvClients.SelectedNode.Tag, JobDetails)
        End If

        pgbMain.Value += 1

        'Depending on how we are entering the times and date, do some calculations
        Try
            ' The second date passed to ValidateTimes is the end date. An Update in Open/Close
            ' mode keeps the job's stored end date, Stop uses today, and every other case uses the
            ' picker date for both.
            If cmdStartStop.Text = "Update" And DataManager.Settings.EntryMethod = TimeEntryMode.FullTimer Then
                TimeData = BClass.ValidateTimes(Me.m_JobDatePicker.Value, CDate(j.EndTime.ToShortDateString), _
                                                    Me.tbStartTime.Time.Hours, Me.tbStartTime.Time.Minutes, _
                                                    Me.tbEndTime.Time.Hours, Me.tbEndTime.Time.Minutes, _
                                                    txtRestTime.Text)

            ElseIf cmdStartStop.Text = "Stop" Then

                'If not, the times entered must be todays' date
                TimeData = BClass.ValidateTimes(Me.m_JobDatePicker.Value, Date.Today(), _
                                                    Me.tbStartTime.Time.Hours, Me.tbStartTime.Time.Minutes, _
                                                    Me.tbEndTime.Time.Hours, Me.tbEndTime.Time.Minutes, _
                                                    txtRestTime.Text)
            Else
                'If we are updating an existing completed job, save under the selected day (so save using the <m_JobDatePicker.Value> for both date parameters)
                TimeData = BClass.ValidateTimes(Me.m_JobDatePicker.Value, Me.m_JobDatePicker.Value, _
                                                    Me.tbStartTime.Time.Hours, Me.tbStartTime.Time.Minutes, _
                                                    Me.tbEndTime.Time.Hours, Me.tbEndTime.Time.Minutes, _
                                                    txtRestTime.Text)
            End If

            dtStartTime = TimeData.StartTime
            'If we are adding a completed task, then also...
            If TimeData.isCompleteStartStop Then
                dtEndTime = TimeData.EndTime
                intDuration = TimeData.Duration
                ' The end box is rewritten with the validated end time, so the screen shows what
                ' will be saved.
                Me.tbEndTime.Time = New TimeBoxControl.Time(TimeData.EndTime.Hour, TimeData.EndTime.Minute)
            Else
                dtEndTime = Now
                'Set the stop time of the job
                intDuration = DateDiff(DateInterval.Minute, dtStartTime, dtEndTime)
            End If
            'Set the duration and rest time
            intRestTime = TimeData.RestTime


        Catch ex As Exception
            'Show the exception message to the logged in user.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Invalid Times Entered")
            'Hide the progress bar
            pgbMain.Visible = False
            'Reset the cursor
            Cursor.Current = Cursors.Default
            Exit Sub

        End Try

        pgbMain.Value += 1

        ' The button caption decides the action, so these strings must match the captions exactly.
        ' Any other caption changes no job but still runs the cleanup below.
        Select Case cmdStartStop.Text
            Case "Stop"
                'Update the description based on the previously entered Job details
                JobID = j.JobID

                'Make sure we have the latest details for the
                'To Do list item.
                j = CType(tvClients.SelectedNode.Tag, JobDetails)

                'If we are stopping a Paused job, we must remember to add
                'to the job duration the rest added when an earlier Stop
                'was pressed.
                If j.JobStatus = JobStatus.Paused AndAlso DateDiff(DateInterval.Minute, Now, TimeData.EndTime) = 0 Then
                    intRestTime = DateDiff(DateInterval.Minute, j.EndTime, Now) + intRestTime
                End If

                'Ensure the database's running job table is cleared
                'of the currently being stopped job.
                BClass.FinishJob(JobID, dtEndTime, intDuration, JobDesc, intRestTime)
                pgbMain.Value += 1

                'Get the latest job information
                j = BClass.GetJobDetails(JobID)

                'First remove the running job icon
                SetParentIcons(tvClients.SelectedNode.Parent, True, 0)
                pgbMain.Value += 1

                'Update the tree view with the new out, or paused data
                tvClients.SelectedNode.Tag = j
                tvClients.SelectedNode.Text = BClass.GenerateJobString(j, j.Duration, j.Rest)
                ' Index 3 is also given to completed jobs added under Start. Running jobs use 6.
                tvClients.SelectedNode.ImageIndex = 3
                pgbMain.Value += 1

                RunningJobID = ""

                'Finally remove the running job from
                'the running jobs list.
                BClass.RemoveRunningJob(JobID)

                'and remove it from the paused jobs list
                BClass.RemovePausedJob(JobID)

                'Remove the node tag from the running nodes collection.
                Me.RemoveFromRunningNodes(JobID)

                Call ManageButtons()
                pgbMain.Value += 3

            Case "Update"
                JobID = j.JobID

                ' In ClockStamped mode nothing is written here. The node text is still rebuilt
                ' from the stored job with the entered duration and rest.
                If DataManager.Settings.EntryMethod = TimeEntryMode.BlockPunch Then
                Else
                    BClass.UpdateJob(JobID, dtStartTime, dtEndTime, JobDesc, intDuration, intRestTime, JobStatus.Completed)
                    pgbMain.Value += 2
                End If

                tvClients.SelectedNode.Text = BClass.GenerateJobString(BClass.GetJobDetails(JobID), intDuration, intRestTime)
                pgbMain.Value += 1

                'Get the latest job information
                tvClients.SelectedNode.Tag = BClass.GetJobDetails(JobID)
                pgbMain.Value += 3


            Case "Start"
                Dim tmpDetails As New BriveNorData.JobDetails
                'When we want to add a new task, we need to:-
                '   Add a DB entry for the task (get its row id)
                '   Create a node in the treeview
                '   Associate the db dataRow with that of the node (rather instead of trying to read the data (icon type) in a node structure 
                '   (could also add a TAG to the slected client in the treeview)

                With tmpDetails
                    .JobID = NewGuid()
                    .ParentType = ParentInfo.ItemType
                    .nonChargable = BClass.isObjectNonChargable(ParentInfo.ItemType, ParentInfo.ItemID)
                    .ParentID = j_parentID
                    .Description = JobDesc
                    .StartTime = dtStartTime
                    .Duration = 0
                    ' The default Date value stands for "no end time yet" on a running job.
                    .EndTime = CDate(Nothing)
                    .Rest = 0
                    .JobStatus = JobStatus.InProgress
                End With

                pgbMain.Value += 1

                pgbMain.Value += 1

                ' The new job's ID is kept as text so it can be read back with New Guid(RunningJobID).
                ' It is cleared once the job is stopped or added as completed.
                RunningJobID = tmpDetails.JobID.ToString

                ' An end time later than the start time lets the user save the job as already
                ' finished instead of running.
                If (tbEndTime.Time > tbStartTime.Time) Then
                    If MsgBox("You have entered an end time for this job, would you like to end the job using the time you have specified?", MsgBoxStyle.YesNo, "Add completed job?") = MsgBoxResult.Yes Then
                        'Calculate the correct duration value
                        intDuration = DateDiff(DateInterval.Minute, dtStartTime, dtEndTime)

                        'Write the completed task data to the database
                        With tmpDetails
                            .JobStatus = JobStatus.Completed
                            .Duration = intDuration
                            .EndTime = dtEndTime
                            .Rest = intRestTime
                        End With

                        BClass.AddJob(tmpDetails)

                        pgbMain.Value += 1

                        Refresh()
                        'Add the node to the treeview
                        tv = tvClients.SelectedNode.Nodes.Add(BClass.GenerateJobString(tmpDetails, intDuration, intRestTime))
                        tv.ImageIndex = 3
                        tv.SelectedImageIndex = 4
                        tv.Tag = BClass.GetJobDetails(New Guid(RunningJobID))
                        pgbMain.Value += 1

                        'Clear the last jobid saved
                        RunningJobID = ""
                    Else
                        'If the user selects <No> then we carry on and add the
                        'task as a running task (even though an end time has been 
                        'recorded with an estimated start time.

                        'Add the job to the database AND get the row id of the entry
                        BClass.AddJob(tmpDetails)

                        'Add a new node to the treeview which is the currently selected
                        'node and set its image index to running job, and last of all
                        'set its row id so we can update it later without having to search
                        'for it again.
                        tv = tvClients.SelectedNode.Nodes.Add(BClass.GenerateJobString(tmpDetails, intDuration, intRestTime))
                        pgbMain.Value += 1
                        tv.ImageIndex = 6
                        tv.SelectedImageIndex = 4
                        ' In this path the tag is read back from the database. When no end time
                        ' was entered, the tag is the local tmpDetails.
                        tv.Tag = BClass.GetJobDetails(New Guid(RunningJobID))

                        'set the focus to a running task which as just been added.
                        tvClients.SelectedNode = tv

                        'Set all the parent icons to running
                        SetParentIcons(tv.Parent, False, 0)

                        'Add the job to the list of running jobs
                        BClass.AddToRunningJobList(tmpDetails)

                        'Add the joburl and node to the <RunningNodes> collection
                        AddtoRunningNodes(tmpDetails.JobID, tv)
                        pgbMain.Value += 1
                    End If
                Else
                    'If no end time has been recorded, just add the running job

                    'Add the job to the database AND get the row id of the entry
                    BClass.AddJob(tmpDetails)

                    'Add a new node to the treeview which is the currently selected
                    'node and set its image index to running job, and last of all
                    'set its row id so we can update it later without having to search
                    'for it again.
                    tv = tvClients.SelectedNode.Nodes.Add(BClass.GenerateJobString(tmpDetails, 0, 0))
                    pgbMain.Value += 1
                    tv.ImageIndex = 6
                    tv.SelectedImageIndex = 4
                    tv.Tag = tmpDetails

                    'set the focus to a running task which as just been added.
                    tvClients.SelectedNode = tv

                    'Set all the parent icons to running
                    SetParentIcons(tv.Parent, False, 0)

                    pgbMain.Value += 1

                    'Add the job to the list of running jobs
                    BClass.AddToRunningJobList(tmpDetails)

                    'Add the joburl and node to the <RunningNodes> collection
                    AddtoRunningNodes(tmpDetails.JobID, tv)
                End If

                'Finally make sure we are aware that the user is working on 
                'a running task even if not selected, or the treeview is repainted.
                Call CheckSelectedTask()
                pgbMain.Value += 1

                'Toggle the state of the stop/start button
                Call ManageButtons()
                pgbMain.Value += 1
        End Select
        pgbMain.Value += 1

        'Disable the InputPanel after clicking the button
        'to stop/start a task.
        InputPanel1.Enabled = False

        'Repopulate the last used description combobox
        'so the currently used last description is available
        'as the first item in the combobox drop down menu list
        PopulateDescriptionCombo()

        'Reset the cursor
        Cursor.Current = Cursors.Default

        'Hide the progress bar
        pgbMain.Visible = False

    End Sub

    ''' <summary>
    ''' Totals are in minutes with rest taken off. A running job counts up to now: started 09:00,
    ''' now 10:30, rest 10 gives 80. A finished job gives duration minus rest: 120 - 15 = 105.
    ''' </summary>
    Private Sub ShowSummary(ByVal ItemID As Guid, ByVal itemType As ObjectType)
        '-----------------------------------------------------
        '
        '   This Sub shows the total time spent on
        '   a client. This can be from today's date
        '   or for the whole of the current file.
        '   The value is read from the top-most screen
        '   label in the File->Summary menu item
        '
        '-----------------------------------------------------

        Dim Duration As Integer = 0
        Dim sqlParentID As String = ItemID.ToString

        Dim dr() As DataRow
        Dim drSubtask() As DataRow
        Dim i, j As Integer
        Dim tf As TimeFormat

        Select Case itemType
            Case ObjectType.Client
                lblSummary.Text = ""

            Case ObjectType.Project

                'First seach for and add the rest time for all the main tasks
                dr = DataManager.dsProjects.Tables("tasks").Select("ProjectID='" & ItemID.ToString & "'")
                For i = 0 To dr.Length - 1

                    'Get all the jobs logged under both the main task ID AND its parent job ID
                    drSubtask = DataManager.dsJobData.Tables("jobs").Select("parenttype=" & ObjectType.Task & _
                                                                            " and parentid='" & dr(i).Item("taskid") & "'")

                    'Get the total rest time associated with THIS subtask
                    For j = 0 To drSubtask.Length - 1
                        If drSubtask(j)("JobStatus") = JobStatus.InProgress Then
                            'if the job is running, calculate the time up to now and remove the subsequent rest time
                            Duration += DateDiff(DateInterval.Minute, fromSQLDate(drSubtask(j)("StartTime")), Now) - drSubtask(j)("Rest")
                        Else
                            Duration += drSubtask(j)("duration") - drSubtask(j)("rest")
                        End If
                    Next j
                Next i

                'get all the jobs raised under the selected Project
                dr = DataManager.dsJobData.Tables("Jobs").Select("parenttype=1 and parentid='" & ItemID.ToString & "'")

                For j = 0 To dr.Length - 1
                    If dr(j)("JobStatus") = JobStatus.InProgress Then
                        'if the job is running, calculate the time up to now and remove the subsequent rest time
                        Duration += DateDiff(DateInterval.Minute, fromSQLDate(dr(j)("StartTime")), Now) - dr(j)("Rest")
                    Else
                        Duration += dr(j)("duration") - dr(j)("rest")
                    End If
                Next j

                tf = FormatDuration(Duration)
                ' A FirstDate left at the default Date value means no start date was set, so the
                ' label speaks of the whole file.
                If FirstDate <> CDate(Nothing) Then
                    lblSummary.Text = tf.FormatedDuration & " " & tf.FormatString & " recorded since " & FirstDate.ToShortDateString
                Else
                    lblSummary.Text = tf.FormatedDuration & " " & tf.FormatString & " in current file"
                End If

            Case ObjectType.Task

                'first get all the tasks associated with the group
                dr = DataManager.dsJobData.Tables("Jobs").Select("parenttype=0 and parentid='" & ItemID.ToString & "'")

                'Add JobTask totals
                For j = 0 To dr.Length - 1
                    If dr(j)("JobStatus") = JobStatus.InProgress Then
                        'if the job is running, calculate the time up to now and remove the subsequent rest time
                        Duration += DateDiff(DateInterval.Minute, fromSQLDate(dr(j)("StartTime")), Now) - dr(j)("Rest")
                    Else
                        Duration += dr(j)("duration") - dr(j)("rest")
                    End If
                Next j

                tf = FormatDuration(Duration)
                If FirstDate <> CDate(Nothing) Then
                    lblSummary.Text = tf.FormatedDuration & " " & tf.FormatString & " recorded since " & FirstDate.ToShortDateString
                Else
                    lblSummary.Text = tf.FormatedDuration & " " & tf.FormatString & " in current file"
                End If

            Case Else
                lblSummary.Text = ""

        End Select

    End Sub

    ''' <summary>
    ''' After collapsing, the running-task check is done again, just as it is after starting a job.
    ''' </summary>
    Private Sub CollapseAll()
        Me.tvClients.CollapseAll()
        CheckSelectedTask()
    End Sub

    Private Sub ExpandAll()
        Me.tvClients.ExpandAll()
    End Sub
End Class
