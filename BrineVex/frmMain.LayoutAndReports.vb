' Lays out the entry and summary tabs of the main form, reacts to the summary choices, opens
' report windows and fills in the job statistics. Both layout methods create each control only the
' first time, then set fonts, text and bounds, and add the controls back to their tab. Placement
' depends on orientation: wider than tall counts as landscape. Summary combo changes and pie
' clicks all end in BuildSummaryTab. Events that may arrive off the UI thread are posted back to
' it with BeginInvoke before any control is touched.
Imports BriveNor
Imports BriveNor.BriveNorData
Imports TimeBoxControl

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Enum AppStatusEnum
        TrialVersion
        FullVersion
        PreRelease
        DevBuild
    End Enum
    'Beta code information

    Private WithEvents frmReports As frmReports

    Structure ChartItems
        Dim Description As String
        Dim Value As Single
    End Structure
    ''' <summary>
    ''' Rebuilds the entry tab for duration entry. Controls are reused between layouts, so a new
    ''' layout keeps their contents, and the font is read from the settings each time so a changed
    ''' size applies on the next layout.
    ''' </summary>
    Private Sub SetEntryDurations()

        ' Must run first so the timer layout's controls (start and end times, pause, rest) don't
        ' stay on the tab beside the duration controls.
        ClearControls()

        Dim sFont As New Font("Tahoma", DataManager.Settings.MainFontSize, FontStyle.Regular)

        tabEntry.Text = "Durations"

        tvClients.Font = sFont
        If IsNothing(lblComments) Then lblComments = New Label

        Dim ctlLeft, ctlTop, ctlWidth As Integer

        With lblComments
            .Bounds = New Rectangle(LabelLeft, Row1Top, 56, 16)
            .Text = "Description"
            .Font = sFont
        End With

        ' In landscape the description box goes on its own row under its label, starting at
        ' LabelLeft. In portrait it shares the label's row, starting at ControlLeft.
        If ClientRectangle.Width > ClientRectangle.Height Then
            ctlTop = lblComments.Bottom + 1
            ctlLeft = LabelLeft
            ctlWidth = tabEntry.Width - (LabelLeft + TreeLeft)
        Else
            ctlTop = Row1Top
            ctlLeft = ControlLeft
            ctlWidth = tabEntry.Width - (ControlLeft + TreeLeft)
        End If

        ' The combo and the text box get the same bounds and are both added to the tab, but
        ' DescriptionUseCombo makes only one of them visible.
        If IsNothing(cmbDescription) Then
            cmbDescription = New ComboBox
        End If

        With cmbDescription
            .Bounds = New Rectangle(ctlLeft, ctlTop, ctlWidth, 20)
            If DataManager.Settings.DescriptionUseCombo Then
                .Visible = True
            Else
                .Visible = False
            End If
            .Font = sFont
        End With

        ' The entry boxes start empty (the duration "0") when made; a new layout keeps what was
        ' typed in them.
        If IsNothing(txtComments) Then
            txtComments = New TextBox
            txtComments.Text = ""
        End If

        With txtComments
            .Bounds = New Rectangle(ctlLeft, ctlTop, ctlWidth, 20)
            ' Caps the typed description at 255 characters.
            .MaxLength = 255
            .Font = sFont
            If DataManager.Settings.DescriptionUseCombo Then
                .Visible = False
            Else
                .Visible = True
            End If
        End With

        If IsNothing(lblduration) Then lblduration = New Label
        With lblduration
            .Bounds = New Rectangle(LabelLeft, Row2Top, 48, 16)
            .Text = "Duration"
            .Font = sFont
        End With

        If IsNothing(txtDuration) Then
            txtDuration = New TextBox
            txtDuration.Text = "0"
        End If
        ' The duration box is 36 wide at ControlLeft in both orientations. Only the rows around it
        ' move.
        With txtDuration
            .Bounds = New Rectangle(ControlLeft, Row2Top, 36, 19)
            .Font = sFont
        End With

        ' Only ctlTop is used by the date row. In landscape that row sits 2 pixels under the
        ' duration box; ctlLeft and ctlWidth are worked out again before the button uses them.
        If ClientRectangle.Width > ClientRectangle.Height Then
            ctlTop = txtDuration.Bottom + 2
            ctlLeft = ControlLeft
            ctlWidth = tabEntry.Width - (ControlLeft + TreeLeft)
        Else
            ctlTop = Row3Top
            ctlLeft = ControlLeft + 74
            ctlWidth = tabEntry.Width - (ControlLeft + 74)
        End If

        If IsNothing(lbldate) Then lbldate = New Label
        With lbldate
            .Bounds = New Rectangle(LabelLeft, ctlTop, 34, 16)
            .Text = "Date"
            .Font = sFont
        End With

        If IsNothing(m_JobDatePicker) Then
            m_JobDatePicker = New DateTimePickerControl.DateTimePicker
            ' Builds today's date at midnight. This happens only when the picker is first made, so
            ' a date the user picked survives later layouts.
            m_JobDatePicker.Value = New Date(Year(Now()), Month(Now()), DateAndTime.Day(Now()))
        End If

        With m_JobDatePicker
            .Bounds = New Rectangle(ControlLeft, ctlTop, 72, 19)
            .BackColor = SystemColors.Window
            .ForeColor = SystemColors.WindowText
            .Format = DateTimePickerControl.DateTimePickerFormat.[Short]
            .Font = sFont
        End With

        ' In landscape the Enter button takes its own row under the date picker. In portrait it
        ' sits on the date row at ControlLeft + 74, 2 pixels right of the 72-wide picker. With a
        ' tab 240 wide and ControlLeft 60, it starts at 134 and is 104 wide, ending at 238.
        If ClientRectangle.Width > ClientRectangle.Height Then
            ctlTop = m_JobDatePicker.Bottom + 2
            ctlLeft = ControlLeft
            ctlWidth = tabEntry.Width - (ControlLeft + TreeLeft)
        Else
            ctlTop = Row3Top
            ctlLeft = ControlLeft + 74
            ctlWidth = tabEntry.Width - (ControlLeft + 76)
        End If

        If IsNothing(cmdEnterDuration) Then cmdEnterDuration = New Button

        With cmdEnterDuration
            .Bounds = New Rectangle(ctlLeft, ctlTop, ctlWidth, 19)
            .Text = "Enter"
            .Font = sFont
        End With

        ' tvClients was taken off by ClearControls, so it has to be added back along with the
        ' duration controls.
        tabEntry.Controls.Add(tvClients)
        tabEntry.Controls.Add(lblComments)
        tabEntry.Controls.Add(txtComments)
        tabEntry.Controls.Add(cmbDescription)
        tabEntry.Controls.Add(lblduration)
        tabEntry.Controls.Add(txtDuration)
        tabEntry.Controls.Add(cmdEnterDuration)
        tabEntry.Controls.Add(lbldate)
        tabEntry.Controls.Add(m_JobDatePicker)
        tabEntry.Controls.Add(lblSummary)
    End Sub
    ''' <summary>
    ''' Takes off every control either entry layout places. They are only removed, not disposed, so
    ''' the layout methods can reuse them with their contents.
    ''' </summary>
    Private Sub ClearControls()
        'remove all controls 
        tabEntry.Controls.Remove(tbEndTime)
        tabEntry.Controls.Remove(tbStartTime)
        tabEntry.Controls.Remove(cmbDescription)
        tabEntry.Controls.Remove(tvClients)
        tabEntry.Controls.Remove(lblComments)
        tabEntry.Controls.Remove(txtComments)
        tabEntry.Controls.Remove(cmdStartStop)
        tabEntry.Controls.Remove(lbldate)
        tabEntry.Controls.Remove(lblSummary)
        tabEntry.Controls.Remove(lblEnd)
        tabEntry.Controls.Remove(lblStart)
        tabEntry.Controls.Remove(txtRestTime)
        tabEntry.Controls.Remove(lblRest)
        tabEntry.Controls.Remove(cmdPause)
        tabEntry.Controls.Remove(lblduration)
        tabEntry.Controls.Remove(txtDuration)
        tabEntry.Controls.Remove(m_JobDatePicker)
        tabEntry.Controls.Remove(cmdEnterDuration)
    End Sub


    ''' <summary>
    ''' Builds the summary tab the same way: controls are made once, styled, sized for the
    ''' orientation and added to tabSummary.
    ''' </summary>
    Private Sub LayoutSummaryTab()

        Dim sFont As New Font("Tahoma", DataManager.Settings.MainFontSize, FontStyle.Regular)

        If IsNothing(lblSummaryOf) Then
            lblSummaryOf = New Label
        End If

        With lblSummaryOf
            .Text = "Summarize hours by "
            .Font = sFont
        End With

        If IsNothing(cmbSummaryOf) Then
            cmbSummaryOf = New ComboBox
            ' Items are added only when the combo is first made, so repeated layouts don't
            ' duplicate the list.
            cmbSummaryOf.Items.Add("Targets")
            cmbSummaryOf.Items.Add("Categories")
        End If

        With cmbSummaryOf
            ' If this changes the selection, cmbSummarizeBy_Changed runs right away. It saves
            ' SummarizeBy and rebuilds the summary before the pie chart below exists, which is why
            ' that handler checks pcPieChart for Nothing. The choice saved in SummarizeBy is shown.
            .SelectedItem = DataManager.Settings.SummarizeBy
            .Font = sFont
        End With

        If IsNothing(lblSummaryPeriod) Then
            lblSummaryPeriod = New Label
        End If

        With lblSummaryPeriod
            .Text = "Use data from"
            .Font = sFont
        End With

        If IsNothing(cmbSummaryPeriod) Then
            cmbSummaryPeriod = New ComboBox
            cmbSummaryPeriod.Items.Add("Today")
            cmbSummaryPeriod.Items.Add("Yesterday")
            cmbSummaryPeriod.Items.Add("This Week")
            cmbSummaryPeriod.Items.Add("Last week")
        End If

        With cmbSummaryPeriod
            ' Resets the period to "Today" on every layout. If that changes the selection,
            ' cmbsummaryPeriod_Changed runs and rebuilds the summary.
            .SelectedItem = "Today"
            .Font = sFont
        End With

        If IsNothing(cmdDetailSummary) Then
            cmdDetailSummary = New Button
        End If

        With cmdDetailSummary
            .Text = "Agenda"
            .Font = sFont
        End With

        If IsNothing(cmdReports) Then
            cmdReports = New Button
        End If

        With cmdReports
            .Text = "Reports"
            .Font = sFont
        End With

        If IsNothing(pcPieChart) Then
            pcPieChart = New PieControl.Pie
        End If

        With pcPieChart
            ' Headings read the combos' Text after the selections above have been applied, so they
            ' show the saved choice and "Today".
            .Heading = "Summary by " & cmbSummaryOf.Text
            .SubHeading = "Data from " & cmbSummaryPeriod.Text

            .LegendBackColor = SystemColors.Window
            .LegendWidth = 100
        End With

        ' Landscape: labels at x 2, combos at x 120, and each button right of its combo.
        ' cmbSummaryOf spans 2 to 21 and cmbSummaryPeriod spans 23 to 42, so the pie starts at 44
        ' with height tabSummary.Height - 46, ending 2 pixels above the tab's bottom.
        If ClientRectangle.Width > ClientRectangle.Height Then
            lblSummaryOf.Bounds = New Rectangle(2, 2, 116, 16)
            cmbSummaryOf.Bounds = New Rectangle(120, 2, 90, 19)
            lblSummaryPeriod.Bounds = New Rectangle(2, cmbSummaryOf.Bottom + 2, 116, 16)
            cmbSummaryPeriod.Bounds = New Rectangle(120, cmbSummaryOf.Bottom + 2, 90, 19)

            cmdDetailSummary.Bounds = New Rectangle(cmbSummaryOf.Right + 2, cmbSummaryOf.Top, 75, 20)
            cmdReports.Bounds = New Rectangle(cmbSummaryPeriod.Right + 2, cmbSummaryPeriod.Top, 75, 20)

            pcPieChart.Bounds = New Rectangle(2, cmbSummaryPeriod.Bottom + 2, _
            tabSummary.Width - 4, tabSummary.Height - (cmbSummaryPeriod.Bottom + 4))

        Else
            ' Portrait: the combos are shifted by ControlLeft + DaysToLimitBeta and the buttons
            ' sit at fixed y 222, Agenda at x 87 and Reports at x 164. The pie starts at 44 and is
            ' 222 - 46 = 176 high, ending 2 pixels above the buttons.
            lblSummaryOf.Bounds = New Rectangle(LabelLeft, 2, 116, 16)
            cmbSummaryOf.Bounds = New Rectangle(ControlLeft + DaysToLimitBeta, 2, 90, 19)
            lblSummaryPeriod.Bounds = New Rectangle(LabelLeft, cmbSummaryOf.Bottom + 2, 116, 16)
            cmbSummaryPeriod.Bounds = New Rectangle(ControlLeft + DaysToLimitBeta, cmbSummaryOf.Bottom + 2, 90, 19)

            cmdDetailSummary.Bounds = New Rectangle(87, 222, 75, 20)
            cmdReports.Bounds = New Rectangle(cmdDetailSummary.Right + 2, 222, 75, 20)

            pcPieChart.Bounds = New Rectangle(2, cmbSummaryPeriod.Bottom + 2, _
            tabSummary.Width - 4, cmdReports.Top - (cmbSummaryPeriod.Bottom + 4))
        End If
        tabSummary.Controls.Add(lblSummaryOf)
        tabSummary.Controls.Add(cmbSummaryOf)
        tabSummary.Controls.Add(lblSummaryPeriod)
        tabSummary.Controls.Add(cmbSummaryPeriod)
        tabSummary.Controls.Add(cmdDetailSummary)
        tabSummary.Controls.Add(pcPieChart)
        tabSummary.Controls.Add(cmdReports)
    End Sub

    ''' <summary>
    ''' Updates the heading, stores the chosen item as the SummarizeBy setting and rebuilds the
    ''' summary. The Nothing check covers the call made from LayoutSummaryTab before the pie exists.
    ''' </summary>
    Private Sub cmbSummarizeBy_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSummaryOf.SelectedIndexChanged
        If Not IsNothing(pcPieChart) Then
            pcPieChart.Heading = "Summary by " & cmbSummaryOf.Text
        End If
        DataManager.Settings.SummarizeBy = CStr(cmbSummaryOf.SelectedItem)
        Call BuildSummaryTab()

    End Sub

    Private Sub cmbsummaryPeriod_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSummaryPeriod.SelectedIndexChanged
        Call BuildSummaryTab()
    End Sub


    ''' <summary>
    ''' Each click on the pie flips useValues, so clicks alternate between the two displays that
    ''' BuildSummaryTab picks from that flag.
    ''' </summary>
    Private Sub LegDetail(ByVal sender As Object, ByVal e As System.EventArgs) Handles pcPieChart.Click
        If useValues Then
            useValues = False
        Else
            useValues = True
        End If
        Call BuildSummaryTab()
    End Sub

    Private Sub tabSummary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabSummary.Click
        BuildSummaryTab()

    End Sub

    Private Sub mnuReports_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReports.Click
        ShowGraphs()
    End Sub

    ''' <summary>
    ''' Opens a new report window set to "Hours per day" for the span from seven days before today
    ''' up to today, then hides the main form. Because frmReports is declared WithEvents, assigning
    ''' the new window moves the Closed handler to it.
    ''' </summary>
    Private Sub ShowGraphs()
        frmReports = New frmReports
        frmReports.Report = "Hours per day"
        frmReports.DateFrom = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -7, Date.Today)
        frmReports.DateTo = Date.Today()
        frmReports.Show()
        Hide()
    End Sub

    ''' <summary>
    ''' Opens a "Project total" report for the selected tree node over the same seven-day span. The
    ''' main form stays visible here. CType throws if the node's Tag holds some other type.
    ''' </summary>
    Private Sub mnuProjectReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProjectReport.Click
        Dim project As BriveNorData.ProjectDetails
        Dim ginfo As New BriveNorData.TreeParentInfo
        ' Needs a selected tree node whose Tag is a TreeParentInfo; with no selection there is no
        ' project to report on.
        If IsNothing(tvClients.SelectedNode) Then Exit Sub
        ginfo = CType(tvClients.SelectedNode.Tag, BriveNorData.TreeParentInfo)

        project = BriveNorData.GetProjectDetails(ginfo.ItemID)

        frmReports = New frmReports
        frmReports.Report = "Project total"
        frmReports.DateFrom = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -7, Date.Today)
        frmReports.DateTo = Date.Today()
        frmReports.Project = project
        frmReports.Show()
    End Sub

    ''' <summary>
    ''' Runs when the window frmReports currently refers to closes. It shows the main form again
    ''' after ShowGraphs hid it and brings it to the front.
    ''' </summary>
    Private Sub frmReports_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmReports.Closed
        Show()
        Focus()
    End Sub


    ''' <summary>
    ''' Fills the statistics label from the Jobs table's default view. Clearing RowFilter drops any
    ''' filter other code set on that shared view. Sorting on starttime makes row 0 the earliest job
    ''' and the last row the latest. FirstDate is a form field, so the earliest date stays available
    ''' after this returns.
    ''' </summary>
    Private Sub RefreshInfo()
        Dim JobView As DataView = DataManager.dsJobData.Tables("Jobs").DefaultView
        JobView.RowFilter = ""
        JobView.Sort = "starttime"
        ' With no jobs loaded, the label shows placeholders and a count of 0 instead of reading
        ' rows.
        If JobView.Count = 0 Then
            lblDetail.Text = "Data Information" & vbCrLf & vbCrLf & _
                 "Date of first job loaded: None Loaded" & vbCrLf & "Date of last job loaded: None Loaded" & vbCrLf & _
                "Total number of jobs loaded: 0"
        Else
            Dim JobDate As Date

            FirstDate = fromSQLDate(JobView(0)("starttime"))
            JobDate = fromSQLDate(JobView(JobView.Count - 1)("starttime"))

            Threading.Thread.Sleep(1000)
            lblDetail.Text = "Data Information" & vbCrLf & vbCrLf & _
                "Date of first job loaded: " & FirstDate.ToShortDateString() & vbCrLf & _
                  "Date of last job loaded: " & JobDate.ToShortDateString() & _
                vbCrLf & "Total number of jobs loaded: " & CStr(JobView.Count())
        End If

        ' The statistics tab is shown only after the label has been filled.
        tabStats.Visible = True
    End Sub



    ''' <summary>
    ''' The data manager may raise this on another thread. If so, the handler posts itself to the UI
    ''' thread and returns, so CheckRunningJobs only runs on the UI thread.
    ''' </summary>
    Private Sub DataMan_ArchivejobsLoaded() Handles DataMan.ArchivejobsLoaded
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf DataMan_ArchivejobsLoaded))
            Return
        End If
        CheckRunningJobs()

    End Sub


    ''' <summary>
    ''' Runs on the worker thread started by txtComments_TextChanged. It waits 2000 ms when the OS
    ''' major version is at least 4 and the minor is at most 20, otherwise 500 ms. It then posts the
    ''' re-enabling of tbStartTime to the UI thread, because the control can't be touched from the
    ''' worker.
    ''' </summary>
    Private Sub EnableStart()

        'On a normal compact flash PDA, if we try to change things, we need to let the computer catch up
        'but not too much.
        If Environment.OSVersion.Version.Major >= 4 And Environment.OSVersion.Version.Minor <= 20 Then
            ' For example, a version of 4.20 waits here, while 4.21 fails the minor test and takes
            ' the 500 ms branch.
            Threading.Thread.Sleep(2000)
        Else
            Threading.Thread.Sleep(500)
        End If

        'Don't tempt Windows Mobile too much.
        BeginInvoke(New MethodInvoker(Sub() tbStartTime.Enabled = True))
    End Sub

    ''' <summary>
    ''' In OneTouchTimer mode, each change to the description disables the start box and starts its
    ''' own thread to enable it again later. The box comes back once any of those threads finishes
    ''' waiting, and the next keystroke disables it again.
    ''' </summary>
    Private Sub txtComments_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtComments.TextChanged
        'This is only required on older devices
        If DataManager.Settings.EntryMethod = TimeEntryMode.OneTouchTimer Then
            If Not IsNothing(tbStartTime) Then
                tbStartTime.Enabled = False
                ' The wait happens on a separate thread so the UI thread isn't blocked by the
                ' Sleep.
                Dim t As New Threading.Thread(New Threading.ThreadStart(AddressOf EnableStart))
                t.Start()
            End If
        End If

    End Sub

End Class
