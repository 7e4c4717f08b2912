' Drives the main form's secondary windows and the job pause and resume button, reading and
' writing everything through the shared BClass object and its DataManager.Settings. Dialogs such
' as settings, inactive items and the client, project and task editors are opened modelessly with
' Show. Their results are picked up in Closed handlers, which reapply settings or rebuild the
' client tree. The selected node of tvClients is the shared context: its Tag holds a JobDetails or
' TreeParentInfo that decides which record is paused, edited or archived, and ManageButtons is
' called after the selection or job state changes.
Imports System.Threading
Imports System.IO
Imports OpenNETCF.WinAPI


Partial Public Class frmMain



    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Declared WithEvents so frmUnarc_Closed runs when the inactive items window closes; a new
    ''' instance is assigned on each open.
    ''' </summary>
    Private WithEvents frmUnarc As Inactive

    ''' <summary>
    ''' Replaced by each open of the settings menu; frmSettings_Closed reads the edited values back
    ''' from this instance.
    ''' </summary>
    Private WithEvents frmSettings As settings


    Private WithEvents AddForm As frmAddItem
    Private WithEvents frmProjectProperties As frmProjectProperties
    Private WithEvents frmTaskDetails As frmTaskDetails

    Friend WithEvents Timer1 As System.Windows.Forms.Timer

    ''' <summary>
    ''' Rounds the current time backwards, e.g. to 9:45 if the rounding step is fifteen minutes and
    ''' it is 9:52. In full timer mode it sets start and end to that time and clears rest. It also
    ''' sets the date to today at midnight, moves the selection to the job's parent node and
    ''' refreshes the buttons.
    ''' </summary>
    Private Sub CopyToNewJob()
        ' Prefers the free text comment and falls back to the combo text. It is captured before
        ' the selection moves, then written into both controls at the end so whichever one is
        ' visible keeps it.
        Dim strComment As String
        If txtComments.Text = "" Then
            If cmbDescription.Text <> "" Then strComment = cmbDescription.Text
        Else
            strComment = txtComments.Text
        End If

        Dim times As BriveNor.BriveNorData.RoundedDateTime = BClass.RoundDateTime(Now, BriveNor.BriveNorData.RoundingDirection.Backwards)
        If BClass.DataManager.Settings.EntryMethod = BriveNor.BriveNorData.TimeEntryMode.FullTimer Then
            Me.tbStartTime.Time = New TimeBoxControl.Time(times.HourAfterRounding, times.MinsAfterRounding)
            Me.tbEndTime.Time = Me.tbStartTime.Time
            Me.txtRestTime.Text = ""
        End If
        m_JobDatePicker.Value = New Date(Microsoft.VisualBasic.Year(Now), Microsoft.VisualBasic.Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))


        ' Requires a selected node with a parent, i.e. a job under a task or project.
        tvClients.SelectedNode = tvClients.SelectedNode.Parent
        Me.ManageButtons()

        Me.txtComments.Text = strComment
        Me.cmbDescription.Text = strComment
    End Sub


    ''' <summary>
    ''' Fills the description combo with the distinct non-empty descriptions of jobs that start
    ''' within the configured number of days.
    ''' </summary>
    Private Sub PopulateDescriptionCombo()

        Dim StrJobDesc As String
        Dim SQLString As String
        Dim tables2 As DataRow()
        Dim i As Integer
        Dim reqdate As String
        ' With DaysToDisplay = 7 this is the date seven days before today, so the filter keeps
        ' jobs starting on or after it.
        reqdate = BriveNor.BriveNorData.toSQLDate(DateAdd(DateInterval.Day, (0 - BClass.DataManager.Settings.DaysToDisplay), Now.Date))

        SQLString = "starttime>='" + reqdate + "'"
        tables2 = BClass.DataManager.dsJobData.Tables("Jobs").Select(SQLString)

        Me.cmbDescription.Items.Clear()
        ' The first two entries are fixed, an add-new marker and a blank, so the stored
        ' descriptions start at index 2.
        Me.cmbDescription.Items.Add("< add new >")
        Me.cmbDescription.Items.Add("")

        Me.cmbDescription.Text = "< select one >"
        For i = 0 To tables2.Length - 1
            ' StrJobDesc gathers every description already added, each followed by a pipe, and
            ' InStr against it filters repeats.
            If InStr(StrJobDesc, tables2(i)("description")) <= 0 And tables2(i)("Description") <> "" Then
                cmbDescription.Items.Add(tables2(i)("Description"))
                StrJobDesc = StrJobDesc & tables2(i)("Description") & "|"
            End If
        Next

        ' When a job node is selected, its own description becomes the selected combo entry.
        If IsNothing(tvClients.SelectedNode) = False Then
            If BClass.GetObjectType(tvClients.SelectedNode.Tag) = BriveNor.BriveNorData.ObjectType.Job Then
                Dim j As BriveNor.BriveNorData.JobDetails
                j = tvClients.SelectedNode.Tag
                cmbDescription.SelectedItem = j.Description
            End If
        End If

        If BClass.DataManager.Settings.DescriptionUseCombo = True Then
            Me.cmbDescription.Visible = True
            Me.txtComments.Visible = False
        Else
            Me.txtComments.Visible = True
            Me.cmbDescription.Visible = False
        End If

    End Sub



    ''' <summary>
    ''' Applies stored settings to the form: orientation, the quick filter tick, the timer interval
    ''' in milliseconds and which description control is shown. Pass False to keep the combo's
    ''' current entries.
    ''' </summary>
    Private Sub ApplySettings(Optional ByVal BuildDescriptionCombo As Boolean = True)
        Me.SetOrientation()
        Me.mnuQuickFilter.Checked = BClass.DataManager.Settings.HideInactiveInTree
        If BClass.DataManager.Settings.TimerInterval >= 1 And BClass.DataManager.Settings.TimerInterval <= DaysToLimitBeta Then
            ' The interval setting is in seconds, so 30 gives 30000 ms; values outside the checked
            ' range leave the timer's interval unchanged.
            Me.Timer1.Interval = BClass.DataManager.Settings.TimerInterval * 1000
        End If

        If BClass.DataManager.Settings.DescriptionUseCombo = True Then
            ' The combo takes the text box's position and size so both controls occupy one spot
            ' and only one is visible.
            Me.cmbDescription.Location = Me.txtComments.Location
            Me.cmbDescription.Size = Me.txtComments.Size
            Me.txtComments.Visible = False
            Me.cmbDescription.Visible = True
            If BuildDescriptionCombo And BClass.DataManager.Settings.DescriptionUseCombo Then PopulateDescriptionCombo()
        Else
            Me.cmbDescription.Visible = False
            Me.txtComments.Visible = True
        End If


    End Sub

    ''' <summary>
    ''' Marks the selected client or project inactive after the user confirms, and removes its node
    ''' from the tree.
    ''' </summary>
    Private Sub ArchiveItem()


        ' Nothing is archived unless Yes is chosen.
        If MsgBox("This will mark  this item inactive and remove it from this list, you can reactivate it by selecting Inactive Items from the Tools menu.  Are you sure you want to mark this item inactive?", MsgBoxStyle.YesNo, "Mark Inactive?") = MsgBoxResult.Yes Then
            Dim tableName As String
            ' A root node is a client; any node with a parent is treated as a project. The record
            ' is found by the node's text.
            If IsNothing(tvClients.SelectedNode.Parent) Then
                tableName = "Clients"
            Else
                tableName = "Projects"
            End If
            BClass.ArchiveItem(tableName, tvClients.SelectedNode.Text)
            tvClients.SelectedNode.Remove()
        End If

    End Sub

    Private Sub UnArchive()
        Me.frmUnarc = New Inactive
        Me.frmUnarc.Show()
    End Sub

    ''' <summary>
    ''' The tree is rebuilt only when the inactive items window reports a change, with a wait cursor
    ''' meanwhile.
    ''' </summary>
    Private Sub frmUnarc_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmUnarc.Closed

        If Me.frmUnarc.Changed Then
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            BuildClientLayer()
            Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub


    Private Sub CheckExpiry()
        If Not isTrialValid() Then
            DisableGUI()
        End If
    End Sub

    ''' <summary>
    ''' The trial start is the creation time of the folder that holds the running assembly.
    ''' </summary>
    Private Function isTrialValid() As Boolean
        Dim strfdir As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim dtFirstRun As Date = Directory.GetCreationTime(strfdir)

        ' Days left runs from today to the start plus DaysToLimitTrial. With a 30 day limit and a
        ' folder made 10 days ago, this gives 20.
        Dim DaysLeft As Integer = DateDiff(DateInterval.Day, Today, DateAdd(DateInterval.Day, DaysToLimitTrial, dtFirstRun))

        If DaysLeft <= 0 Then
            isTrialValid = False

        Else
            isTrialValid = True
            ' Style 64 + 0 is an information icon with only an OK button. The message shows only
            ' while the trial is still valid.
            MsgBox("This is a fully functional trial version of BriveNor.  There are " & DaysLeft & _
                    " days remaining in the trial period.  Please visit our website at www.vendor.example " & _
                    "for purchasing information", 64 + 0, "Trial in progress")
            Me.Focus()
        End If


    End Function

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ' Opens the help page in the device's help viewer through OpenNETCF's CreateProcess.
        Core.CreateProcess("peghelp.exe", "\Windows\Help\BriveNorHelp.htm")
    End Sub


    ''' <summary>
    ''' Copies every stored setting into a new settings form and shows it without waiting; the edits
    ''' are applied in frmSettings_Closed.
    ''' </summary>
    Private Sub mnuSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSettings.Click
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Me.frmSettings = New settings
        Me.frmSettings.bClass = BClass


        frmSettings.nmdSettingsDaysToView.Text = BClass.DataManager.Settings.DaysToDisplay
        frmSettings.chkAssumeDurHours.Checked = BClass.DataManager.Settings.AssumeDurationHours
        frmSettings.chkDontShowSummaries.Checked = BClass.DataManager.Settings.DontShowSummary
        frmSettings.nmdMainFontSize.Text = BClass.DataManager.Settings.MainFontSize
        frmSettings.nmdMaxConcurrentTimedJobs.Text = BClass.DataManager.Settings.MaxConcurrentTimedJobs
        frmSettings.nmdDayHours.Text = BClass.DataManager.Settings.DayHours
        frmSettings.nmdWeekHours.Text = BClass.DataManager.Settings.WeekHours


        ' Any format other than decimal or minutes is shown as the hours and minutes option.
        Select Case BClass.DataManager.Settings.DurationFormat
            Case BriveNor.BriveNorData.TimeDisplayOptions.DecimalDisplay
                frmSettings.cmbHoursFormat.Text = "Decimal (e.g. 1.5)"
            Case BriveNor.BriveNorData.TimeDisplayOptions.MinutesDisplay
                frmSettings.cmbHoursFormat.Text = "Minutes (e.g. 90)"
            Case Else
                frmSettings.cmbHoursFormat.Text = "Time (e.g. 1:30)"
        End Select


        ' JobDisplay is a bit mask: 1 shows the description, 2 the date and 4 the duration, so 5
        ' ticks description and duration. Zero stands for the default of date plus duration.
        If BClass.DataManager.Settings.JobDisplay = 0 Then
            frmSettings.chkTVShowDate.Checked = True
            frmSettings.chkTVShowDuration.Checked = True
        Else
            If (BClass.DataManager.Settings.JobDisplay And 1) Then frmSettings.chkTVShowDesc.Checked = True
            If (BClass.DataManager.Settings.JobDisplay And 2) Then frmSettings.chkTVShowDate.Checked = True
            If (BClass.DataManager.Settings.JobDisplay And 4) Then frmSettings.chkTVShowDuration.Checked = True

        End If

        frmSettings.domFirstWeekDay.Text = BClass.DataManager.Settings.FirstDayOfWeek.ToString

        frmSettings.nmdTimeBlockSize.Text = BClass.DataManager.Settings.DefaultTimeBlockSize
        frmSettings.cmbRounding.Text = BClass.DataManager.Settings.RoundingMethod.ToString

        If BClass.DataManager.Settings.TimerInterval >= 1 And BClass.DataManager.Settings.TimerInterval <= DaysToLimitBeta Then
            frmSettings.txtTimerInterval.Text = BClass.DataManager.Settings.TimerInterval
        Else
            frmSettings.txtTimerInterval.Text = DaysToLimitTrial
        End If
        frmSettings.chkUseCombo.Checked = BClass.DataManager.Settings.DescriptionUseCombo
        frmSettings.txtCurrencySymbol.Text = BClass.DataManager.Settings.CurrencySymbol.ToString

        ' The box shows the stored count plus two, so a stored 1 appears as 3.
        frmSettings.nmdMonthsFiles.Text = BClass.DataManager.Settings.MonthsFilesToOpen + 2

        ' Cleared before showing, so only the settings form or the days check on close can request
        ' a tree rebuild.
        frmSettings.RebuildTreeView = False

        frmSettings.Show()
        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Reapplies the settings and orientation after the settings window closes, and rebuilds the
    ''' client tree when a rebuild was requested.
    ''' </summary>
    Private Sub frmSettings_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmSettings.Closed

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' This compares the text box with the stored number as text, so any change of days to view
        ' (an emptied box too) forces a tree rebuild even if the settings form did not ask for one.
        If frmSettings.nmdSettingsDaysToView.Text <> BClass.DataManager.Settings.DaysToDisplay.ToString Then frmSettings.RebuildTreeView = True
        ApplySettings()
        SetOrientation()

        If frmSettings.RebuildTreeView = True Then
            BuildClientLayer()
        End If

        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Toggles the selected job between paused and running according to the button caption. The job
    ''' is saved through BClass, the node's text and icon are updated, and the job moves between the
    ''' running and paused lists.
    ''' </summary>
    Private Sub cmdPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPause.Click

        Dim strComment As String

        ' Rounded forwards, so the end time shown after the toggle is never earlier than now.
        Dim times As BriveNor.BriveNorData.RoundedDateTime = BClass.RoundDateTime(Now, BriveNor.BriveNorData.RoundingDirection.Forwards)

        ' The combo counts only when the setting is on and the combo is actually visible;
        ' otherwise the text box is used.
        If BClass.DataManager.Settings.DescriptionUseCombo And cmbDescription.Visible Then
            strComment = cmbDescription.Text
        Else
            strComment = txtComments.Text
        End If

        Dim valid As BriveNor.BriveNorData.ValidTimes

        ' The selected node must hold a JobDetails; the ID is kept so the fresh record can be
        ' reloaded at the end.
        Dim j As BriveNor.BriveNorData.JobDetails = CType(tvClients.SelectedNode.Tag, BriveNor.BriveNorData.JobDetails)
        Dim JobID As Guid = j.JobID

        Try
            ' ValidateTimes throws on bad input. The message is shown and nothing is saved or
            ' changed.
            valid = BClass.ValidateTimes(Me.m_JobDatePicker.Value, DateTime.Today, Me.tbStartTime.Time.Hours, Me.tbStartTime.Time.Minutes, Me.tbEndTime.Time.Hours, Me.tbEndTime.Time.Minutes, Me.txtRestTime.Text)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Invalid Times Entered")
            Return

        End Try
        If cmdPause.Text = "Pause" Then

            ' The saved end time is the exact current time, while the end box shows the rounded
            ' value.
            BClass.UpdateJob(JobID, valid.StartTime, Now, strComment, valid.Duration, valid.RestTime, BriveNor.BriveNorData.JobStatus.Paused)

            Me.tbEndTime.Time = New TimeBoxControl.Time(times.HourAfterRounding, times.MinsAfterRounding)

            ' RunningJobID holds the running job's ID; it is empty while paused.
            RunningJobID = ""
            j.JobStatus = BriveNor.BriveNorData.JobStatus.Paused
            tvClients.SelectedNode.Text = BClass.GenerateJobString(j, valid.Duration, BriveNor.BriveNorData.DurationToMins(Me.txtRestTime.Text))
            ' Image 5 is the paused icon and image 6, set on resume, the running one.
            tvClients.SelectedNode.ImageIndex = 5
            BClass.AddToPausedJobs(j)
            BClass.RemoveRunningJob(JobID)


        Else


            ' The pause gap is added to rest. Paused at 10:00 and resumed at 10:25 with 10 minutes
            ' rest already entered gives 35. A negative result is clamped to zero.
            Dim timerestmins As Integer = DateDiff(DateInterval.Minute, j.EndTime, Now) + BriveNor.BriveNorData.DurationToMins(Me.txtRestTime.Text)
            If timerestmins < 0 Then timerestmins = 0


            BClass.UpdateJob(JobID, valid.StartTime, valid.EndTime, strComment, valid.Duration, timerestmins, BriveNor.BriveNorData.JobStatus.InProgress)

            RunningJobID = JobID.ToString


            j.JobStatus = BriveNor.BriveNorData.JobStatus.InProgress
            ' The node's duration here is the span from start to end in minutes; the rest passed
            ' is the new total.
            tvClients.SelectedNode.Text = BClass.GenerateJobString(j, DateDiff(DateInterval.Minute, valid.StartTime, valid.EndTime), timerestmins)
            tvClients.SelectedNode.ImageIndex = 6


            Me.txtRestTime.Text = BriveNor.BriveNorData.FormatDuration(timerestmins).FormatedDuration
            Me.tbEndTime.Time = New TimeBoxControl.Time(times.HourAfterRounding, times.MinsAfterRounding)


            BClass.AddToRunningJobList(j)
            BClass.RemovePausedJob(JobID)

        End If


        ' The node's Tag is reloaded from storage so later actions see the saved state and not the
        ' local copy edited above.
        tvClients.SelectedNode.Tag = BClass.GetJobDetails(JobID)
        Me.ManageButtons()
    End Sub

    Private Sub mnuNewClient2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewClient2.Click
        Me.GetNewItemForm(BriveNor.BriveNorData.ObjectType.Client)

    End Sub

    Private Sub mnuNewProject2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewProject2.Click
        Me.GetNewItemForm(BriveNor.BriveNorData.ObjectType.Project)
    End Sub

    Private Sub mnuNewTask2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewTask2.Click
        Me.GetNewItemForm(BriveNor.BriveNorData.ObjectType.Task)
    End Sub


    ''' <summary>
    ''' Opens the add or edit form for a client, project or task. The record comes from the selected
    ''' node's TreeParentInfo. With no selection the type is forced to client.
    ''' </summary>
    Private Function GetNewItemForm(ByVal ObjectType As BriveNor.BriveNorData.ObjectType, Optional ByVal EditItem As Boolean = False) As String

        Dim parent As BriveNor.BriveNorData.TreeParentInfo

        If Not IsNothing(tvClients.SelectedNode) Then

            ' Job nodes leave parent empty, so editing is expected only from client, project or
            ' task nodes.
            If BClass.GetObjectType(tvClients.SelectedNode.Tag) <> BriveNor.BriveNorData.ObjectType.Job Then
                parent = CType(tvClients.SelectedNode.Tag, BriveNor.BriveNorData.TreeParentInfo)
            End If
        Else
            ObjectType = BriveNor.BriveNorData.ObjectType.Client
        End If

        Select Case ObjectType

            Case BriveNor.BriveNorData.ObjectType.Project

                Me.frmProjectProperties = New frmProjectProperties
                Dim p As BriveNor.BriveNorData.ProjectDetails
                If EditItem Then
                    ' In edit mode the project is loaded by the selected node's item ID, and its
                    ' chargeable type is mapped to the combo text.
                    p = BriveNor.BriveNorData.GetProjectDetails(parent.ItemID)
                    frmProjectProperties.ProjectID = p.ProjectID
                    frmProjectProperties.lblCaption.Text = "Please enter the new details for the project named " + tvClients.SelectedNode.Text
                    Select Case p.nonChargable
                        Case BriveNor.BriveNorData.ChargableType.Chargable
                            Me.frmProjectProperties.cmbChargable.Text = "Chargable"
                        Case BriveNor.BriveNorData.ChargableType.PreSales
                            Me.frmProjectProperties.cmbChargable.Text = "Pre Sales"
                        Case BriveNor.BriveNorData.ChargableType.Operational
                            Me.frmProjectProperties.cmbChargable.Text = "Operational"
                        Case Else
                            Me.frmProjectProperties.cmbChargable.Text = "Not chargable"
                    End Select

                Else
                    Me.frmProjectProperties.lblCaption.Text = "Please enter the details of the project to add"
                    p = New BriveNor.BriveNorData.ProjectDetails


                    ' A new project has no children yet, so the children tab is hidden.
                    Me.frmProjectProperties.tabChildren.Hide()

                End If

                Me.frmProjectProperties.txtProjectManager.Text = p.ProjectManager
                Me.frmProjectProperties.txtProjectRate.Text = p.ProjectRate
                Me.frmProjectProperties.txtBudgetHours.Text = p.BudgetHours
                Me.frmProjectProperties.InputPanel1.Enabled = True

                ' The form is shown before the update flag, button caption and name are set on it.
                Me.frmProjectProperties.Show()
                Me.frmProjectProperties.chkUpdateOnly.Checked = EditItem
                If EditItem Then
                    Me.frmProjectProperties.cmdAdd.Text = "Update"
                    Me.frmProjectProperties.txtName.Text = parent.Description
                Else
                    Me.frmProjectProperties.txtName.Text = ""
                End If


            Case BriveNor.BriveNorData.ObjectType.Task
                Me.frmTaskDetails = New frmTaskDetails

                If EditItem Then
                    frmTaskDetails.lblCaption.Text = "Please enter the new details for " + tvClients.SelectedNode.Text
                    ' The task is loaded through BClass by the node's item ID; a new task gets
                    ' only the caption naming the selected node.
                    Dim t As BriveNor.BriveNorData.TaskDetails = BClass.GetTaskDetails(parent.ItemID)
                    frmTaskDetails.TaskID = t.TaskID
                    Select Case t.NonChargable
                        Case BriveNor.BriveNorData.ChargableType.Chargable
                            Me.frmTaskDetails.cmbChargable.Text = "Chargable"
                        Case BriveNor.BriveNorData.ChargableType.PreSales
                            Me.frmTaskDetails.cmbChargable.Text = "Pre Sales"
                        Case BriveNor.BriveNorData.ChargableType.Operational
                            Me.frmTaskDetails.cmbChargable.Text = "Operational"
                        Case Else
                            Me.frmTaskDetails.cmbChargable.Text = "Not chargable"
                    End Select

                Else
                    frmTaskDetails.lblCaption.Text = "Please enter the details of the task to add to " + tvClients.SelectedNode.Text
                End If

                frmTaskDetails.InputPanel1.Enabled = True

                Me.frmTaskDetails.Show()
                Me.frmTaskDetails.chkUpdateOnly.Checked = EditItem

                If EditItem Then
                    Me.frmTaskDetails.cmdAdd.Text = "Update"
                    Me.frmTaskDetails.txtName.Text = parent.Description
                Else
                    Me.frmTaskDetails.txtName.Text = ""
                End If


            ' Handles clients and any other type. The address and country fields and their labels
            ' are moved into fixed positions and widened to match the name box before the form is
            ' shown.
            Case Else

                Me.AddForm = New frmAddItem
                Me.AddForm.txtAddress.Visible = False
                Me.AddForm.txtCountry.Visible = False

                Me.AddForm.txtAddress.Location = New Point(60, 64)
                Me.AddForm.txtAddress.Visible = True
                Me.AddForm.txtAddress.Width = Me.AddForm.txtName.Width

                Me.AddForm.txtCountry.Location = New Point(60, 116)
                Me.AddForm.txtCountry.Visible = True
                Me.AddForm.txtCountry.Width = Me.AddForm.txtName.Width

                Me.AddForm.lblAddress.Location = New Point(4, 64)
                Me.AddForm.lblAddress.Visible = True

                Me.AddForm.lblCountry.Location = New Point(4, 116)
                Me.AddForm.lblCountry.Visible = True


                Dim Cl As BriveNor.BriveNorData.ClientDetails
                If EditItem Then
                    Me.AddForm.lblCaption.Text = "Please enter the new name for the client named " + tvClients.SelectedNode.Text
                    Cl = BriveNor.BriveNorData.GetClientDetails(parent.ItemID)
                Else
                    Me.AddForm.lblCaption.Text = "Please enter the name of the client to add"
                    Cl = New BriveNor.BriveNorData.ClientDetails

                End If
                Me.AddForm.txtAddress.Text = Cl.ClientAddress
                Me.AddForm.txtCountry.Text = Cl.ClientCountry
                Me.AddForm.InputPanel1.Enabled = True

                Me.AddForm.Show()
                Me.AddForm.chkUpdateOnly.Checked = EditItem

                If EditItem Then
                    Me.AddForm.cmdAdd.Text = "Update"
                    Me.AddForm.txtName.Text = parent.Description
                Else
                    Me.AddForm.txtName.Text = ""
                End If

                ' The item type travels to the form as the enum's numeric value in text form.
                Me.AddForm.txtItemType.Text = CType(ObjectType, String)

        End Select

    End Function
End Class
