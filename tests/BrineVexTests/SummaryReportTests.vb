Imports System.Reflection
Imports BriveNor
Imports BriveNor.BriveNorData
Imports Xunit

''' <summary>
''' The Summary tab, the Agenda and the reports, on jobs of the three days before today (besides
''' the job running today): day -3 two hours operational on the project, day -2 ninety minutes
''' with thirty of rest non-chargeable on the task, day -1 three hours chargeable on the task and
''' one hour pre-sales on the project.
''' </summary>
Public Class SummaryReportTests
    Private Shared Function StartWithJobs() As BrineVex.frmMain
        ' The jobs are added after the window has loaded, through the shared BClass.
        Dim main = MainWindow.Start("sumrep")
        AddJob(Project.ProjectID, ObjectType.Project, -3, 120, 0, ChargableType.Operational)
        AddJob(Task.TaskID, ObjectType.Task, -2, 90, 30, ChargableType.NonChargable)
        AddJob(Task.TaskID, ObjectType.Task, -1, 180, 0, ChargableType.Chargable)
        ' The pre-sales job starts at 14:00, so the two jobs of day -1 (9:00 to 12:00 and 14:00 to
        ' 15:00) do not overlap.
        AddJob(Project.ProjectID, ObjectType.Project, -1, 60, 0, ChargableType.PreSales, 14)
        Return main
    End Function

    Private Shared Sub AddJob(parent As Guid, type As ObjectType, day As Integer, minutes As Integer, rest As Integer, kind As ChargableType, Optional hour As Integer = 9)
        Dim start = Today.AddDays(day).AddHours(hour)
        ' Each job is completed and ends minutes after it starts. Its description is the category
        ' name, and its rest is given separately from its duration.
        BrineVex.frmMain.BClass.AddJob(New JobDetails With {.JobID = Guid.NewGuid, .ParentID = parent, .ParentType = type,
            .Description = kind.ToString, .StartTime = start, .EndTime = start.AddMinutes(minutes), .Duration = minutes,
            .Rest = rest, .nonChargable = kind, .JobStatus = JobStatus.Completed})
    End Sub

    ''' <summary>The labels of the slices a pie draws, one string per series.</summary>
    Private Shared Function Slices(pie As PieControl.Pie) As String()
        ' The pie's private m_alSlices list is read by reflection, and each slice's label field
        ' gives its text.
        Return Drawn(pie, "m_alSlices", Function(p) CStr(Field(p, "label")))
    End Function

    ''' <summary>The values of the points a chart draws, one string per series.</summary>
    Private Shared Function Series(chart As ChartControl.Chart) As String()
        ' Each chart point's param field is its value.
        Return Drawn(chart, "m_dpdValues", Function(p) CStr(Field(p, "param")))
    End Function

    Private Shared Function Drawn(ctl As Control, points As String, text As Func(Of Object, String)) As String()
        ' For each entry of the control's m_alSeries, the texts of its points are joined with
        ' spaces, giving one string per series.
        Return CType(Field(ctl, "m_alSeries"), IEnumerable).Cast(Of Object).
            Select(Function(s) String.Join(" ", CType(Field(s, points), IEnumerable).Cast(Of Object).Select(text))).ToArray
    End Function

    Private Shared Function Field(o As Object, name As String, Optional type As Type = Nothing) As Object
        ' A private field declared on a base class is not found through the derived type, so type
        ' names the declaring class when there is one.
        Return If(type, o.GetType).GetField(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    ''' <summary>Runs what a tap or a click of the user runs.</summary>
    Private Shared Sub Tap(o As Object, method As String, type As Type, ParamArray args() As Object)
        ' The protected or private method is looked up on the type given, the class that declares
        ' it.
        type.GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, args)
    End Sub

    ''' <summary>Shows a report and returns the values of the chart drawn.</summary>
    Private Shared Function Shown(rep As BrineVex.frmReports, report As String) As String()
        rep.cmbReport.SelectedItem = report
        ' A report draws either the bar chart or the line chart, and whichever one is visible is
        ' read.
        Return Series(If(rep.bChart.Visible, rep.bChart, rep.lchart))
    End Function

    ''' <summary>Exports the report shown through item, saved as name in \My Documents, and returns the file's text.</summary>
    Private Shared Function Export(rep As BrineVex.frmReports, item As MenuItem, name As String) As String
        ' The old file is deleted, so the read at the end sees this export.
        IO.File.Delete(Docs & name)
        Dim saver As New Timer With {.Interval = 100}
        AddHandler saver.Tick, Sub()
                                   ' Ticks do nothing until the dialog's form, held in
                                   ' CommonDialog's field named form, is visible.
                                   If Not CType(Field(rep.SaveFileDialog1, "form", GetType(CommonDialog)), Form).Visible Then Return
                                   saver.Stop()
                                   ' The bare file name typed here lands in Docs, where the file
                                   ' is read afterwards.
                                   CType(Field(rep.SaveFileDialog1, "fileNameComboBox", GetType(FileDialog)), ComboBox).Text = name
                                   CType(Field(rep.SaveFileDialog1, "openSaveButton", GetType(FileDialog)), Button).PerformClick()
                               End Sub
        saver.Start()
        ' The click blocks in the dialog until the tick has saved, so the file exists once it
        ' returns.
        item.PerformClick()
        Return IO.File.ReadAllText(Docs & name)
    End Function

    <Fact>
    Public Sub SummaryTabSumsYesterdayByCategoryAndTarget()
        Dim main = StartWithJobs()
        Try
            main.tabFunction.SelectedTab = main.tabSummary
            Assert.Equal("Categories", main.cmbSummaryOf.Text)
            main.cmbSummaryPeriod.SelectedItem = "Yesterday"
            ' Yesterday holds 3 h chargeable and 1 h pre-sales, 4 hours in all.
            Assert.Equal("Yesterday(4.00 hours)", main.pcPieChart.SubHeading)
            ' The shares are 3/4 = 75% and 1/4 = 25%.
            Assert.Equal({"Chrg (75.00%) Non C (0.00%) Pre (25.00%) Ops (0.00%)"}, Slices(main.pcPieChart))
            ' A click on the pie switches the slice labels from percentages to h:mm.
            Tap(main.pcPieChart, "OnClick", GetType(Control), EventArgs.Empty)
            Assert.Equal({"Chrg (3:00) Non C (0:00) Pre (1:00) Ops (0:00)"}, Slices(main.pcPieChart))
            ' Choosing Targets is stored in the settings as well.
            main.cmbSummaryOf.SelectedItem = "Targets"
            Assert.Equal("Targets", DataManager.Settings.SummarizeBy)
            ' Under targets, the heading shows 8.00 hours; with 4:00 done, 4:00 is left.
            Assert.Equal("Yesterday(8.00 hours)", main.pcPieChart.SubHeading)
            Assert.Equal({"Complete (4:00) Remain (4:00)"}, Slices(main.pcPieChart))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AgendaListsTheJobsOfADayAndGivesBackTheMainWindow()
        Dim main = StartWithJobs()
        Try
            main.tabFunction.SelectedTab = main.tabSummary
            ' The agenda opens and the main window is hidden.
            main.cmdDetailSummary.PerformClick()
            Dim agenda = Application.OpenForms.OfType(Of BrineVex.frmSummaries).Single
            Assert.False(main.Visible)
            ' One step back shows yesterday.
            agenda.cmdAgendaPrev.PerformClick()
            ' Each row is the first six columns of a list item, joined with "|".
            Dim rows = Function() agenda.lstJobs.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(6).Select(Function(c) c.Text))).ToArray
            Dim day = FormatDateTime(Today.AddDays(-1), DateFormat.ShortDate)
            ' The pre-sales job belongs to the project itself, so its task column is empty.
            Assert.Equal({$"Acme|Site|Design|Chargable|{day}|3:00", $"Acme|Site||PreSales|{day}|1:00"}, rows())
            Assert.Equal("4:00 hrs total for " & FormatDateTime(Today.AddDays(-1), DateFormat.LongDate), agenda.lblTotal.Text)
            Tap(agenda.lstJobs, "OnColumnClick", GetType(ListView), New ColumnClickEventArgs(3))
            ' After two clicks on the type column, PreSales sorts above Chargable, the reverse of
            ' alphabetical order.
            Tap(agenda.lstJobs, "OnColumnClick", GetType(ListView), New ColumnClickEventArgs(3))
            Assert.StartsWith("Acme|Site||PreSales", rows()(0))
            ' A day with no jobs leaves no list, and no header of an earlier day's to sort.
            For d = 1 To 3
                ' Three more steps back reach day -4, which has no jobs.
                agenda.cmdAgendaPrev.PerformClick()
            Next
            Assert.Equal("No time recorded on " & FormatDateTime(Today.AddDays(-4), DateFormat.LongDate), agenda.lblTotal.Text)
            Assert.Empty(agenda.lstJobs.Columns)
            Assert.Empty(rows())
            agenda.Close()
            Assert.True(main.Visible)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ReportsChartAndExportTheJobsOfTheChosenDays()
        Dim main = StartWithJobs()
        Try
            main.mnuReports.PerformClick()
            Dim rep = Application.OpenForms.OfType(Of BrineVex.frmReports).Single
            Assert.False(main.Visible)
            Assert.Equal("Hours per day", rep.cmbReport.Text)
            Assert.True(rep.bChart.Visible)
            rep.DateFrom = Today.AddDays(-3)
            rep.DateTo = Today.AddDays(-1)
            ' The series are Chargable, Operational, NonChargable and PreSales, each over days -3,
            ' -2 and -1. For example, "2 0 0" is the 2 operational hours on day -3.
            Assert.Equal({"0 0 3", "2 0 0", "0 1 0", "0 0 1"}, Shown(rep, "Hours per day by type"))
            ' Only day -1 has chargeable time: 3 of its 4 hours, which is 75.
            Assert.Equal({"0 0 75"}, Shown(rep, "% Chargable"))
            ' On day -1, chargeable and pre-sales hours together are 4 of 4, which is 100.
            Assert.Equal({"0 0 100"}, Shown(rep, "% Utilization (Presales and Chargable)"))
            ' The totals are 2, 1 (90 minutes less 30 of rest) and 4 (3 + 1).
            Assert.Equal({"2 1 4"}, Shown(rep, "Timesheet report"))
            rep.cmbReport.SelectedItem = "Hours by client"
            ' Acme's hours come to 2 + 1 + 4 = 7:00.
            Assert.Equal({"Acme (7:00 hrs)"}, Slices(rep.pcPie))
            rep.cmbReport.SelectedItem = "Hours per day by project"
            rep.cmbProjects.SelectedItem = "Acme / Site"
            ' The Site project's series counts the jobs on its Design task as well as its own.
            Assert.Equal({"2 1 4"}, Series(rep.bChart))
            Assert.Equal({"2 1 4"}, Shown(rep, "Hours per day"))
            Dim day = Function(d As Integer) FormatDateTime(Today.AddDays(d), DateFormat.ShortDate)
            Assert.Contains($"<tr><td width=""200"">{day(-1)}</td><td>4:00</td></tr>{vbCrLf}<tr><th>Total</th><td>7:00</td></tr>", Export(rep, rep.mnuHTMLExport, "sumrepDay.htm"))
            rep.cmbReport.SelectedItem = "Hours per day by type"
            ' The text columns are Chargable, NonChargable, Operational, PreSales, then the day's
            ' total, which differs from the chart's series order.
            Assert.Contains(String.Join(vbCrLf, $"{day(-3)}{vbTab}0:00{vbTab}0:00{vbTab}2:00{vbTab}0:00{vbTab}2:00",
                $"{day(-2)}{vbTab}0:00{vbTab}1:00{vbTab}0:00{vbTab}0:00{vbTab}1:00", $"{day(-1)}{vbTab}3:00{vbTab}0:00{vbTab}0:00{vbTab}1:00{vbTab}4:00",
                $"Totals{vbTab}3:00{vbTab}1:00{vbTab}2:00{vbTab}1:00{vbTab}7:00"), Export(rep, rep.mnuTextExport, "sumrepType.txt"))
            rep.Close()
            Assert.True(main.Visible)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ProjectReportSetsTheProjectsHoursAgainstItsBudget()
        Dim main = StartWithJobs()
        Try
            Dim site = main.tvClients.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Acme").Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Site")
            main.tvClients.SelectedNode = site
            main.mnuProjectReport.PerformClick()
            Dim rep = Application.OpenForms.OfType(Of BrineVex.frmReports).Single
            ' The jobs make 7 hours against the project's BudgetHours of 10 from WriteFiles.
            Assert.Equal({"Hours (7.00) Budget (10.00)"}, Slices(rep.pcPie))
            rep.Close()
            ' With no job running, the item joins the tree's menu on a project and stays there
            ' when the project, the last node, is deleted and nothing is selected.
            main.mnuFindRunningJob.PerformClick()
            main.cmdStartStop.PerformClick()
            ' The client after Acme is deleted, then Site, with each deletion answered Yes.
            For Each n In {site.Parent.NextNode, site}
                main.tvClients.SelectedNode = n
                main.mnuDelete2.PerformClick()
            Next
            Assert.Null(main.tvClients.SelectedNode)
            Assert.NotNull(main.mnuProjectReport.Parent)
            main.mnuProjectReport.PerformClick()
            ' With nothing selected, the project report opens no form.
            Assert.Empty(Application.OpenForms.OfType(Of BrineVex.frmReports))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DaysWithNoJobsShowNoData()
        ' Only WriteFiles' data is loaded, so yesterday has no jobs.
        Dim main = MainWindow.Start("sumrep")
        Try
            main.tabFunction.SelectedTab = main.tabSummary
            main.cmbSummaryOf.SelectedItem = "Categories"
            main.cmbSummaryPeriod.SelectedItem = "Yesterday"
            Assert.Equal({"No Data"}, Slices(main.pcPieChart))
            ' Tomorrow and the day after have no jobs.
            Dim rep = Reports(main, 1, 2)
            Assert.False(rep.bChart.Visible)
            Assert.Equal("No Data", rep.lblNoData.Text)
            rep.Close()
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>Opens Tools > Reports and picks the days from and to, as the picker's calendar does.</summary>
    Private Shared Function Reports(main As BrineVex.frmMain, from As Integer, upTo As Integer) As BrineVex.frmReports
        main.mnuReports.PerformClick()
        Dim rep = Application.OpenForms.OfType(Of BrineVex.frmReports).Single
        rep.dpStartDate.Value = Today.AddDays(from)
        rep.dpEndDate.Value = Today.AddDays(upTo)
        ' Opening and hiding the end date's calendar runs what a pick from the calendar runs,
        ' using the values set above.
        Tap(rep.dpEndDate, "DropDownMonthCalendar", GetType(DateTimePicker))
        Tap(rep.dpEndDate, "HideMonthCalendar", GetType(DateTimePicker))
        Return rep
    End Function

    ''' <summary>An export of Hours per day right after its chart, whose last day has no job.</summary>
    <Theory>
    <InlineData(False, "sumrepDays.txt", "1:00" & vbTab & "{0}" & vbCrLf & "0:00", "1:00 hours total")>
    <InlineData(True, "sumrepDays.htm", "<td width=""200"">{0}</td><td>1:00</td>", "<tr><th>Total</th><td>1:00</td></tr>")>
    Public Sub HoursPerDayExportListsTheRangeWhoseLastDayHasNoJob(html As Boolean, name As String, row As String, total As String)
        Dim main = MainWindow.Start("sumrep")
        Try
            ' One chargeable hour is placed on day -7 at 9:00, and day -6 stays empty.
            AddJob(Task.TaskID, ObjectType.Task, -7, 60, 0, ChargableType.Chargable)
            Dim rep = Reports(main, -7, -6)
            Dim text = Export(rep, If(html, rep.mnuHTMLExport, rep.mnuTextExport), name)
            Assert.Contains(String.Format(row, FormatDateTime(Today.AddDays(-7), DateFormat.ShortDate)), text)
            Assert.Contains(total, text)
            rep.Close()
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TimesheetExportOfARangeWithNoJobsHasNothingToExport()
        Dim main = MainWindow.Start("sumrep")
        Try
            Dim rep = Reports(main, 1, 2)
            rep.cmbReport.SelectedItem = "Timesheet report"
            ' The file is deleted, so its absence afterwards shows that nothing was written.
            IO.File.Delete(Docs & "TimesheetExport.txt")
            rep.mnuTextExport.PerformClick()
            ' The refusal box is the last message answered.
            Assert.Equal("Nothing to export", Messages.Last)
            Assert.False(IO.File.Exists(Docs & "TimesheetExport.txt"))
            rep.Close()
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub HoursPerDayByProjectStartsEachDayAtMidnight()
        ' rep starts as Nothing, so the Finally block's rep?.Close() does nothing if no report
        ' form was found.
        Dim main = StartWithJobs(), rep As BrineVex.frmReports = Nothing
        Try
            main.mnuReports.PerformClick()
            rep = Application.OpenForms.OfType(Of BrineVex.frmReports).Single
            ' Even with the range starting at noon on day -3, that day's 9:00 job counts, giving
            ' 2, 1 and 4.
            rep.DateFrom = Today.AddDays(-3).AddHours(12)
            rep.DateTo = Today.AddDays(-1)
            rep.cmbReport.SelectedItem = "Hours per day by project"
            rep.cmbProjects.SelectedItem = "Acme / Site"
            Assert.Equal({"2 1 4"}, Series(rep.bChart))
        Finally
            rep?.Close()
            main.Close()
        End Try
    End Sub

    ''' <summary>The project's exports over days -4 to -1, the first of which has no jobs.</summary>
    <Theory>
    <InlineData(False, "sumrepProject.txt", "{0}" & vbTab & "0.00" & vbTab & "0:00" & vbTab & "0:00" & vbCrLf)>
    <InlineData(True, "sumrepProject.htm", "<tr><td>{0}</td><td>0.00</td><td>0:00</td><td>0:00</td></tr>")>
    Public Sub ProjectExportsGiveADayWithNoJobsZeroPercent(html As Boolean, name As String, row As String)
        Dim main = StartWithJobs(), rep As BrineVex.frmReports = Nothing
        Try
            rep = Reports(main, -4, -1)
            rep.cmbReport.SelectedItem = "Hours per day by project"
            rep.cmbProjects.SelectedItem = "Acme / Site"
            Dim text = Export(rep, If(html, rep.mnuHTMLExport, rep.mnuTextExport), name)
            ' Day -4 has no jobs, so its row shows 0.00 and 0:00 rather than being left out.
            Assert.Contains(String.Format(row, FormatDateTime(Today.AddDays(-4), DateFormat.ShortDate)), text)
        Finally
            rep?.Close()
            main.Close()
        End Try
    End Sub
End Class
