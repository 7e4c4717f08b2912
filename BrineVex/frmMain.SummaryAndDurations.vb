' Builds the summary pie chart from the in-memory Jobs table and handles quick duration entry, the
' export window and description entry on the main form. BuildSummaryTab turns the chosen period
' into a date-range filter on starttime and selects the matching job rows. It then sums their
' worked minutes either by chargeable type or against the configured day or week hours.
' cmdEnterDuration_Click reads the description and duration text and resolves the selected tree
' node's parent. It then either updates the selected job or adds a new completed job under a
' project or task node, stepping a ten-step progress bar. Opening the export window hides this
' form, and the export form's Closed event shows it again.
Imports System.Data
Imports BriveNor

Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

#Region " Class Variables "

    ''' <summary>
    ''' When True the pie slices are labelled with formatted durations; when False they are labelled
    ''' with percentages of the total or of the target.
    ''' </summary>
    Private useValues As Boolean

    ''' <summary>
    ''' Declared WithEvents so frmExport_Closed can bring this form back; OpenReportWindow puts a
    ''' new instance here each time, and the handlers follow that instance.
    ''' </summary>
    Private WithEvents frmExport As BrineVex.frmExport

#End Region

#Region " Form Procedures "
    ''' <summary>
    ''' Rebuilds the chart from scratch on every call: the minute totals start at zero and the chart
    ''' is cleared before the new series is added, so nothing carries over between refreshes.
    ''' </summary>
    Private Sub BuildSummaryTab()
        'This proc builds the summary tab
        'if the pie chart hasnt been added yet then this does it

        If IsNothing(pcPieChart) Then
            ' Runs only on the first call, while pcPieChart is still Nothing; the rest of the
            ' method uses pcPieChart without checking it.
            LayoutSummaryTab()
        End If

        'now as the form always works off the dataset in memory 
        'there is no need to read the database

        Dim currentJobsRows() As DataRow
        Dim r As DataRow
        Dim fdw As DayOfWeek
        Dim dow As Integer
        Dim currentWeekStart As DateTime
        Dim Where As String

        Dim c As Integer
        Dim nc As Integer
        Dim pre As Integer
        Dim o As Integer

        Dim tcPie As New PieControl.Series

        Dim cRate As Double
        Dim rRate As Double
        Dim iRate As Double
        Dim i As Integer

        Dim hrs_day As Integer = CDbl(BriveNorData.DataManager.Settings.DayHours) * 60
        Dim hrs_week As Integer = CDbl(BriveNorData.DataManager.Settings.WeekHours) * 60
        ' i stays 0, so i - dow in the week loops below is simply dow days back from today.
        i = 0
        c = 0
        iRate = 0
        fdw = BriveNorData.DataManager.Settings.FirstDayOfWeek
        currentWeekStart = Today

        dow = 0
        ' Every case builds a range on starttime that includes its start and excludes its end,
        ' from short-date strings, so the time of day is dropped from both ends.
        Select Case cmbSummaryPeriod.SelectedItem
            Case "Today"

                Where = "starttime>='" + BriveNorData.toSQLDate(FormatDateTime(Now, DateFormat.ShortDate)) + "' and starttime < '" + BriveNorData.toSQLDate(FormatDateTime(DateAdd(DateInterval.Day, 1, Now), DateFormat.ShortDate)) + "'"

            Case "Yesterday"
                Where = "starttime>='" + BriveNorData.toSQLDate(FormatDateTime(DateAdd(DateInterval.Day, -1, Now), DateFormat.ShortDate)) + "' and starttime < '" + BriveNorData.toSQLDate(FormatDateTime(Now, DateFormat.ShortDate)) + "'"
            Case "This Week"
                ' When today is the first day of the week, the week so far is only today, so the
                ' range matches the Today case.
                If Today.DayOfWeek = fdw Then
                    Where = "starttime>='" + BriveNorData.toSQLDate(FormatDateTime(Now, DateFormat.ShortDate)) + "' and starttime < '" + BriveNorData.toSQLDate(FormatDateTime(DateAdd(DateInterval.Day, 1, Now), DateFormat.ShortDate)) + "'"
                Else
                    ' Steps back one day at a time until the configured first day is found: with
                    ' today a Wednesday and Monday as first day, dow 1 gives Tuesday and dow 2
                    ' gives Monday, so the range runs from Monday to tomorrow.
                    For dow = 1 To 7
                        currentWeekStart = DateAdd(DateInterval.Day, i - dow, Today)
                        If currentWeekStart.DayOfWeek = fdw Then Exit For
                    Next
                    Where = "starttime>='" + BriveNorData.toSQLDate(FormatDateTime(currentWeekStart, DateFormat.ShortDate)) + "' and starttime < '" + BriveNorData.toSQLDate(FormatDateTime(DateAdd(DateInterval.Day, 1, Now), DateFormat.ShortDate)) + "'"
                End If

            ' Any other period selection is treated as last week.
            Case Else
                'last week
                For dow = 7 To 14
                    ' Starting seven days back skips the current week: with today a Wednesday and
                    ' Monday as first day, dow 7 is last Wednesday, 8 Tuesday and 9 Monday, so the
                    ' range is that Monday up to the following Monday. On a Monday, dow 7 matches
                    ' at once.
                    currentWeekStart = DateAdd(DateInterval.Day, i - dow, Today)
                    If currentWeekStart.DayOfWeek = fdw Then Exit For
                Next
                Where = "starttime>='" + BriveNorData.toSQLDate(FormatDateTime(currentWeekStart, DateFormat.ShortDate)) + "' and starttime < '" + BriveNorData.toSQLDate(FormatDateTime(DateAdd(DateInterval.Day, 7, currentWeekStart), DateFormat.ShortDate)) + "'"
        End Select

        ' Categories splits time by chargeable type, Customers only shows a placeholder slice, and
        ' any other choice compares worked time with the configured target hours.
        Select Case cmbSummaryOf.SelectedItem

            Case "Categories"
                pcPieChart.PieResolution = 20
                currentJobsRows = BriveNorData.DataManager.dsJobData.Tables("Jobs").Select(Where)
                For Each r In currentJobsRows
                    ' The NonChargable column holds a ChargableType value, and each row lands in
                    ' exactly one bucket. Worked minutes are duration minus rest, except that an
                    ' in-progress job counts minutes from its start to now, minus its rest.
                    Select Case r.Item("NonChargable")
                        Case BriveNorData.ChargableType.Chargable
                            If r.Item("JobStatus") = BriveNorData.JobStatus.InProgress Then
                                c = c + DateDiff(DateInterval.Minute, CType(r.Item("starttime"), Date), Now) - r.Item("rest")
                            Else
                                c = c + r.Item("duration") - r.Item("rest")
                            End If
                        Case BriveNorData.ChargableType.NonChargable
                            If r.Item("JobStatus") = BriveNorData.JobStatus.InProgress Then
                                nc = nc + DateDiff(DateInterval.Minute, CType(r.Item("starttime"), Date), Now) - r.Item("rest")
                            Else
                                nc = nc + r.Item("duration") - r.Item("rest")
                            End If
                        Case BriveNorData.ChargableType.PreSales
                            If r.Item("JobStatus") = BriveNorData.JobStatus.InProgress Then
                                pre = pre + DateDiff(DateInterval.Minute, CType(r.Item("starttime"), Date), Now) - r.Item("rest")
                            Else
                                pre = pre + r.Item("duration") - r.Item("rest")
                            End If
                        ' Every type not matched above is summed into o, shown as Ops.
                        Case Else
                            'internal, executive, any others ????
                            If r.Item("JobStatus") = BriveNorData.JobStatus.InProgress Then
                                o = o + DateDiff(DateInterval.Minute, CType(r.Item("starttime"), Date), Now) - r.Item("rest")
                            Else
                                o = o + r.Item("duration") - r.Item("rest")
                            End If
                    End Select
                Next
                pcPieChart.LegendWidth = 100
                ' The totals are minutes, so dividing by 60 gives hours: c 90 and nc 30 give 2.00
                ' hours.
                pcPieChart.SubHeading = cmbSummaryPeriod.Text + "(" + FormatNumber(((o + pre + nc + c) / 60), 2) + " hours)"
                pcPieChart.ClearAll()
                ' A zero total would make the percentage labels divide by zero, so a single full
                ' No Data slice is shown instead.
                If o + pre + nc + c = 0 Then
                    tcPie.AddXY(100, "No Data", Color.Red)
                    pcPieChart.AddSeries(tcPie)
                Else
                    If useValues Then
                        tcPie.AddXY(c, "Chrg (" & BriveNorData.FormatDuration(c).FormatedDuration & ")", Color.Blue)
                        tcPie.AddXY(nc, "Non C (" & BriveNorData.FormatDuration(nc).FormatedDuration & ")", Color.Red)
                        tcPie.AddXY(pre, "Pre (" & BriveNorData.FormatDuration(pre).FormatedDuration & ")", Color.Green)
                        tcPie.AddXY(o, "Ops (" & BriveNorData.FormatDuration(o).FormatedDuration & ")", Color.Yellow)
                        pcPieChart.AddSeries(tcPie)
                    Else
                        ' Each label shows that bucket's share of the total: with c 90 and nc 30
                        ' out of 120, Chrg shows 75.00% and Non C 25.00%.
                        tcPie.AddXY(c, "Chrg (" + FormatNumber(c / (o + pre + nc + c) * 100, 2) + "%)", Color.Blue)
                        tcPie.AddXY(nc, "Non C (" + FormatNumber(nc / (o + pre + nc + c) * 100, 2) + "%)", Color.Red)
                        tcPie.AddXY(pre, "Pre (" + FormatNumber(pre / (o + pre + nc + c) * 100, 2) + "%)", Color.Green)
                        tcPie.AddXY(o, "Ops (" + FormatNumber(o / (o + pre + nc + c) * 100, 2) + "%)", Color.Yellow)
                        pcPieChart.AddSeries(tcPie)
                    End If
                End If

            ' No figures are computed for customers; this choice always shows the No Data slice.
            Case "Customers"
                pcPieChart.ClearAll()
                tcPie.AddXY(100, "No Data", Color.Red)
                pcPieChart.AddSeries(tcPie)

            Case Else
                currentJobsRows = BriveNorData.DataManager.dsJobData.Tables("Jobs").Select(Where)

                pcPieChart.PieResolution = 20

                ' Here all matching jobs count toward one worked-minutes total, whatever their
                ' chargeable type.
                For Each r In currentJobsRows
                    If r.Item("JobStatus") = BriveNorData.JobStatus.InProgress Then
                        cRate = cRate + DateDiff(DateInterval.Minute, CType(r.Item("starttime"), Date), Now) - r.Item("rest")
                    Else
                        cRate = cRate + r.Item("duration") - r.Item("rest")
                    End If
                Next

                ' The single-day periods use the daily target hours; both week periods use the
                ' weekly target.
                Select Case cmbSummaryPeriod.SelectedItem
                    Case "Today", "Yesterday"
                        iRate = CDbl(BriveNorData.DataManager.Settings.DayHours)
                    Case Else
                        iRate = CDbl(BriveNorData.DataManager.Settings.WeekHours)
                End Select

                ' Remaining minutes are the target in minutes less the worked minutes, floored at
                ' zero: 8 target hours and 360 worked minutes leave 120.
                rRate = (iRate * 60) - cRate
                If rRate < 0 Then
                    rRate = 0
                End If

                pcPieChart.LegendWidth = 100
                ' The heading shows the target hours, not the hours worked.
                pcPieChart.SubHeading = cmbSummaryPeriod.Text + "(" + FormatNumber(iRate, 2) + " hours)"
                pcPieChart.ClearAll()
                If useValues Then
                    tcPie.AddXY(cRate, "Complete (" & BriveNorData.FormatDuration(cRate).FormatedDuration & ")", Color.Blue)
                    tcPie.AddXY(rRate, "Remain (" & BriveNorData.FormatDuration(rRate).FormatedDuration & ")", Color.Red)
                    pcPieChart.AddSeries(tcPie)
                Else
                    ' cRate and rRate are minutes and iRate is hours, so dividing by 60 and by
                    ' iRate gives a fraction of the target: 360 and 120 minutes against 8 hours
                    ' show 75% and 25%. Time worked past the target shows above 100%, with Remain
                    ' at 0%.
                    tcPie.AddXY(cRate, "Complete (" + FormatNumber(cRate / 60 / iRate * 100, 0) + "%)", Color.Blue)
                    tcPie.AddXY(rRate, "Remain (" + FormatNumber(rRate / 60 / iRate * 100, 0) + "%)", Color.Red)
                    pcPieChart.AddSeries(tcPie)
                End If


        End Select

    End Sub
    ''' <summary>
    ''' Works out start and end times from txtDuration, then either updates the selected job or adds
    ''' a new completed job under the selected project or task. The progress steps add up to exactly
    ''' the Maximum of 10 on either path, and the ProgressBar rejects a Value above its Maximum.
    ''' </summary>
    Private Sub cmdEnterDuration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnterDuration.Click
        'This procedure takes the data in the current duration button and runs different
        'ways dependant on what the button is called.

        Dim currentTreeParentInfo As BriveNorData.TreeParentInfo
        Dim currentJobDetails As BriveNorData.JobDetails
        Dim currentJobDescription As String
        Dim currentJobID As Guid
        Dim currentProjectID As Guid
        Dim currentJobStartTime As Date
        Dim currentJobEndTime As Date
        Dim currentJobDuration As Integer
        Dim currentJobRest As Integer
        Dim ValidTimes As BriveNorData.ValidTimes
        Dim TempTagJob As BriveNorData.JobDetails

        Dim currentNode As TreeNode
        Try
            ' A failure reading the description is shown and ends the entry before the progress
            ' bar or cursor are touched.
            currentJobDescription = GetJobDescriptionText()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Invalid Description")
            Exit Sub
        End Try
        pgbMain.Maximum = 10
        pgbMain.Visible = True
        pgbMain.Value = 0

        ' Disabled while the entry runs; txtDuration_GotFocus1 turns it back on.
        InputPanel1.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()

        ' This check comes after the wait cursor is set, so its exit has to hide the bar and
        ' restore the cursor itself.
        If currentJobDescription.Length > 50 Then
            MsgBox("The description field must be less than or equal to 50 characters long", MsgBoxStyle.Exclamation, "Invalid Description")
            pgbMain.Visible = False
            Cursor.Current = Cursors.Default
            Exit Sub
        End If
        pgbMain.Value = pgbMain.Value + 1

        Try
            ' For a task, the task ID is looked up from the client, project and task texts on the
            ' grandparent, parent and selected node. For a project, it is looked up from the
            ' client node's text and the project description. Any exception here is ignored, and a
            ' job node matches neither case, so these values can stay unset.
            Select Case BClass.GetObjectType(tvClients.SelectedNode.Tag)
                Case BriveNorData.ObjectType.Task
                    currentTreeParentInfo = tvClients.SelectedNode.Tag
                    currentProjectID = BClass.GetTaskID(tvClients.SelectedNode.Parent.Parent.Text, tvClients.SelectedNode.Parent.Text, tvClients.SelectedNode.Text)
                    '-- c\p\t

                Case BriveNorData.ObjectType.Project
                    'the selected object is a project
                    'c\p
                    currentTreeParentInfo = tvClients.SelectedNode.Tag
                    currentProjectID = BClass.GetProjectID(BClass.GetClientID(tvClients.SelectedNode.Parent.Text), currentTreeParentInfo.Description)
            End Select
        Catch ex As Exception
        End Try
        pgbMain.Value = pgbMain.Value + 1

        Try
            ' The duration text is turned into minutes and added to midnight today, so its hours
            ' and minutes become a start time: 90 minutes gives 01:30. That time goes to
            ' ValidateTimes with the job date picker's date, and its StartTime is used from here
            ' on.
            currentJobStartTime = DateAdd(DateInterval.Minute, BriveNorData.DurationToMins(txtDuration.Text), Today)
            ValidTimes = BClass.ValidateTimes(m_JobDatePicker.Value, m_JobDatePicker.Value, 0, 0, currentJobStartTime.Hour, currentJobStartTime.Minute, 0)
            currentJobStartTime = ValidTimes.StartTime
            ' Without a complete start and stop from ValidateTimes, the job is taken to end now,
            ' with its duration counted in minutes from the start to now.
            If ValidTimes.isCompleteStartStop Then
                currentJobEndTime = ValidTimes.EndTime
                currentJobDuration = ValidTimes.Duration
            Else
                currentJobEndTime = Now
                currentJobDuration = DateDiff(DateInterval.Minute, currentJobStartTime, currentJobEndTime)
            End If
            currentJobRest = ValidTimes.RestTime
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Invalid Times Entered")
            pgbMain.Visible = False
            Cursor.Current = Cursors.Default
            Exit Sub
        End Try
        pgbMain.Value = pgbMain.Value + 1

        ' Only a job node's tag is JobDetails; the Update path reads its JobID below.
        If BClass.GetObjectType(tvClients.SelectedNode.Tag) = BriveNorData.ObjectType.Job Then
            currentJobDetails = tvClients.SelectedNode.Tag
        End If
        pgbMain.Value = pgbMain.Value + 1

        ' The button text decides the mode: Update rewrites the selected job, and any other text
        ' adds a new one.
        Select Case cmdEnterDuration.Text
            Case "Update"
                currentJobID = currentJobDetails.JobID
                ' In Update mode the duration comes straight from the text box, replacing the
                ' value from ValidateTimes, and the end is the start plus that many minutes.
                currentJobDuration = BriveNorData.DurationToMins(txtDuration.Text)
                pgbMain.Value = pgbMain.Value + 1

                currentJobEndTime = DateAdd(DateInterval.Minute, currentJobDuration, currentJobStartTime)
                BClass.UpdateJob(currentJobID, currentJobStartTime, currentJobEndTime, currentJobDescription, currentJobDuration, currentJobRest, BriveNorData.JobStatus.Completed)
                pgbMain.Value = pgbMain.Value + 1

                ' Reloads the saved job so the node tag, and the node text built from it, match
                ' what UpdateJob stored.
                currentJobDetails = BClass.GetJobDetails(currentJobID)
                tvClients.SelectedNode.Tag = currentJobDetails
                pgbMain.Value = pgbMain.Value + 1


                tvClients.SelectedNode.Text = BClass.GenerateJobString(currentJobDetails, currentJobDuration, currentJobRest)
                pgbMain.Value = pgbMain.Value + 3

            Case Else

                currentJobDuration = BriveNorData.DurationToMins(txtDuration.Text)

                ' Jobs can be added only under a project or a task; those two empty cases fall
                ' through to creating the job.
                Select Case BClass.GetObjectType(tvClients.SelectedNode.Tag)
                    Case BriveNorData.ObjectType.Project
                    Case BriveNorData.ObjectType.Task
                        'is this a task, c\p\t
                    Case Else
                        'cant add a job to it
                        MsgBox("Cannot enter job under the selected object type", MsgBoxStyle.OkOnly, Nothing)
                        pgbMain.Visible = False
                        Cursor.Current = Cursors.Default
                        Exit Sub
                End Select
                pgbMain.Value = pgbMain.Value + 1

                ' The new job takes its parent type and ID from the tree info resolved above and
                ' gets its chargeable flag from that parent; it is stored as completed with no
                ' rest.
                TempTagJob = New BriveNorData.JobDetails
                With TempTagJob
                    .JobID = PocketGuid.NewGuid
                    .ParentType = currentTreeParentInfo.ItemType
                    .ParentID = currentTreeParentInfo.ItemID
                    .Description = currentJobDescription
                    .StartTime = currentJobStartTime
                    .Duration = currentJobDuration
                    .nonChargable = BClass.isObjectNonChargable(currentTreeParentInfo.ItemType, currentTreeParentInfo.ItemID)
                    .EndTime = DateAdd(DateInterval.Minute, currentJobDuration, currentJobStartTime)
                    .Rest = 0
                    .JobStatus = BriveNorData.JobStatus.Completed
                End With
                BClass.AddJob(TempTagJob)
                pgbMain.Value = pgbMain.Value + 1

                pgbMain.Value = pgbMain.Value + 1
                ' The new node goes under the selected project or task node, so the tree shows the
                ' job without a reload.
                currentNode = tvClients.SelectedNode.Nodes.Add(BClass.GenerateJobString(TempTagJob, currentJobDuration, currentJobRest))
                pgbMain.Value = pgbMain.Value + 1
                currentNode.ImageIndex = 3
                currentNode.SelectedImageIndex = 4
                pgbMain.Value = pgbMain.Value + 2
                'added the tag later other wise the treeview auto checks the check status if the parent
                currentNode.Tag = TempTagJob
                txtDuration.Text = ""
        End Select

        ' Both modes finish by refreshing the buttons and the description list, hiding the bar and
        ' restoring the cursor; the early exits above skip these steps.
        ManageButtons()
        pgbMain.Visible = False
        PopulateDescriptionCombo()
        Cursor.Current = Cursors.Default
    End Sub
    Private Sub mnuExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExport.Click
        OpenReportWindow()

    End Sub
    ''' <summary>
    ''' Hides this form while the export window is open, and frmExport_Closed shows it again. BClass
    ''' is handed to the export form so both forms share the same object.
    ''' </summary>
    Private Sub OpenReportWindow()
        Cursor.Current = Cursors.WaitCursor
        frmExport = New frmExport
        frmExport.bClass = BClass
        frmExport.Show()
        Me.Hide()

    End Sub
    ''' <summary>
    ''' Re-enables the input panel that cmdEnterDuration_Click disables at the start of an entry.
    ''' </summary>
    Private Sub txtDuration_GotFocus1(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDuration.GotFocus


        If InputPanel1.Enabled = False Then
            InputPanel1.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Picking the &lt; add new &gt; entry swaps the combo for the free-text txtComments box.
    ''' Because the combo is hidden before its text is cleared, any change event raised by the clear
    ''' fails the Visible check.
    ''' </summary>
    Private Sub cmbDescription_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDescription.SelectedIndexChanged
        If cmbDescription.Text = "< add new >" And cmbDescription.Visible Then
            cmbDescription.Visible = False
            cmbDescription.Text = ""
            txtComments.Visible = True
            txtComments.Focus()
        End If

    End Sub
    Private Sub frmExport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles frmExport.Closing

    End Sub
    ''' <summary>
    ''' Shows the main form again when the export window closes, undoing the Hide in
    ''' OpenReportWindow.
    ''' </summary>
    Private Sub frmExport_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmExport.Closed
        Me.Show()
    End Sub
#End Region

End Class
