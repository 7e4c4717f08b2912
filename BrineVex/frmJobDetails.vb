''' <summary>
''' Lets the user view and edit one job: a tree shows its client, project and optional task
''' ancestry, and the controls below edit description, start/end date and time, rest, chargeable
''' type and status. The caller must set jobDetails and call PopulateForm, which builds the tree,
''' leaves LastNode on the job's node and fills the controls. Each edit sets chkHasChanged, and time
''' edits recompute the displayed duration through bClass.ValidateTimes. Status changes move the job
''' between the running and paused lists at once. On Closing, the times are validated again and the
''' edited job is written back with UpdateJob.
''' </summary>
Public Class frmJobDetails

 ''' <summary>
 ''' Taken from frmMain.BClass when the form is created, so this form edits through the same data
 ''' object as the main form.
 ''' </summary>
 Public bClass As BriveNor.BriveNorData = frmMain.BClass
 ''' <summary>
 ''' Must be assigned before PopulateForm runs; it is edited in place by the status handler and on
 ''' close, then passed to UpdateJob.
 ''' </summary>
 Public jobDetails As BriveNor.BriveNorData.JobDetails

 ''' <summary>
 ''' Applied to both date pickers in PopulateForm.
 ''' </summary>
 Private myFont As Font = New Font("Tahoma", 8, FontStyle.Regular)
 ''' <summary>
 ''' After PopulateForm this points at the job's own node, whose icon cmbStatus_SelectedIndexChanged
 ''' swaps, so that handler relies on PopulateForm having run first.
 ''' </summary>
 Public LastNode As TreeNode
    ''' <summary>
    ''' Set to True by every edit handler and never reset here; assigning txtDescription and txtRest
    ''' in PopulateForm can raise their TextChanged handlers, so it may already be True after
    ''' population.
    ''' </summary>
    Public chkHasChanged As Boolean

 Public Sub New()

  ' This call is required by the Windows Form Designer.
  InitializeComponent()

  ' Add any initialization after the InitializeComponent() call.
  Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.client16.ico"), 16, 16))
  ' ImageIndex values used in this form depend on this order: client 0 (line above), project 1,
  ' task 2, job 3, selected 4, paused 5, running 6, running child 7.
  Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.project16.ico"), 16, 16))
  Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.task16.ico"), 16, 16))
  Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.job16.ico"), 16, 16))
  Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.selected16.ico"), 16, 16))
  Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.jobpaused.ico"), 16, 16))
  Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.jobrun.ico"), 16, 16))
  Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.runningchild16.ico"), 16, 16))
  Cursor.Current = Cursors.Default

 End Sub

 ''' <summary>
 ''' Lays controls out in rows 2 pixels apart, keyed to the primary screen's shape rather than the
 ''' form's. In landscape the tree is 42 high and rest/duration and chargeable/status share rows; in
 ''' portrait the tree is 82 high and each pair is stacked. Example in landscape: tree bottom 44,
 ''' description row 46–66, start row 68–88, end row 90–110.
 ''' </summary>
 Private Sub PositionControls(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
  Dim iHeight As Integer = 20

  If Screen.PrimaryScreen.WorkingArea.Width > Screen.PrimaryScreen.WorkingArea.Height Then
   Me.tvParent.Bounds = New Rectangle(4, 2, Me.Width - 8, 42)
  Else
   Me.tvParent.Bounds = New Rectangle(4, 2, Me.Width - 8, 82)
  End If

  Me.lblDescription.Bounds = New Rectangle(4, Me.tvParent.Bottom + 2, 64, iHeight)
  Me.txtDescription.Bounds = New Rectangle(Me.lblDescription.Right + 2, Me.tvParent.Bottom + 2, 170, iHeight)

  Me.lblStart.Bounds = New Rectangle(4, Me.lblDescription.Bottom + 2, 64, 20)
  Me.m_StartDate.Bounds = New Rectangle(Me.lblStart.Right + 2, Me.lblDescription.Bottom + 2, 75, 20)
  Me.tbStartTime.Bounds = New Rectangle(Me.m_StartDate.Right + 2, Me.lblDescription.Bottom + 2, 68, 20)

  Me.lblEnd.Bounds = New Rectangle(4, Me.lblStart.Bottom + 2, 64, 20)
  ' The end date and time hang off m_StartDate.Bottom while the label uses lblStart.Bottom; both
  ' give the same top, since both start rows begin together and are 20 high.
  Me.m_EndDate.Bounds = New Rectangle(Me.lblEnd.Right + 2, Me.m_StartDate.Bottom + 2, 75, 20)
  Me.tbEndTime.Bounds = New Rectangle(Me.m_EndDate.Right + 2, Me.m_StartDate.Bottom + 2, 68, 20)

  If Screen.PrimaryScreen.WorkingArea.Width > Screen.PrimaryScreen.WorkingArea.Height Then
   Me.lblRest.Bounds = New Rectangle(4, Me.lblEnd.Bottom + 2, 64, iHeight)
   Me.txtRest.Bounds = New Rectangle(Me.lblRest.Right + 2, Me.lblEnd.Bottom + 2, 72, iHeight)
   Me.lblDuration.Bounds = New Rectangle(Me.txtRest.Right + 2, Me.lblEnd.Bottom + 2, 64, iHeight)
   Me.txtDuration.Bounds = New Rectangle(Me.lblDuration.Right + 2, Me.lblEnd.Bottom + 2, 75, iHeight)
   Me.lblChargable.Bounds = New Rectangle(4, Me.lblDuration.Bottom + 2, 64, iHeight)
   Me.cmbChargable.Bounds = New Rectangle(Me.lblChargable.Right + 2, Me.lblDuration.Bottom + 2, 72, iHeight)
   Me.lblStatus.Bounds = New Rectangle(Me.cmbChargable.Right + 2, Me.lblDuration.Bottom + 2, 64, iHeight)
   Me.cmbStatus.Bounds = New Rectangle(Me.lblStatus.Right + 2, Me.lblDuration.Bottom + 2, 75, iHeight)
  Else
   Me.lblRest.Bounds = New Rectangle(4, Me.lblEnd.Bottom + 2, 64, iHeight)
   Me.txtRest.Bounds = New Rectangle(Me.lblRest.Right + 2, Me.lblEnd.Bottom + 2, 75, iHeight)
   Me.lblDuration.Bounds = New Rectangle(4, Me.lblRest.Bottom + 2, 64, iHeight)
   Me.txtDuration.Bounds = New Rectangle(Me.lblDuration.Right + 2, Me.lblRest.Bottom + 2, 75, iHeight)
   Me.lblChargable.Bounds = New Rectangle(4, Me.lblDuration.Bottom + 2, 64, iHeight)
   Me.cmbChargable.Bounds = New Rectangle(Me.lblChargable.Right + 2, Me.lblDuration.Bottom + 2, 75, iHeight)
   Me.lblStatus.Bounds = New Rectangle(4, Me.lblChargable.Bottom + 2, 64, iHeight)
   Me.cmbStatus.Bounds = New Rectangle(Me.lblStatus.Right + 2, Me.lblChargable.Bottom + 2, 75, iHeight)
  End If


  ' cmbStatus is the last row in both layouts, so the help label always sits directly beneath it.
  Me.lblHelp.Bounds = New Rectangle(2, Me.cmbStatus.Bottom + 2, Me.Width - 4, 32)
 End Sub

 Private Sub frmJobDetails_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

  ' ValidateTimes is given the hours and minutes as strings and the rest text unparsed. It signals
  ' bad input by throwing, and its result supplies the start, end, duration and rest that get
  ' saved.
  Cursor.Current = Cursors.WaitCursor
   Dim vTime As BriveNor.BriveNorData.ValidTimes
   Try
   vTime = bClass.ValidateTimes(Me.m_StartDate.Value, Me.m_EndDate.Value, CStr(Me.tbStartTime.Time.Hours), CStr(Me.tbStartTime.Time.Minutes), CStr(Me.tbEndTime.Time.Hours), CStr(Me.tbEndTime.Time.Minutes), Me.txtRest.Text)

  Catch myExc As Exception
   ' e.Cancel is never set, so the form still closes and every edit, including description and
   ' chargeable type, is discarded.
   MsgBox(myExc.Message & vbCrLf & "The changes will not be saved.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Invalid Times")
   Cursor.Current = Cursors.Default
   Exit Sub
  End Try
  jobDetails.Description = Me.txtDescription.Text
  jobDetails.StartTime = vTime.StartTime
  ' Text that matches none of the listed statuses leaves the job's existing status unchanged.
  Select Case Me.cmbStatus.Text
   Case "Completed" : jobDetails.JobStatus = BriveNor.BriveNorData.JobStatus.Completed
   Case "In Progress" : jobDetails.JobStatus = BriveNor.BriveNorData.JobStatus.InProgress
   Case "Paused" : jobDetails.JobStatus = BriveNor.BriveNorData.JobStatus.Paused
   Case Else : jobDetails.JobStatus = jobDetails.JobStatus
  End Select
  ' A running job has no end yet, so the end time computed from the pickers (preset to now by
  ' PopulateForm) is dropped and the duration is zeroed.
  If jobDetails.JobStatus = BriveNor.BriveNorData.JobStatus.InProgress Then
   jobDetails.EndTime = Nothing
   jobDetails.Duration = 0
  Else
   jobDetails.EndTime = vTime.EndTime
   jobDetails.Duration = vTime.Duration
  End If
  jobDetails.Rest = vTime.RestTime
  ' Any unmatched text, including the "Not Chargable" that PopulateForm writes, maps to
  ' NonChargable.
  Select Case cmbChargable.Text
   Case "Chargable" : jobDetails.nonChargable = BriveNor.BriveNorData.ChargableType.Chargable
   Case "Pre Sales" : jobDetails.nonChargable = BriveNor.BriveNorData.ChargableType.PreSales
   Case "Operational" : jobDetails.nonChargable = BriveNor.BriveNorData.ChargableType.Operational
   Case Else : jobDetails.nonChargable = BriveNor.BriveNorData.ChargableType.NonChargable
  End Select
  ' Running and paused list membership was already changed by the status handler; this call writes
  ' the remaining fields.
  bClass.UpdateJob(jobDetails)
  Cursor.Current = Cursors.Default

 End Sub
 ''' <summary>
 ''' A job under a project hangs directly below the project node; any other parent type is looked up
 ''' as a task, and the task node is added only when the parent type is Task. Each Add returns the
 ''' new child, so LastNode walks down the chain and ends on the job node.
 ''' </summary>
 Public Sub PopulateForm()
  Dim pDetails As BriveNor.BriveNorData.ProjectDetails
  Dim tDetails As BriveNor.BriveNorData.TaskDetails
  Dim cDetails As BriveNor.BriveNorData.ClientDetails
  Select Case jobDetails.ParentType
   Case BriveNor.BriveNorData.ObjectType.Project
    pDetails = BriveNor.BriveNorData.GetProjectDetails(jobDetails.ParentID)
   Case Else
    tDetails = bClass.GetTaskDetails(jobDetails.ParentID)
    pDetails = BriveNor.BriveNorData.GetProjectDetails(tDetails.ProjectID)
  End Select
  cDetails = BriveNor.BriveNorData.GetClientDetails(pDetails.ClientID)
  LastNode = Me.tvParent.Nodes.Add(cDetails.ClientName)
  LastNode.ImageIndex = 0
  LastNode = LastNode.Nodes.Add(pDetails.ProjectName)
  LastNode.ImageIndex = 1
  LastNode.SelectedImageIndex = 1
  If jobDetails.ParentType = BriveNor.BriveNorData.ObjectType.Task Then
   LastNode = LastNode.Nodes.Add(tDetails.TaskName)
   LastNode.ImageIndex = 2
   LastNode.SelectedImageIndex = 2
  End If
  Dim sDescription As String
  If jobDetails.Description = "" Then
   sDescription = "<No Description>"
  Else
   sDescription = jobDetails.Description
  End If
  ' An empty description is shown as a placeholder so the job node always has a visible label.
  LastNode = LastNode.Nodes.Add(sDescription)

  ' Running jobs get icon 6 and paused ones 5; every other status uses the plain job icon 3.
  Select Case jobDetails.JobStatus
   Case BriveNor.BriveNorData.JobStatus.InProgress
    LastNode.ImageIndex = 6
    LastNode.SelectedImageIndex = 6
    Exit Select
   Case BriveNor.BriveNorData.JobStatus.Paused
    LastNode.ImageIndex = 5
    LastNode.SelectedImageIndex = 5
    Exit Select
   Case Else
    LastNode.ImageIndex = 3
    LastNode.SelectedImageIndex = 3
   End Select
   Me.tvParent.ExpandAll()
   Me.txtDescription.Text = jobDetails.Description
   Me.m_StartDate.Format = DateTimePickerControl.DateTimePickerFormat.Short
   Me.m_StartDate.Font = myFont
   Me.m_EndDate.Format = DateTimePickerControl.DateTimePickerFormat.Short
   Me.m_EndDate.Visible = True
   Me.m_EndDate.Font = myFont
   ' Only the date part goes into the picker; hours and minutes go to the time box, whose step is
   ' the configured default time block size.
   Me.m_StartDate.Value = New Date(Year(jobDetails.StartTime), Month(jobDetails.StartTime), DateAndTime.Day(jobDetails.StartTime))
  Me.tbStartTime.Time = New TimeBoxControl.Time(jobDetails.StartTime.Hour, jobDetails.StartTime.Minute)
  Me.tbStartTime.MinuteIncrement = BriveNor.BriveNorData.DataManager.Settings.DefaultTimeBlockSize
  If jobDetails.JobStatus = BriveNor.BriveNorData.JobStatus.InProgress Then
   ' For a running job the end is preset to now, so the calculated duration shows the time elapsed
   ' so far.
   Me.m_EndDate.Value = New Date(Now.Year, Now.Month, Now.Day)
   Me.tbEndTime.Time = New TimeBoxControl.Time(Now.Hour, Now.Minute)

  Else
   Me.m_EndDate.Value = New Date(Year(jobDetails.EndTime), Month(jobDetails.EndTime), DateAndTime.Day(jobDetails.EndTime))
   Me.tbEndTime.Time = New TimeBoxControl.Time(jobDetails.EndTime.Hour, jobDetails.EndTime.Minute)
  End If
  Me.tbEndTime.MinuteIncrement = BriveNor.BriveNorData.DataManager.Settings.DefaultTimeBlockSize
  ' The stored Duration is shown raw here; any later CalculateDuration run, for example from
  ' txtRest's TextChanged when the next line changes its text, replaces it with the formatted net
  ' duration.
  Me.txtDuration.Text = CStr(jobDetails.Duration)
  Me.txtRest.Text = BriveNor.BriveNorData.FormatDuration(jobDetails.Rest).FormatedDuration
  Select Case jobDetails.nonChargable
   Case BriveNor.BriveNorData.ChargableType.Chargable : Me.cmbChargable.Text = "Chargable"
   Case BriveNor.BriveNorData.ChargableType.PreSales : Me.cmbChargable.Text = "Pre Sales"
   Case BriveNor.BriveNorData.ChargableType.Operational : Me.cmbChargable.Text = "Operational"
   Case Else : Me.cmbChargable.Text = "Not Chargable"
  End Select
  ' The enum name InProgress lacks the space that the combo text and the Closing handler expect;
  ' the other statuses use their enum names as they stand.
  If jobDetails.JobStatus = BriveNor.BriveNorData.JobStatus.InProgress Then
   Me.cmbStatus.Text = "In Progress"
  Else
   Me.cmbStatus.Text = jobDetails.JobStatus.ToString
  End If
 End Sub
 ''' <summary>
 ''' Shows the net time, duration minus rest, formatted with its unit string, while Closing saves
 ''' the gross duration. Any exception is swallowed, so incomplete or invalid input leaves the
 ''' previous text in place.
 ''' </summary>
 Private Sub CalculateDuration()
  Dim tFormat As BriveNor.BriveNorData.TimeFormat
  Dim vTime As BriveNor.BriveNorData.ValidTimes
  Try
   vTime = bClass.ValidateTimes(Me.m_StartDate.Value, Me.m_EndDate.Value, CStr(Me.tbStartTime.Time.Hours), CStr(Me.tbStartTime.Time.Minutes), CStr(Me.tbEndTime.Time.Hours), CStr(Me.tbEndTime.Time.Minutes), Me.txtRest.Text)
   tFormat = BriveNor.BriveNorData.FormatDuration(vTime.Duration - vTime.RestTime)
   Me.txtDuration.Text = tFormat.FormatedDuration & " " & tFormat.FormatString
  Catch myExc As Exception
  End Try
 End Sub

 ''' <summary>
 ''' Any change to the time inputs marks the form dirty and refreshes the displayed duration.
 ''' </summary>
 Private Sub txtRest_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRest.TextChanged
        Me.chkHasChanged = True
        Me.CalculateDuration()
 End Sub

 Private Sub tbStartTime_TimeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbStartTime.TimeChanged
        Me.chkHasChanged = True
        Me.CalculateDuration()
 End Sub

 Private Sub tbEndTime_TimeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbEndTime.TimeChanged
        Me.chkHasChanged = True
        Me.CalculateDuration()
 End Sub

 Private Sub m_StartDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_StartDate.ValueChanged
        Me.chkHasChanged = True
        Me.CalculateDuration()
 End Sub

 Private Sub m_EndDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_EndDate.ValueChanged
        Me.chkHasChanged = True
        Me.CalculateDuration()
 End Sub

 ''' <summary>
 ''' Switching to In Progress first asks for confirmation when the start date is not today, and
 ''' reverts on No. It then enforces the concurrent-job limit. Example: with a limit of 1 and one
 ''' job already running, another job is refused, but the running job itself passes and the lists
 ''' are left untouched. Below the limit, the job moves from the paused list to the running list.
 ''' </summary>
 Private Sub cmbStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStatus.SelectedIndexChanged
        Me.chkHasChanged = True
        Select Case Me.cmbStatus.Text
   Case "In Progress"
    ' A day difference of 0 means the start date is today.
    If (jobDetails.JobStatus <> BriveNor.BriveNorData.JobStatus.InProgress) And (DateDiff(DateInterval.Day, Date.Today, Me.m_StartDate.Value.Date) <> 0) Then
     If MsgBox("This job was not started today.  Are you sure you want it to be in progress?  Selecting No will cancel changes.", MsgBoxStyle.YesNo, "Job in progress") = MsgBoxResult.No Then
      Me.cmbStatus.Text = jobDetails.JobStatus.ToString
      Exit Sub
     End If
    End If
    If BriveNor.BriveNorData.RunningJobs.Count >= BriveNor.BriveNorData.DataManager.Settings.MaxConcurrentTimedJobs Then
     If jobDetails.JobStatus <> BriveNor.BriveNorData.JobStatus.InProgress Then
      MsgBox("You can only have " & CStr(BriveNor.BriveNorData.DataManager.Settings.MaxConcurrentTimedJobs) & " job in progress at one time.  There is already " & CStr(BriveNor.BriveNorData.DataManager.Settings.MaxConcurrentTimedJobs) & " jobs in progress.  Please stop one of these before setting this job in progress", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Max Jobs already reached!")
      Me.cmbStatus.Text = jobDetails.JobStatus.ToString
      Exit Sub
     End If
    Else
     bClass.RemovePausedJob(jobDetails.JobID)
     bClass.AddToRunningJobList(jobDetails)
    End If
    LastNode.ImageIndex = 6
    LastNode.SelectedImageIndex = 6
   ' Unlike the other cases, this one updates jobDetails' status immediately and swaps the job
   ' from the running list to the paused list.
   Case "Paused"
    jobDetails.JobStatus = BriveNor.BriveNorData.JobStatus.Paused
    bClass.AddToPausedJobs(jobDetails)
    bClass.RemoveRunningJob(jobDetails.JobID)
    LastNode.ImageIndex = 5
    LastNode.SelectedImageIndex = 5
   ' Any other status, such as Completed, takes the job off both lists and shows the plain job
   ' icon.
   Case Else
    bClass.RemoveRunningJob(jobDetails.JobID)
    bClass.RemovePausedJob(jobDetails.JobID)
    LastNode.ImageIndex = 3
    LastNode.SelectedImageIndex = 3
  End Select
 End Sub

 ''' <summary>
 ''' The input panel is enabled while the description or rest box has focus and disabled again when
 ''' that box loses focus.
 ''' </summary>
 Private Sub txtDescription_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.GotFocus
  Me.InputPanel1.Enabled = True
 End Sub

 Private Sub txtDescription_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.LostFocus
  If Me.InputPanel1.Enabled Then Me.InputPanel1.Enabled = False
 End Sub

 Private Sub txtRest_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRest.GotFocus
  Me.InputPanel1.Enabled = True
 End Sub

 Private Sub txtRest_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRest.LostFocus
  If Me.InputPanel1.Enabled Then Me.InputPanel1.Enabled = False
 End Sub

    ''' <summary>
    ''' Description and chargeable type do not affect the times, so they only mark the form dirty.
    ''' </summary>
    Private Sub txtDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.TextChanged
        Me.chkHasChanged = True
    End Sub

    Private Sub cmbChargable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbChargable.SelectedIndexChanged
        Me.chkHasChanged = True
    End Sub
End Class
