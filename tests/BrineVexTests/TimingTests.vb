Imports System.IO
Imports BriveNor
Imports Xunit

''' <summary>The entry tab's timing jobs, driven through the main window's buttons and menus.</summary>
Public Class TimingTests
    ''' <summary>
    ''' Reads the job a tree node carries in its Tag; CType throws InvalidCastException if the node
    ''' holds some other kind of tag, such as a task's.
    ''' </summary>
    Private Shared Function Job(n As TreeNode) As BriveNorData.JobDetails
        Return CType(n.Tag, BriveNorData.JobDetails)
    End Function

    ''' <summary>
    ''' Finds a job under a task by its description, taking the last match when descriptions repeat;
    ''' Last throws when none match, and every child it scans goes through Job, so those children
    ''' must carry JobDetails tags.
    ''' </summary>
    Private Shared Function JobNode(task As TreeNode, description As String) As TreeNode
        Return task.Nodes.Cast(Of TreeNode).Last(Function(n) Job(n).Description = description)
    End Function

    <Fact>
    Public Sub FullTimerStartsStopsUpdatesAndAddsCompletedJobs()
        Dim main = MainWindow.Start("tmFull")
        Try
            ' The fixture starts with a job selected, and its parent is the task that the new jobs
            ' below are started under.
            Dim task = main.tvClients.SelectedNode.Parent
            ' Start on the task: a running job, written to the job file and selected.
            main.tvClients.SelectedNode = task
            main.txtComments.Text = "Survey"
            ' With the task selected, Start creates a job from the comment text, and the new job
            ' becomes the selected node.
            main.cmdStartStop.PerformClick()
            Dim survey = main.tvClients.SelectedNode
            Assert.Equal("Survey", Job(survey).Description)
            Assert.Equal(BriveNorData.JobStatus.InProgress, Job(survey).JobStatus)
            ' Image 6 is the icon these tests pair with an in-progress job; 3 goes with completed
            ' and 5 with paused.
            Assert.Equal(6, survey.ImageIndex)
            ' The job file is named after the fixture, so the new running job must already be
            ' written to disk at this point.
            Assert.Contains("Survey", File.ReadAllText(Docs & "tmFull.bjf"))

            ' Two jobs run: the task refuses a third.
            main.tvClients.SelectedNode = task
            ' The limit shows as a disabled Start button, not as a message.
            Assert.False(main.cmdStartStop.Enabled)

            ' The job selected at start (begun hours ago) stops at once with its end and duration.
            Dim drawing = JobNode(task, "Drawing")
            main.tvClients.SelectedNode = drawing
            ' Messages is cleared so that Assert.Empty proves stopping showed no prompt or error.
            Messages.Clear()
            main.cmdStartStop.PerformClick()
            Assert.Empty(Messages)
            ' The job is read back through BClass, not from the node's Tag, so the checks cover
            ' what was stored.
            Dim stopped = BrineVex.frmMain.BClass.GetJobDetails(RunningJob.JobID)
            Assert.Equal(BriveNorData.JobStatus.Completed, stopped.JobStatus)
            Assert.True(stopped.EndTime > RunningJob.StartTime)
            ' Duration is the whole minutes DateDiff counts between start and end; for example,
            ' 07:00 to 09:45 gives 165.
            Assert.Equal(CInt(DateDiff(DateInterval.Minute, RunningJob.StartTime, stopped.EndTime)), stopped.Duration)
            Assert.Equal(3, drawing.ImageIndex)

            ' A finished job changed and saved with Update; an end before the start is refused.
            Assert.Equal("Update", main.cmdStartStop.Text)
            main.txtComments.Text = "Drawings"
            main.cmdStartStop.PerformClick()
            Assert.Equal("Drawings", BrineVex.frmMain.BClass.GetJobDetails(RunningJob.JobID).Description)
            ' An end of 9:00 before a start of 10:00 makes Update reject the edit with a message.
            main.tbStartTime.Time = New TimeBoxControl.Time(10, 0)
            main.tbEndTime.Time = New TimeBoxControl.Time(9, 0)
            main.cmdStartStop.PerformClick()
            Assert.Equal({"Invalid Times Entered"}, Messages)

            ' Start with an end after the start offers to add a completed job.
            main.tvClients.SelectedNode = task
            main.txtComments.Text = "Meeting"
            ' 1:00 to 2:30 is 90 minutes, the Duration asserted below, and the prompt is the last
            ' message shown before the job appears.
            main.tbStartTime.Time = New TimeBoxControl.Time(1, 0)
            main.tbEndTime.Time = New TimeBoxControl.Time(2, 30)
            main.cmdStartStop.PerformClick()
            Assert.Equal("Add completed job?", Messages.Last)
            Dim meeting = Job(JobNode(task, "Meeting"))
            Assert.Equal(BriveNorData.JobStatus.Completed, meeting.JobStatus)
            Assert.Equal(90, meeting.Duration)

            ' A description over 255 characters is refused.
            main.txtComments.Text = New String("x"c, 256)
            ' 256 is one past the 255-character limit. The task still has three jobs (Drawing,
            ' Survey and Meeting), so nothing was added.
            main.cmdStartStop.PerformClick()
            Assert.Equal("Invalid Description", Messages.Last)
            Assert.Equal(3, task.Nodes.Count)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PauseAndRestartAddThePausedTimeToTheRest()
        ' The fixture selects the running job, so Pause acts on it at once.
        Dim main = MainWindow.Start("tmPause")
        Try
            Dim node = main.tvClients.SelectedNode
            ' Pausing saves the job as Paused with its time so far and drops it from RunningJobs.
            ' The node text is then rebuilt from the saved duration and rest.
            main.cmdPause.PerformClick()
            Assert.Equal(5, node.ImageIndex)
            Dim saved = BrineVex.frmMain.BClass.GetJobDetails(RunningJob.JobID)
            Assert.Equal(BriveNorData.JobStatus.Paused, saved.JobStatus)
            ' The node shows the duration saved at the pause.
            Assert.True(saved.Duration > 0)
            Assert.Equal(BrineVex.frmMain.BClass.GenerateJobString(saved, saved.Duration, saved.Rest), node.Text)
            Assert.Equal(0, BriveNorData.RunningJobs.Count)
            Assert.Equal("Restart", main.cmdPause.Text)

            ' Paused for 30 minutes, then restarted.
            Dim paused = Job(node)
            ' Moving EndTime 30 minutes back makes Restart count 30 minutes of rest; InRange
            ' allows 31 in case a minute boundary passes between these calls.
            paused.EndTime = Now.AddMinutes(-30)
            ' The changed job is stored back in the node's Tag, and Restart reads the paused job
            ' from there.
            node.Tag = paused
            main.cmdPause.PerformClick()
            Dim restarted = BrineVex.frmMain.BClass.GetJobDetails(RunningJob.JobID)
            Assert.Equal(BriveNorData.JobStatus.InProgress, restarted.JobStatus)
            Assert.InRange(restarted.Rest, 30, 31)
            Assert.Equal(6, node.ImageIndex)
            Assert.Equal("Pause", main.cmdPause.Text)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DurationsModeAddsAndUpdatesJobsOfTheTypedLength()
        Dim main = MainWindow.Start("tmDurations")
        Try
            Dim task = main.tvClients.SelectedNode.Parent
            ' Refused while a job runs; allowed once it is stopped, and saved.
            main.mnuEntryDurations.PerformClick()
            Assert.Equal("Jobs still running", Messages.Last)
            ' Stopping the fixture's running job is what lets the second try switch the mode.
            main.cmdStartStop.PerformClick()
            main.mnuEntryDurations.PerformClick()
            Assert.Equal("Durations", main.tabEntry.Text)
            Assert.True(main.mnuEntryDurations.Checked)
            ' The mode is persisted: the settings XML holds EntryMode with the value 2 for
            ' Durations.
            Assert.Contains("EntryMode</SettingName><SettingValue>2", File.ReadAllText(Docs & "BriveNorSettings.xml"))

            ' With AssumeDurationHours off, the loop expects "90" to be read as minutes, "1.5" as
            ' hours and "1:30" as hours and minutes, each giving 90 minutes.
            BriveNorData.DataManager.Settings.AssumeDurationHours = False
            main.tvClients.SelectedNode = task
            Dim picked = Today.AddDays(-1)
            ' Single throws unless the tab has exactly one date picker. Yesterday's date becomes
            ' the start date of the new jobs, which is checked after the loop.
            main.tabEntry.Controls.OfType(Of BrineVex.DateTimePickerControl.DateTimePicker).Single.Value = picked
            For Each typed In {"90", "1.5", "1:30"}
                main.txtComments.Text = "Call " & typed
                main.txtDuration.Text = typed
                main.cmdEnterDuration.PerformClick()
                Dim added = Job(JobNode(task, "Call " & typed))
                Assert.Equal(90, added.Duration)
                Assert.Equal(BriveNorData.JobStatus.Completed, added.JobStatus)
            Next
            Assert.Equal(picked, Job(JobNode(task, "Call 90")).StartTime.Date)

            ' A job selected and changed is updated.
            Dim node = JobNode(task, "Call 1:30")
            main.tvClients.SelectedNode = node
            ' Selecting an existing job relabels Enter as Update, so 2:00 saves 120 minutes onto
            ' the same JobID.
            Assert.Equal("Update", main.cmdEnterDuration.Text)
            main.txtDuration.Text = "2:00"
            main.cmdEnterDuration.PerformClick()
            Assert.Equal(120, BrineVex.frmMain.BClass.GetJobDetails(Job(node).JobID).Duration)

            ' Over 50 characters is refused in this mode.
            main.txtComments.Text = New String("x"c, 51)
            main.cmdEnterDuration.PerformClick()
            Assert.Equal("Invalid Description", Messages.Last)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CopyToNewFindRunningJobAndTheRunningTimeRefresh()
        Dim main = MainWindow.Start("tmCopy")
        Try
            Dim drawing = main.tvClients.SelectedNode
            Dim task = drawing.Parent
            ' The recent descriptions fill the list; Copy To New readies a job under the same task.
            BriveNorData.DataManager.Settings.DescriptionUseCombo = True
            Assert.True(main.mnuCopyJob2.Enabled)
            main.mnuCopyJob2.PerformClick()
            Assert.Same(task, main.tvClients.SelectedNode)
            Assert.True(main.cmbDescription.Visible)
            Assert.Equal("Drawing", main.cmbDescription.Text)
            ' Starting from that state gives a second running Drawing job with its own JobID, and
            ' its description joins the combo's list.
            main.cmdStartStop.PerformClick()
            Dim second = main.tvClients.SelectedNode
            Assert.Equal("Drawing", Job(second).Description)
            Assert.NotEqual(RunningJob.JobID, Job(second).JobID)
            Assert.True(main.cmbDescription.Items.Contains("Drawing"))

            ' Find Running Job goes from one running job to the next.
            Assert.True(main.mnuFindRunningJob.Enabled)
            ' Find Running Job steps through the two running jobs in order: first the fixture's
            ' Drawing, then the copy.
            main.mnuFindRunningJob.PerformClick()
            Assert.Same(drawing, main.tvClients.SelectedNode)
            main.mnuFindRunningJob.PerformClick()
            Assert.Same(second, main.tvClients.SelectedNode)

            ' The timer brings the running jobs' time up to now.
            main.Timer1.Interval = 50
            PumpUntil(Function() Job(drawing).Duration > 0 AndAlso main.lblSummary.Text.StartsWith("Job in progress for"), 5)
            ' The lower bound allows one minute below DateDiff's count since the start; the upper
            ' bound is a day in minutes, 24 * 60 = 1440.
            Assert.InRange(Job(drawing).Duration, CInt(DateDiff(DateInterval.Minute, RunningJob.StartTime, Now)) - 1, 24 * 60)
            Assert.StartsWith("Job in progress for", main.lblSummary.Text)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PropertiesEditAndSaveTheJobAndKeepTheLimit()
        Dim main = MainWindow.Start("tmProps")
        Try
            Dim drawing = main.tvClients.SelectedNode
            ' Properties opens frmJobDetails and hides the main window until that form closes, so
            ' the test waits for the window to be visible again before reading the saved job.
            main.mnuEditItem.PerformClick()
            Dim details = Application.OpenForms.OfType(Of BrineVex.frmJobDetails).Single
            Assert.False(main.Visible)
            Assert.Equal("Drawing", details.txtDescription.Text)
            details.txtDescription.Text = "Plans"
            details.cmbStatus.Text = "Completed"
            ' Closing the form saves the edits: the new description and the Completed status,
            ' which image 3 shows.
            details.Close()
            PumpUntil(Function() main.Visible, 5)
            Assert.True(main.Visible)
            Dim saved = BrineVex.frmMain.BClass.GetJobDetails(RunningJob.JobID)
            Assert.Equal("Plans", saved.Description)
            Assert.Equal(BriveNorData.JobStatus.Completed, saved.JobStatus)
            Assert.Equal(3, drawing.ImageIndex)
            ' Update on the Full Timer tab keeps what the job's Properties saved.
            main.cmdStartStop.PerformClick()
            Assert.Equal("Plans", BrineVex.frmMain.BClass.GetJobDetails(RunningJob.JobID).Description)

            ' With two jobs running, a third cannot be set in progress.
            Dim task = drawing.Parent
            For Each d In {"One", "Two"}
                main.tvClients.SelectedNode = task
                main.txtComments.Text = d
                main.cmdStartStop.PerformClick()
            Next
            ' Drawing was completed above, so the two new jobs fill the limit; the status change
            ' is refused and the saved status stays Completed.
            main.tvClients.SelectedNode = drawing
            main.mnuEditItem.PerformClick()
            details = Application.OpenForms.OfType(Of BrineVex.frmJobDetails).Single
            details.cmbStatus.SelectedItem = "In Progress"
            Assert.Equal("Max Jobs already reached!", Messages.Last)
            details.Close()
            PumpUntil(Function() main.Visible, 5)
            Assert.Equal(BriveNorData.JobStatus.Completed, BrineVex.frmMain.BClass.GetJobDetails(RunningJob.JobID).JobStatus)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EveryRunningJobIsFoundAtStart()
        ' The callback given to Start adds, through bc, a task Build with an in-progress Coding
        ' job and an empty task Review, so the window opens with two running jobs.
        Dim build As New BriveNorData.TaskDetails With {.TaskID = Guid.NewGuid, .TaskName = "Build"}
        Dim main = MainWindow.Start("tmTwoRun", Sub(bc)
                                                    ' build is declared outside the callback, so its
                                                    ' TaskID is fixed before the Coding job points its
                                                    ' ParentID at it.
                                                    build.ProjectID = Project.ProjectID
                                                    bc.AddTask(build)
                                                    bc.AddTask(New BriveNorData.TaskDetails With {.TaskID = Guid.NewGuid, .ProjectID = Project.ProjectID, .TaskName = "Review"})
                                                    bc.AddJob(New BriveNorData.JobDetails With {.JobID = Guid.NewGuid, .ParentID = build.TaskID, .ParentType = BriveNorData.ObjectType.Task, .Description = "Coding", .StartTime = RunningJob.StartTime, .JobStatus = BriveNorData.JobStatus.InProgress})
                                                End Sub)
        Try
            ' Both running jobs count toward the limit, so Review's Start button is disabled and
            ' RunningJobs holds two.
            Dim site = main.tvClients.Nodes(0).Nodes(0)
            main.tvClients.SelectedNode = site.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Review")
            Assert.False(main.cmdStartStop.Enabled)
            main.tvClients.SelectedNode = site.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Build")
            Assert.Equal(2, BriveNorData.RunningJobs.Count)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PauseIsDisabledWithNothingSelected()
        ' Deleting the fixture's running job and rewriting the job file leaves nothing selected at
        ' start, and Pause must then be disabled.
        Dim main = MainWindow.Start("tmNoSel", Sub(bc)
                                                   bc.DeleteJob(RunningJob.JobID)
                                                   BriveNorData.DataManager.WriteJobFile()
                                               End Sub)
        Try
            Assert.Null(main.tvClients.SelectedNode)
            Assert.False(main.cmdPause.Enabled)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DurationsModeWithAJobRunningAndNothingSelectedRefreshesTheButtons()
        ' Opening in Durations mode with a job still running reports "Job in progress", and
        ' rebuilding the tree from the Bolt client clears the selection.
        Dim main = MainWindow.Start("tmDurRun", Sub(bc) BriveNorData.DataManager.Settings.EntryMethod = BriveNorData.TimeEntryMode.Durations)
        Try
            Assert.Contains("Job in progress", Messages)
            main.tvClients.SelectedNode = main.tvClients.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Bolt")
            main.mnuRebuildTree.PerformClick()
            Assert.Null(main.tvClients.SelectedNode)
            ' Collapse All refreshes the buttons, here with no node to read, and does not throw.
            main.mnuCollapse2.PerformClick()
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OneTouchTimerEnablesTheStartBoxOnTheWindowsThread()
        ' In One Touch Timer mode, typing a comment disables the start-time box, which is enabled
        ' again later; the handler records the thread that re-enables it, and that must be the
        ' test's UI thread.
        Dim main = MainWindow.Start("tmOneTouch", Sub(bc) BriveNorData.DataManager.Settings.EntryMethod = BriveNorData.TimeEntryMode.OneTouchTimer)
        Try
            Dim ui = Threading.Thread.CurrentThread, changedOn As Threading.Thread = Nothing
            AddHandler main.tbStartTime.EnabledChanged, Sub() If main.tbStartTime.Enabled Then changedOn = Threading.Thread.CurrentThread
            main.txtComments.Text = "Survey"
            Assert.False(main.tbStartTime.Enabled)
            ' PumpUntil's result is asserted, so a box that is never re-enabled fails here and not
            ' on Assert.Same.
            Assert.True(PumpUntil(Function() changedOn IsNot Nothing, 5))
            Assert.Same(ui, changedOn)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StopAndPauseAreDisabledOnAClientWhileAJobRuns()
        ' While the fixture's job runs, Pause is enabled on it, but selecting the first client
        ' node must disable both Start/Stop and Pause.
        Dim main = MainWindow.Start("tmClient")
        Try
            Assert.True(main.cmdPause.Enabled)
            main.tvClients.SelectedNode = main.tvClients.Nodes(0)
            Assert.False(main.cmdStartStop.Enabled)
            Assert.False(main.cmdPause.Enabled)
        Finally
            main.Close()
        End Try
    End Sub
End Class
