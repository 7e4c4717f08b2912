' Reporting window for logged job time. A date range and a report picker drive charts drawn from
' the Jobs table of BriveNorData.DataManager.dsJobData, and the File menu exports the same figures
' as tab-separated text or HTML. Callers set Report, DateFrom, DateTo and Project before showing
' the form. Nothing is drawn until Load sets CreateGraph; after that, each report selection and
' each closed date dropdown runs SelectReport. SelectReport clears the shared Jobs filter,
' disposes the pie, and removes the project combo and no-data label. It then hands off to one
' builder per report, which either calls ShowNoData or places a bar, line or pie chart starting at
' graphTop. Most builders walk the range a day at a time, re-filtering the Jobs table's shared
' DefaultView and summing duration minus rest in minutes. The timesheet and client reports instead
' build a ReportView table in ds, which their exports read back later.
Imports BriveNor
Public Class frmReports
    ''' <summary>
    ''' Public, but overwritten inside the form. TimeSheetReport copies frmMain.BClass into it. The
    ''' project-report methods replace it with a new BriveNorData before calling GetClientID and
    ''' GetProjectID, so a value set from outside doesn't survive those reports.
    ''' </summary>
    Public BClass As BriveNorData

    ''' <summary>
    ''' Set only through the Project property and read only by GetProjectTotal. That method uses its
    ''' ProjectID to find the project's jobs and tasks, and its BudgetHours to size the budget slice
    ''' of the pie.
    ''' </summary>
    Private ProjectDetail As BriveNorData.ProjectDetails
    ''' <summary>
    ''' Stays False until the Load handler runs. Until then SelectReport returns at once, even when
    ''' the Report setter or the Resize handler changes the report picker during construction. From
    ''' Load onward, each selection change and each closed date dropdown redraws.
    ''' </summary>
    Private CreateGraph As Boolean = False
    ''' <summary>
    ''' Decides which list AddReports offers. "Project total" gives a one-entry list; any other
    ''' value, including the empty default, gives the seven time reports.
    ''' </summary>
    Private ReportType As String = ""
    ''' <summary>
    ''' Rebuilt by each TimeSheetReport run. Its ReportView table is the only source for the
    ''' timesheet and hours-by-client exports, so those exports show the data and dates from the
    ''' last time one of those two reports was drawn.
    ''' </summary>
    Private ds As DataSet
    ''' <summary>
    ''' Top edge for PlaceBarChart and PlaceLineChart. SelectReport sets it just below the report
    ''' picker, and AddProjectComboBox moves it below the project combo so the chart doesn't cover
    ''' that combo. The pie ignores it.
    ''' </summary>
    Private graphTop As Integer

    Public Sub New()
        ' InitializeComponent has to run before any property setter, because the setters write
        ' straight into cmbReport, the date pickers and the File menu.
        MyBase.New()
        InitializeComponent()
    End Sub

    Public WriteOnly Property Report() As String
        Set(ByVal Value As String)
            ' Order matters here. ReportType must be stored before AddReports chooses the list,
            ' and the list must be filled before Text is set, so that the text can match an entry.
            ' Before Load, CreateGraph is False, so this setter never draws a report.
            ReportType = Value
            AddReports()
            cmbReport.Text = Value
        End Set
    End Property

    Public WriteOnly Property DateFrom() As DateTime
        Set(ByVal Value As DateTime)
            ' Only the picker value changes and nothing is redrawn, because redraws come from
            ' CloseUp, selection changes and Load. Set it before the form is shown so the first
            ' report uses it.
            dpStartDate.Value = Value
        End Set
    End Property

    Public WriteOnly Property DateTo() As DateTime
        Set(ByVal Value As DateTime)
            ' Every day loop in the form compares against one day past this value, time of day
            ' included. So this picker sets the last day that gets a row or a point.
            dpEndDate.Value = Value
        End Set
    End Property

    Public WriteOnly Property Project() As BriveNorData.ProjectDetails
        Set(ByVal Value As BriveNorData.ProjectDetails)
            ' Stored for GetProjectTotal, which reads it whenever "Project total" is drawn. It has
            ' to be set before the form loads with that report.
            ProjectDetail = Value
        End Set
    End Property

  Private Sub frmReports_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
    ' Fixed pixel rectangles, each chained off a neighbour's edge. dpStartDate spans 84 to 149;
    ' lblToDate starts at 149+2 = 151 and ends at 166; dpEndDate starts at 168. The report row
    ' starts at dpStartDate.Bottom + 2 = 24 + 2 = 26.
    Me.lblDateRange.Bounds() = New Rectangle(4, 8, 76, 20)
    Me.dpStartDate.Bounds = New Rectangle(84, 4, 65, 20)
    Me.lblToDate.Bounds = New Rectangle(dpStartDate.Right + 2, 8, 15, 20)
    Me.dpEndDate.Bounds = New Rectangle(lblToDate.Right + 2, 4, 65, 20)
    Me.lblReport.Bounds() = New Rectangle(4, dpStartDate.Bottom + 2, 76, 20)
    Me.cmbReport.Bounds = New Rectangle(84, (dpStartDate.Bottom + 2), 152, 20)
    ' Hides both charts, then points the picker at "Hours per day". When that changes the
    ' selection after Load, cmbReport_SelectedValueChanged rebuilds the report at the new client
    ' size.
    KillChart()
    Me.cmbReport.SelectedItem = "Hours per day"
    ' Either chart may still be Nothing when the form is resized before any report has placed one.
    ' Any exception from these refreshes is ignored.
    Try
      Me.bChart.Refresh()
      Me.lchart.Refresh()
    Catch ex As Exception

    End Try
  End Sub

  Private Sub AddReports()
    ' The list is rebuilt from scratch on each call, so setting Report twice doesn't leave
    ' duplicate entries.
    cmbReport.Items.Clear()
    Select Case ReportType
      Case "Project total"
        cmbReport.Items.Add("Project total")
        ' The project total has no text export, so its menu item is taken off the File menu, but
        ' only while it has a parent menu. The HTML item stays; for this report SelectHTMLExport
        ' falls through to its "Not implemented" message.
        If Not IsNothing(mnuTextExport.Parent) Then
          FileMenu.MenuItems.Remove(mnuTextExport)
        End If
      Case Else
        cmbReport.Items.Add("Hours per day")
        cmbReport.Items.Add("Hours by client")
        cmbReport.Items.Add("Hours per day by type")
        cmbReport.Items.Add("Hours per day by project")
        cmbReport.Items.Add("% Chargable")
        cmbReport.Items.Add("% Utilization (Presales and Chargable)")
        cmbReport.Items.Add("Timesheet report")
        ' Every other report type puts the text export back on the File menu.
        FileMenu.MenuItems.Add(mnuTextExport)
    End Select
  End Sub

  Private Sub cmbReport_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbReport.SelectedValueChanged
    ' Report selections and the CloseUp events of both date pickers all funnel into SelectReport.
    ' Only closing a dropdown is handled here, not ValueChanged.
    SelectReport()
  End Sub

  Private Sub dpStartDate_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles dpStartDate.CloseUp
    SelectReport()
  End Sub

  Private Sub dpEndDate_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles dpEndDate.CloseUp
    SelectReport()
  End Sub

  Private Sub frmReports_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Enables drawing, then builds the first report from the Report and date values set before
    ' Show.
    CreateGraph = True
    SelectReport()
    Me.Refresh()
  End Sub

  Private Sub mnuHTMLExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHTMLExport.Click
    SelectHTMLExport()
  End Sub

  Private Sub KillChart()
    ' Charts are hidden rather than disposed, so PlaceBarChart and PlaceLineChart can reuse the
    ' same two controls. Either chart may still be Nothing before its first use, hence the checks.
    If Not IsNothing(bChart) Then
      bChart.Visible = False
    End If

    If Not IsNothing(lchart) Then
      lchart.Visible = False
    End If
  End Sub

  Private Sub SelectReport()
    If Not CreateGraph Then Exit Sub
    ' Builders leave their last per-day filter on the shared Jobs view, so it is cleared before
    ' any new report sets its own.
    BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView.RowFilter = ""
    ' The pie is disposed, which takes it off the form. GetProjectTotal and BuildClientPercentGraph
    ' create a new one when they need it.
    If Not IsNothing(pcPie) Then pcPie.Dispose()
    ' The project combo exists only for "Hours per day by project". AddProjectComboBox creates a
    ' combo only when this field is Nothing, and then appends items. Removing and nulling the
    ' combo here lets the next call start from an empty list instead of adding a second copy.
    If Not IsNothing(cmbProjects) Then
      Me.Controls.Remove(cmbProjects)
      cmbProjects = Nothing
    End If
    ' Resets the chart top to 2 pixels under the report picker. AddProjectComboBox may move it
    ' lower afterwards.
    graphTop = cmbReport.Bottom + 2
    Try
      ' lblNoData may be Nothing or not on the form yet; any exception from the removal is
      ' ignored.
      Me.Controls.Remove(lblNoData)
    Catch ex As Exception
    End Try

    ' Chooses by the selected text. "Timesheet report" and "Hours by client" share
    ' TimeSheetReport, which reads cmbReport.Text to pick its chart. "Hours per day by project"
    ' only adds the project combo; its chart is drawn once a project is picked in that combo.
    Select Case cmbReport.SelectedItem
      Case "Hours per day"
        GetDayHoursReport()
      Case "Hours per day by type"
        GetDayHoursTypeReport()
      Case "% Utilization (Presales and Chargable)"
        UtilizationReport()
      Case "Project total"
        GetProjectTotal()
      Case "Timesheet report"
        TimeSheetReport()
      Case "Hours by client"
        TimeSheetReport()
      Case "% Chargable"
        ChargableReport()
      Case "Hours per day by project"
        AddProjectComboBox()
      ' Anything else, including no selection at all, gets the no-data label plus a message box.
      Case Else
                ShowNoData()
                MsgBox("Not implemented", MsgBoxStyle.Information, "No can do")
    End Select
  End Sub

  Private Sub SelectExport()
    ' Uses the same picker text as SelectReport but has no "Project total" case, so that report
    ' falls to the message. AddReports also removes the text export item from the menu for it.
    Select Case cmbReport.SelectedItem
      Case "Hours per day"
        GetDayHoursExport()
      Case "Hours per day by type"
        GetDayHoursTypeExport()
      Case "% Utilization (Presales and Chargable)"
        UtilizationExport()
      Case "Timesheet report"
        BuildTimeSheetExport()
      Case "Hours by client"
        HoursByClientExport()
      Case "% Chargable"
        ChargableExport()
      Case "Hours per day by project"
        HoursByProjectExport()
      Case Else
                MsgBox("Not implemented", MsgBoxStyle.Information, "No can do")
    End Select
  End Sub

  Private Sub SelectHTMLExport()
    ' Mirrors SelectExport case for case, with one HTML builder for each text builder.
    Select Case cmbReport.SelectedItem
      Case "Hours per day"
        GetDayHoursHTML()
      Case "Hours per day by type"
        GetDayHoursTypeHTML()
      Case "% Utilization (Presales and Chargable)"
        UtilizationHTML()
      Case "Timesheet report"
        BuildTimeSheetHTML()
      Case "Hours by client"
        HoursByClientHTML()
      Case "% Chargable"
        ChargableHTML()
      Case "Hours per day by project"
        HoursByProjectHTML()
      Case Else
                MsgBox("Not implemented", MsgBoxStyle.Information, "No can do")
    End Select
  End Sub


  Private Sub mnuTextExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTextExport.Click
    SelectExport()
  End Sub

  Private Sub ShowNoData()
    ' Hides both charts so the label is the only content below the pickers.
    KillChart()
    ' A new label is created on each call, and the lblNoData field points at it. SelectReport
    ' removes whichever label the field refers to before the next report. GetProjectTotal changes
    ' the text and height after this returns.
    lblNoData = New Label
    lblNoData.Height = 20
    lblNoData.Width = 80
    lblNoData.Text = "No Data"
    ' Centred horizontally. On a form 240 pixels wide, the 80-pixel label's left edge sits at (240
    ' - 80) / 2 = 80.
    lblNoData.Location = New Point((Me.Width - lblNoData.Width) / 2, (Me.Height - cmbReport.Bottom + 8 - lblNoData.Height) / 2)
    Me.Controls.Add(lblNoData)
  End Sub

  Private Sub AddProjectComboBox()
    ' Created only when absent. SelectReport has normally just removed the old combo, so the list
    ' below starts empty.
    If IsNothing(cmbProjects) Then
      cmbProjects = New ComboBox
      Me.Controls.Add(cmbProjects)
      cmbProjects.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
      ' Spans the client width less 4 pixels on each side, in the row just under the report
      ' picker.
      cmbProjects.Bounds = New Rectangle(4, cmbReport.Bottom + 2, Me.ClientSize.Width - 8, 20)
    End If
    ' The placeholder is selected at the end. The selection handler and both project exports
    ' return early while it is selected.
    cmbProjects.Items.Add("<Select a project>")
    Dim dv As DataView
    dv = BriveNorData.DataManager.dsProjects.Tables("clients").DefaultView
    ' Filters and sorts the clients table's shared DefaultView, and leaves it that way after the
    ' method ends.
    dv.RowFilter = "archived=0"
    dv.Sort = "clientname"
    Dim coll As New Collection
    Dim dr As DataRowView
    Dim ind As Integer
    ' Set before filling, so the chart placed when a project is picked sits at the combo's bottom
    ' + 2.
    graphTop = cmbProjects.Bottom + 2
    ' Client IDs are collected in client-name order into a Collection keyed by the ID. A repeated
    ' ID makes Add throw; the empty Catch swallows that, so each client is visited once.
    For Each dr In dv
      Try
        coll.Add(dr("clientid"), dr("clientid"))
      Catch ex As Exception
      End Try
    Next
    ' For each client, the Projects view is re-filtered to that client's unarchived projects, in
    ' name order. This gives entries like "Delta / Website", which
    ' cmbProjects_SelectedValueChanged later splits at " / ". The last filter stays on the shared
    ' view.
    dv = BriveNorData.DataManager.dsProjects.Tables("Projects").DefaultView
    dv.Sort = "ProjectName"
    Dim cd As BriveNorData.ClientDetails
    For ind = 1 To coll.Count
      cd = BriveNorData.GetClientDetails(BriveNorData.GuidFromString(coll.Item(ind)))
      dv.RowFilter = "clientid='" & coll.Item(ind) & "' and archived=0"
      For Each dr In dv
        cmbProjects.Items.Add(cd.ClientName & " / " & dr("ProjectName"))
      Next
    Next
    cmbProjects.SelectedItem = "<Select a project>"
  End Sub

  Private Sub PlaceBarChart(ByVal Title As String, ByVal ScaleInterval As Integer)
    ' Hides both charts, then creates the bar chart once and reuses it. It always shows the bar
    ' chart, even if the line chart was the one last used.
    KillChart()
    If IsNothing(bChart) Then
      bChart = New ChartControl.Chart
      Me.Controls.Add(bChart)
    End If
    bChart.Visible = True
    bChart.ClearAll()
    ' Fills the client area below graphTop with a 4-pixel margin at each side and 8 below. For
    ' example, a 320-pixel-high client area with graphTop 48 gives a chart 320 - (48 + 8) = 264
    ' high.
    bChart.Bounds = New Rectangle(4, graphTop, Me.ClientSize.Width - 8, Me.ClientSize.Height - (graphTop + 8))
    bChart.Type = ChartControl.ChartType.Bars
    bChart.FilledLine = True
    bChart.Text = Title
    ' Zero asks for an automatic Y scale. The callers pass 1 for hour charts and 10 for percentage
    ' charts.
    If ScaleInterval = 0 Then
      bChart.AutoYScale = True
    Else
      bChart.AutoYScale = False
      bChart.ScaleIntervals = ScaleInterval
    End If
    bChart.BackColor = SystemColors.Window
    bChart.ChartBackColor = SystemColors.Window
    bChart.Font = New System.Drawing.Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
  End Sub

  Private Sub PlaceLineChart(ByVal Title As String, ByVal ScaleInterval As Integer)
    ' Same placement and scale rules as PlaceBarChart, but for the separate line chart control,
    ' drawn unfilled. KillChart hides the bar chart first so only one chart shows.
    KillChart()
    If IsNothing(lchart) Then
      lchart = New ChartControl.Chart
      Me.Controls.Add(lchart)
    End If
    lchart.Visible = True
    lchart.ClearAll()
    lchart.Bounds = New Rectangle(4, graphTop, Me.ClientSize.Width - 8, Me.ClientSize.Height - (graphTop + 8))
    lchart.Type = ChartControl.ChartType.Line
    lchart.FilledLine = False
    lchart.Text = Title
    If ScaleInterval = 0 Then
      lchart.AutoYScale = True
    Else
      lchart.AutoYScale = False
      lchart.ScaleIntervals = ScaleInterval
    End If
    lchart.BackColor = SystemColors.Window
    lchart.ChartBackColor = SystemColors.Window
    lchart.Font = New System.Drawing.Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
  End Sub

  Private Sub WriteTextFile(ByVal DefaultFileName As String, ByVal OutputText As String)
    ' A new dialog on each call, so the filter, default name and folder don't carry over from an
    ' HTML export.
    SaveFileDialog1 = New SaveFileDialog
    SaveFileDialog1.Filter = "Text Files|*.txt"
    SaveFileDialog1.FileName = DefaultFileName & ".txt"
    SaveFileDialog1.InitialDirectory = "\My Documents"
    ' On OK the whole text is written in one call, replacing any existing file with that name. On
    ' cancel nothing is written and no message appears.
    If SaveFileDialog1.ShowDialog = DialogResult.OK Then
      Cursor.Current = Cursors.WaitCursor
      Dim SaveToFileName As String = SaveFileDialog1.FileName
      Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(SaveToFileName)
      sw.Write(OutputText)
      sw.Close()
      Cursor.Current = Cursors.Default
    End If
  End Sub

  Private Sub WriteHTMLFile(ByVal DefaultFileName As String, ByVal OutputHTML As String)
    ' Same flow as WriteTextFile, but filtered to and suffixed with .HTM.
    SaveFileDialog1 = New SaveFileDialog
    SaveFileDialog1.Filter = "HTML Files|*.HTM"
    SaveFileDialog1.FileName = DefaultFileName & ".HTM"
    SaveFileDialog1.InitialDirectory = "\My Documents"
    If SaveFileDialog1.ShowDialog = DialogResult.OK Then
      Cursor.Current = Cursors.WaitCursor
      Dim SaveToFileName As String = SaveFileDialog1.FileName
      Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(SaveToFileName)
      sw.Write(OutputHTML)
      sw.Close()
      Cursor.Current = Cursors.Default
    End If
  End Sub

  Private Sub GetDayHoursReport()
    Cursor.Current = Cursors.WaitCursor
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    ' The range runs from midnight of the start date to midnight after the end date, so the end
    ' date is included. This first filter only tests whether any job falls in the range.
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    ' ind collects the day's worked minutes (duration minus rest) and is zeroed at the top of each
    ' day.
    Dim ind As Integer = 0
    Dim dr As System.Data.DataRowView
    Dim value As Integer
    Dim ChargableReportDate As DateTime
    Dim s As New ChartControl.Series
    dv.RowFilter = selectstr
    ' If the count check itself throws, the method returns with neither chart nor label.
    Try
      If dv.Count = 0 Then
        Cursor.Current = Cursors.Default
        ShowNoData()
        Exit Sub
      End If
    Catch e As Exception
      Exit Sub
    End Try
    ' Bar chart with a Y interval of 1 hour.
    PlaceBarChart("Hours per day", 1)
    ' The day loop starts at midnight of the start date and steps one day at a time while it is
    ' still before one day past the end picker. With start 3 Mar and end 5 Mar at midnight, it
    ' covers 3, 4 and 5 Mar.
    ChargableReportDate = CDate(dpStartDate.Value.ToShortDateString)
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      ind = 0
      ' Each day keeps the jobs that start within it, so a job running past midnight counts in
      ' full on its start day.
      selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and starttime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
      dv.RowFilter = selectstr
      For Each dr In dv
        value = dr.Item("duration") - dr.Item("rest")
        ind = ind + value
      Next
      ' Hours are plotted against the day of the month: 450 minutes on 4 Mar gives the value 7.5
      ' at label 4. A range that crosses a month end repeats low day numbers.
      s.AddXY(ind / 60, DatePart(DateInterval.Day, ChargableReportDate))
      ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    s.SeriesColor = Color.RoyalBlue
    bChart.AddSeries(s)
    bChart.Refresh()
    Cursor.Current = Cursors.Default
  End Sub

  Private Sub GetDayHoursExport()
    Cursor.Current = Cursors.WaitCursor
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    ' Tests the whole range only to choose between the no-data label and writing a file.
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    Dim dr As System.Data.DataRowView
    Dim value As Integer
    Dim ind As Integer = 0
    Dim cumulateInd As Integer
    Dim ExportData As String
    Dim ChargableReportDate As DateTime
    cumulateInd = 0
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      Cursor.Current = Cursors.Default
      ShowNoData()
      Exit Sub
    End If
    Dim thisDate As DateTime = CDate(dpStartDate.Value.ToShortDateString)
        ExportData = "Export of data from BriveNor" & vbCrLf & "This report is the number of hours worked per day between " & dpStartDate.Value.ToShortDateString & " and " & dpEndDate.Value.ToShortDateString & vbCrLf
        ChargableReportDate = thisDate
        Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
            ' Unlike the chart, each export day keeps only jobs that both start and end inside it,
            ' so a job crossing midnight is left out of every row.
            selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
            dv.RowFilter = selectstr
            For Each dr In dv
                value = dr.Item("duration") - dr.Item("rest")
                ind = ind + value
            Next
            ' cumulateInd holds the running total for the closing line; ind is zeroed after each
            ' row.
            cumulateInd = cumulateInd + ind
            ' Each row is the formatted duration, a tab, then the short date.
            ExportData = ExportData & vbCrLf & BriveNorData.FormatDuration(ind).FormatedDuration & vbTab & FormatDateTime(ChargableReportDate, DateFormat.ShortDate)
            ind = 0
            ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
        Loop
        ' The day count is DateDiff in days plus one. With both pickers at the same time of day, 3
        ' Mar to 5 Mar reports a 3 day period.
        ExportData = ExportData & vbCrLf & vbCrLf & BriveNorData.FormatDuration(cumulateInd).FormatedDuration & " hours total for this " & DateDiff(DateInterval.Day, dpStartDate.Value, dpEndDate.Value) + 1 & " day period"
        ExportData = ExportData & vbCrLf & vbCrLf & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved"
    Cursor.Current = Cursors.Default
    WriteTextFile("DayHoursExport", ExportData)
  End Sub

  Private Sub GetDayHoursHTML()
    Cursor.Current = Cursors.WaitCursor
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    Dim dr As System.Data.DataRowView
    Dim ind As Integer = 0
    Dim cumulateInd As Integer
    Dim ExportData As String
    Dim ChargableReportDate As DateTime
    cumulateInd = 0
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      Cursor.Current = Cursors.Default
      ShowNoData()
      Exit Sub
    End If
    Dim thisDate As DateTime = CDate(dpStartDate.Value.ToShortDateString)
    ' Layout: InitHTMLReport's optional header text, a title table with the period, then a
    ' Date/Hours table with one row per day. After that come a Total row and a footer row, and
    ' finally FinalizeHTMLReport's optional footer text.
    ExportData = InitHTMLReport() & "<table border=""0"" width=""800""><tr><td colspan=2>Hours worked per day</td></tr><tr><td width=50>Period</td><td> " & dpStartDate.Value.ToShortDateString & " to " & dpEndDate.Value.ToShortDateString & "</td></tr></table>" & vbCrLf
    ExportData = ExportData & "<table border=""0"" width=""800""><tr><th>Date</th><th>Hours</th></tr>" & vbCrLf
    ChargableReportDate = thisDate
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      ' Same day window as GetDayHoursExport: jobs must start and end on the same day to count.
      selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
      dv.RowFilter = selectstr
      For Each dr In dv
        ind = ind + (dr.Item("duration") - dr.Item("rest"))
      Next
      cumulateInd = cumulateInd + ind
      ExportData = ExportData & "<tr><td width=""200"">" & FormatDateTime(ChargableReportDate, DateFormat.ShortDate) & "</td><td>" & BriveNorData.FormatDuration(ind).FormatedDuration & "</td></tr>" & vbCrLf
      ind = 0
      ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    ' cumulateInd is summed during the loop, so the Total row equals the sum of the day rows.
    ExportData = ExportData & "<tr><th>Total</th><td>" & BriveNorData.FormatDuration(cumulateInd).FormatedDuration & "</td></tr>" & vbCrLf
    ExportData = ExportData & vbCrLf & vbCrLf & "<tr><td colspan=""2"" valign=""center"" style=""color:silver"">" & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved" & "</td></tr></table>"
    ExportData = ExportData & FinalizeHTMLReport()
    Cursor.Current = Cursors.Default
    WriteHTMLFile("DayHoursExport", ExportData)
  End Sub

  Private Sub GetDayHoursTypeReport()
    Cursor.Current = Cursors.WaitCursor
    Dim nc As Integer = 0
    Dim ChargableReportDate As DateTime
    Dim sNonChargable As New ChartControl.Series
    Dim sChargable As New ChartControl.Series
    Dim sOperational As New ChartControl.Series
    Dim sPreSales As New ChartControl.Series
    Dim dr As System.Data.DataRowView
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    ' Sorting doesn't change the sums. It stays on the shared Jobs view after the method ends.
    dv.Sort = "starttime"
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      Cursor.Current = Cursors.Default
      ShowNoData()
      Exit Sub
    End If
    Dim thisDate As DateTime = CDate(dpStartDate.Value.ToShortDateString)
    Dim thisType As Integer
        ChargableReportDate = thisDate
        Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
            ' Every type value from 0 up to ChargableType.Operational is queried with its own
            ' filter on the nonchargable column. The summed minutes go to the series the Select
            ' Case picks, one point per type per day.
            thisType = 0
      Do
        selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "' and nonchargable=" & thisType
        dv.RowFilter = selectstr
        For Each dr In dv
          nc = nc + (dr.Item("duration") - dr.Item("rest"))
        Next
        ' Every value not listed goes to the Pre Sales series.
        Select Case thisType
          Case BriveNorData.ChargableType.Chargable
            sChargable.AddXY(nc / 60, DatePart(DateInterval.Day, ChargableReportDate))
          Case BriveNorData.ChargableType.NonChargable
            sNonChargable.AddXY(nc / 60, DatePart(DateInterval.Day, ChargableReportDate))
          Case BriveNorData.ChargableType.Operational
            sOperational.AddXY(nc / 60, DatePart(DateInterval.Day, ChargableReportDate))
          Case Else
            sPreSales.AddXY(nc / 60, DatePart(DateInterval.Day, ChargableReportDate))
        End Select
        ' nc is zeroed after each type so no type's minutes leak into the next.
        nc = 0
        thisType = thisType + 1
        ' Only values 0 through ChargableType.Operational are read, so rows with a larger
        ' nonchargable value appear in no series.
        If thisType > BriveNorData.ChargableType.Operational Then Exit Do
      Loop
            ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
        Loop
    ' The line chart is placed after the series are built. PlaceLineChart clears it, and the four
    ' series are then added in a fixed order.
    PlaceLineChart("Hours worked per day by type", 1)
    sChargable.SeriesColor = Color.Red
    sChargable.SeriesLabel = "Chargable"
    sOperational.SeriesColor = Color.Yellow
    sOperational.SeriesLabel = "Operational"
    sNonChargable.SeriesColor = Color.Blue
    sNonChargable.SeriesLabel = "Non Chargable"
    sPreSales.SeriesColor = Color.Green
    sPreSales.SeriesLabel = "Pre Sales"
    lchart.AddSeries(sChargable)
    lchart.AddSeries(sOperational)
    lchart.AddSeries(sNonChargable)
    lchart.AddSeries(sPreSales)
    lchart.Refresh()
    Cursor.Current = Cursors.Default
  End Sub

  Private Sub GetDayHoursTypeExport()
    Dim nc As Integer = 0
    Dim totalChargable As Integer = 0
    Dim ChargableReportDate As DateTime
    Dim dayChargable As Integer = 1
    Dim DayTotal As Integer = 0
    Dim totalUtilized As Integer = 0
    Dim totalPreSales As Integer = 0
    Dim dr As System.Data.DataRowView
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    dv.Sort = "starttime"
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      ShowNoData()
      Exit Sub
    End If
    Dim ExportData As String
    Dim thisDate As DateTime = CDate(dpStartDate.Value.ToShortDateString)
    Dim thisType As Integer
    ExportData = "Export of data from BriveNor" & vbCrLf & "This report is the number of hours worked per day by their type between " & dpStartDate.Value.ToShortDateString & " and " & dpEndDate.Value.ToShortDateString & vbCrLf & vbCrLf
    ' Header columns: the date, the four type columns in a fixed order, then the day total. Each
    ' data row and the Totals row follow the same order.
    ExportData = ExportData & "Date" & vbTab & "Chargable" & vbTab & "Non Chargable" & vbTab & "Operational" & vbTab & "Pre Sales" & vbTab & "Day Total" & vbCrLf
    Dim dayPreSales As Integer = 0
    Dim dayNonChargable As Integer = 0
    Dim totalNonChargable As Integer = 0
    Dim dayOperational As Integer = 0
    Dim totalOperational As Integer = 0
    ChargableReportDate = thisDate
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      dayChargable = 0
      dayNonChargable = 0
      dayOperational = 0
      dayPreSales = 0
      DayTotal = 0
      ' Same per-type pass as GetDayHoursTypeReport, written as a For loop over 0 to
      ' ChargableType.Operational.
      For thisType = 0 To BriveNorData.ChargableType.Operational
        selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "' and nonchargable=" & thisType
        dv.RowFilter = selectstr
        For Each dr In dv
          nc = nc + (dr.Item("duration") - dr.Item("rest"))
        Next
        ' Each type's minutes go into that type's day column and its running total. Values the
        ' three named cases don't match go to the Pre Sales column.
        Select Case thisType
          Case BriveNorData.ChargableType.Chargable
            dayChargable = nc
            totalChargable = totalChargable + nc
          Case BriveNorData.ChargableType.NonChargable
            dayNonChargable = nc
            totalNonChargable = totalNonChargable + nc
          Case BriveNorData.ChargableType.Operational
            dayOperational = nc
            totalOperational = totalOperational + nc
          Case Else
            dayPreSales = nc
            totalPreSales = totalPreSales + nc
        End Select

        ' DayTotal sums every type queried that day. For example, 240 chargeable, 60 operational,
        ' 120 pre-sales and 0 non-chargeable minutes give 420. totalUtilized keeps the same sum
        ' over the whole range.
        DayTotal = DayTotal + nc
        totalUtilized = totalUtilized + nc
        nc = 0
      Next
      ExportData = ExportData & FormatDateTime(ChargableReportDate, DateFormat.ShortDate) & vbTab
      ExportData = ExportData & BriveNorData.FormatDuration(dayChargable).FormatedDuration & vbTab
      ExportData = ExportData & BriveNorData.FormatDuration(dayNonChargable).FormatedDuration & vbTab
      ExportData = ExportData & BriveNorData.FormatDuration(dayOperational).FormatedDuration & vbTab
      ExportData = ExportData & BriveNorData.FormatDuration(dayPreSales).FormatedDuration & vbTab
      ExportData = ExportData & BriveNorData.FormatDuration(DayTotal).FormatedDuration & vbCrLf
      ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    ' The Totals row repeats the header order, and its last column equals the closing total line.
    ExportData = ExportData & "Totals" & vbTab & BriveNorData.FormatDuration(totalChargable).FormatedDuration & vbTab & BriveNorData.FormatDuration(totalNonChargable).FormatedDuration & vbTab & BriveNorData.FormatDuration(totalOperational).FormatedDuration & vbTab & BriveNorData.FormatDuration(totalPreSales).FormatedDuration & vbTab & BriveNorData.FormatDuration(totalUtilized).FormatedDuration & vbCrLf
    ExportData = ExportData & vbCrLf & vbCrLf & BriveNorData.FormatDuration(totalUtilized).FormatedDuration & " hours total for this " & DateDiff(DateInterval.Day, dpStartDate.Value, dpEndDate.Value) + 1 & " day period"
    ExportData = ExportData & vbCrLf & vbCrLf & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved"
    WriteTextFile("DayHoursTypeExport", ExportData)
  End Sub

  Private Sub GetDayHoursTypeHTML()
    Dim nc As Integer = 0
    Dim totalChargable As Integer = 0
    Dim ChargableReportDate As DateTime
    Dim dayChargable As Integer = 1
    Dim DayTotal As Integer = 0
    Dim totalUtilized As Integer = 0
    Dim totalPreSales As Integer = 0
    Dim dr As System.Data.DataRowView
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    dv.Sort = "starttime"
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      ShowNoData()
      Exit Sub
    End If
    Dim ExportData As String
    Dim thisDate As DateTime = CDate(dpStartDate.Value.ToShortDateString)
    Dim thisType As Integer
    ' HTML form of GetDayHoursTypeExport with the same sums; only the wrapping differs.
    ExportData = InitHTMLReport() & "<table border=""0"" width=""800""><tr><td width=100%>Hours worked per day by type</td></tr><tr><td width=50>Period</td><td> " & dpStartDate.Value.ToShortDateString & " to " & dpEndDate.Value.ToShortDateString & "</td></tr></table>" & vbCrLf
    ExportData = ExportData & "<table border=""0"" width=""800""><tr><th>Date</th><th>Chargable</th><th>Non Chargable</th><th>Operational</th><th>Pre Sales</th><th>Day Total</th></tr>" & vbCrLf
    Dim dayPreSales As Integer = 0
    Dim dayNonChargable As Integer = 0
    Dim totalNonChargable As Integer = 0
    Dim dayOperational As Integer = 0
    Dim totalOperational As Integer = 0
    ChargableReportDate = thisDate
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      dayChargable = 0
      dayNonChargable = 0
      dayOperational = 0
      dayPreSales = 0
      DayTotal = 0
      For thisType = 0 To BriveNorData.ChargableType.Operational
        ' Same day window as the text export: a job must start and end on the same day.
        selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "' and nonchargable=" & thisType
        dv.RowFilter = selectstr
        For Each dr In dv
          nc = nc + (dr.Item("duration") - dr.Item("rest"))
        Next
        Select Case thisType
          Case BriveNorData.ChargableType.Chargable
            dayChargable = nc
            totalChargable = totalChargable + nc
          Case BriveNorData.ChargableType.NonChargable
            dayNonChargable = nc
            totalNonChargable = totalNonChargable + nc
          Case BriveNorData.ChargableType.Operational
            dayOperational = nc
            totalOperational = totalOperational + nc
          Case Else
            dayPreSales = nc
            totalPreSales = totalPreSales + nc
        End Select

        DayTotal = DayTotal + nc
        totalUtilized = totalUtilized + nc
        nc = 0
      Next
      ExportData = ExportData & "<tr><td>" & FormatDateTime(ChargableReportDate, DateFormat.ShortDate) & "</td><td>"
      ExportData = ExportData & BriveNorData.FormatDuration(dayChargable).FormatedDuration & "</td><td>"
      ExportData = ExportData & BriveNorData.FormatDuration(dayNonChargable).FormatedDuration & "</td><td>"
      ExportData = ExportData & BriveNorData.FormatDuration(dayOperational).FormatedDuration & "</td><td>"
      ExportData = ExportData & BriveNorData.FormatDuration(dayPreSales).FormatedDuration & "</td><td>"
      ExportData = ExportData & BriveNorData.FormatDuration(DayTotal).FormatedDuration & "</td></tr>" & vbCrLf
      ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    ' The Totals row closes the data table, and the footer line goes in a table of its own.
    ExportData = ExportData & "<tr><th>Totals</th><td>" & BriveNorData.FormatDuration(totalChargable).FormatedDuration & "</td><td>" & BriveNorData.FormatDuration(totalNonChargable).FormatedDuration & "</td><td>" & BriveNorData.FormatDuration(totalOperational).FormatedDuration & "</td><td>" & BriveNorData.FormatDuration(totalPreSales).FormatedDuration & "</td><td>" & BriveNorData.FormatDuration(totalUtilized).FormatedDuration & "</td></tr></table>" & vbCrLf
    ExportData = ExportData & "<table border=""0"" width=""800""><tr><td valign=""center"" style=""color:silver;text-align:center"">" & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved" & "</td></tr></table>"
    ExportData = ExportData & FinalizeHTMLReport()
    WriteHTMLFile("DayHoursTypeExport", ExportData)
  End Sub

  Private Sub UtilizationReport()
    Cursor.Current = Cursors.WaitCursor
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    Dim dr As System.Data.DataRowView
    Dim ChargableReportDate As DateTime
    Dim pcount As Integer = 0
    Dim PresalesUtilized As Integer = 0
    Dim s As New ChartControl.Series
    dv.Sort = "starttime"
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      Cursor.Current = Cursors.Default
      ShowNoData()
      Exit Sub
    End If
        ChargableReportDate = CDate(dpStartDate.Value.ToShortDateString)
        Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
            ' A job counts only when it starts and ends within the same day.
            selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
      dv.RowFilter = selectstr
      For Each dr In dv
        pcount = pcount + (dr.Item("duration") - dr.Item("rest"))
        ' Utilized minutes are those whose nonchargable value equals ChargableType.PreSales or
        ' ChargableType.Chargable. pcount is all worked minutes that day.
        If dr.Item("nonchargable") = BriveNorData.ChargableType.PreSales Or dr.Item("nonchargable") = BriveNorData.ChargableType.Chargable Then
          PresalesUtilized = PresalesUtilized + (dr.Item("duration") - dr.Item("rest"))
        End If
      Next
            ' A day without work plots 0 instead of dividing by zero. Otherwise, 300 utilized
            ' minutes out of 480 plots 62.5.
            If pcount = 0 Then
                s.AddXY(0, DatePart(DateInterval.Day, ChargableReportDate))
            Else
                s.AddXY((PresalesUtilized / pcount) * 100, DatePart(DateInterval.Day, ChargableReportDate))
            End If
            pcount = 0
            PresalesUtilized = 0
            ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
        Loop
    ' The bar chart is placed after the loop, with a Y interval of 10 for percentages.
    PlaceBarChart("% Utilization (Chargable and Pre-sales) per day", 10)
    s.SeriesColor = Color.Blue
    s.SeriesLabel = "Utilization"
    bChart.AddSeries(s)
    bChart.Refresh()
    Cursor.Current = Cursors.Default
  End Sub

  Private Sub UtilizationExport()
    Dim pcount As Integer = 0
    Dim dr As System.Data.DataRowView
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    Dim ExportData As String
    Dim thisDate As DateTime
    Dim PresalesUtilized As Integer = 0
    Dim TotalUtilized As Integer = 0
    Dim ChargableReportDate As DateTime
    ' ChargableReportHours and TotalUtilized are never reset, so they cover the whole range for
    ' the Totals line. PresalesUtilized and pcount are per day.
    Dim ChargableReportHours As Integer = 0
    dv.Sort = "starttime"
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      ShowNoData()
      Exit Sub
    End If
    thisDate = CDate(dpStartDate.Value.ToShortDateString)
    ExportData = "Export of data from BriveNor" & vbCrLf & "This report is the % Utilization (chargable and pre-sales hours) between " & dpStartDate.Value.ToShortDateString & " and " & dpEndDate.Value.ToShortDateString & vbCrLf & vbCrLf
    ExportData = ExportData & "Date" & vbTab & "% Utilized" & vbTab & "Hours" & vbTab & "Day Total" & vbCrLf
    ChargableReportDate = thisDate
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
      dv.RowFilter = selectstr
      For Each dr In dv
        pcount = pcount + (dr.Item("duration") - dr.Item("rest"))
        TotalUtilized = TotalUtilized + (dr.Item("duration") - dr.Item("rest"))
        If dr.Item("nonchargable") = BriveNorData.ChargableType.PreSales Or dr.Item("nonchargable") = BriveNorData.ChargableType.Chargable Then
          PresalesUtilized = PresalesUtilized + (dr.Item("duration") - dr.Item("rest"))
          ChargableReportHours = ChargableReportHours + (dr.Item("duration") - dr.Item("rest"))
        End If
      Next
            ' A day without work gets zero formatted durations in all three columns instead of a
            ' percentage.
            If pcount = 0 Then
                ExportData = ExportData & FormatDateTime(ChargableReportDate, DateFormat.ShortDate) & vbTab
                ExportData = ExportData & BriveNorData.FormatDuration(0).FormatedDuration & vbTab
                ExportData = ExportData & BriveNorData.FormatDuration(0).FormatedDuration & vbTab
                ExportData = ExportData & BriveNorData.FormatDuration(0).FormatedDuration & vbCrLf
            Else
                ExportData = ExportData & FormatDateTime(ChargableReportDate, DateFormat.ShortDate) & vbTab
                ' Two decimals, so 300 utilized minutes out of 480 prints 62.50.
                ExportData = ExportData & FormatNumber((PresalesUtilized / pcount) * 100, 2) & vbTab
                ExportData = ExportData & BriveNorData.FormatDuration(PresalesUtilized).FormatedDuration & vbTab
                ExportData = ExportData & BriveNorData.FormatDuration(pcount).FormatedDuration & vbCrLf
            End If
            pcount = 0
            PresalesUtilized = 0
            ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    ' The range average is total utilized minutes over total worked minutes, not the mean of the
    ' daily percentages. A 480-minute day at 100% and a 120-minute day at 0% average 480 / 600 =
    ' 80%, not 50%.
    ExportData = ExportData & "Totals" & vbTab & FormatNumber(ChargableReportHours / TotalUtilized * 100) & "% average" & vbTab
    ExportData = ExportData & BriveNorData.FormatDuration(ChargableReportHours).FormatedDuration & vbTab
    ExportData = ExportData & BriveNorData.FormatDuration(TotalUtilized).FormatedDuration & vbCrLf
    ExportData = ExportData & vbCrLf & vbCrLf & BriveNorData.FormatDuration(TotalUtilized).FormatedDuration & " hours total for this " & DateDiff(DateInterval.Day, dpStartDate.Value, dpEndDate.Value) + 1 & " day period"
    ExportData = ExportData & vbCrLf & vbCrLf & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved"
    WriteTextFile("UtilizationExport", ExportData)
  End Sub

  Private Sub UtilizationHTML()
    Dim pcount As Integer = 0
    Dim dr As System.Data.DataRowView
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    Dim ExportData As String
    Dim thisDate As DateTime
    Dim PresalesUtilized As Integer = 0
    Dim TotalUtilized As Integer = 0
    Dim ChargableReportDate As DateTime
    Dim ChargableReportHours As Integer = 0
    dv.Sort = "starttime"
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      ShowNoData()
      Exit Sub
    End If
    thisDate = CDate(dpStartDate.Value.ToShortDateString)
    ' HTML form of UtilizationExport with the same per-day and range sums.
    ExportData = InitHTMLReport() & "<table border=""0"" width=""800""><tr><td colspan=2>% Utilization (chargable and pre-sales hours) per day</td></tr><tr><td width=50>Period</td><td> " & dpStartDate.Value.ToShortDateString & " to " & dpEndDate.Value.ToShortDateString & "</td></tr></table>" & vbCrLf
    ExportData = ExportData & "<table border=""0"" width=""800""><tr><th>Date</th><th>% Utilized</th><th>Hours</th><th>Day Total</th></tr>" & vbCrLf
    ChargableReportDate = thisDate
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
      dv.RowFilter = selectstr
      For Each dr In dv
        pcount = pcount + (dr.Item("duration") - dr.Item("rest"))
        TotalUtilized = TotalUtilized + (dr.Item("duration") - dr.Item("rest"))
        If dr.Item("nonchargable") = BriveNorData.ChargableType.PreSales Or dr.Item("nonchargable") = BriveNorData.ChargableType.Chargable Then
          PresalesUtilized = PresalesUtilized + (dr.Item("duration") - dr.Item("rest"))
          ChargableReportHours = ChargableReportHours + (dr.Item("duration") - dr.Item("rest"))
        End If
      Next
            If pcount = 0 Then
                ExportData = ExportData & "<tr><td>" & FormatDateTime(ChargableReportDate, DateFormat.ShortDate) & "</td><td>"
                ExportData = ExportData & BriveNorData.FormatDuration(0).FormatedDuration & "</td><td>"
                ExportData = ExportData & BriveNorData.FormatDuration(0).FormatedDuration & "</td><td>"
                ExportData = ExportData & BriveNorData.FormatDuration(0).FormatedDuration & "</td></tr>" & vbCrLf
            Else
                ExportData = ExportData & "<tr><td>" & FormatDateTime(ChargableReportDate, DateFormat.ShortDate) & "</td><td>"
                ' Same two-decimal percentage as the text export.
                ExportData = ExportData & FormatNumber((PresalesUtilized / pcount) * 100, 2) & "</td><td>"
                ExportData = ExportData & BriveNorData.FormatDuration(PresalesUtilized).FormatedDuration & "</td><td>"
                ExportData = ExportData & BriveNorData.FormatDuration(pcount).FormatedDuration & "</td></tr>" & vbCrLf
            End If
            pcount = 0
            PresalesUtilized = 0
            ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    ' Same minute-weighted average as UtilizationExport.
    ExportData = ExportData & "<tr><th>Totals</th><td>" & FormatNumber(ChargableReportHours / TotalUtilized * 100) & "% average</td><td>"
    ExportData = ExportData & BriveNorData.FormatDuration(ChargableReportHours).FormatedDuration & "</td><td>"
    ExportData = ExportData & BriveNorData.FormatDuration(TotalUtilized).FormatedDuration & "</td></tr></table>" & vbCrLf
    ExportData = ExportData & "<table border=""0"" width=""800""><tr><td colspan=""2"" valign=""center"" style=""color:silver"">" & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved" & "</td></tr></table>"
    ExportData = ExportData & FinalizeHTMLReport()
    WriteHTMLFile("UtilizationExport", ExportData)
  End Sub

  Private Sub GetProjectTotal()
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    ' The filter reads "... and (parentid=project or parentid=task1 or ...)". The date tests apply
    ' to the whole OR group, so jobs logged on the project itself and on any of its tasks all
    ' count.
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "' and (parentid='" & Me.ProjectDetail.ProjectID.ToString & "' "
    Dim s As New PieControl.Series
    Dim drv As DataRowView
    Dim projectTotal As Integer
    dv.Sort = "starttime"
    ' Task IDs come from the tasks table rows whose ProjectID matches the project passed in
    ' through the Project property.
    Dim tasks() As DataRow = BriveNorData.DataManager.dsProjects.Tables("tasks").Select("ProjectID='" & ProjectDetail.ProjectID.ToString & "'")
    Dim thistask As Integer
    For thistask = 0 To tasks.Length - 1
      Dim dr As DataRow = tasks(thistask)
      selectstr = selectstr & "or parentid='" & dr("TaskID") & "' "
    Next
        dv.RowFilter = selectstr & ")"
    For Each drv In dv
      ' projectTotal is in worked minutes, since rest is subtracted from each job.
      projectTotal = projectTotal + (drv.Item("duration") - drv.Item("rest"))
    Next
    ' With no work in range, a taller two-line label is shown and no pie, whatever the budget. The
    ' budget check only runs once there are minutes.
    If projectTotal = 0 Then
      ShowNoData()
      lblNoData.Text = "No data for the selected period"
      lblNoData.Height = 40
      Exit Sub
    End If
    ' A project with BudgetHours of 0 gets its own message and no pie.
    If ProjectDetail.BudgetHours = 0 Then
      ShowNoData()
      lblNoData.Text = "No budget defined for Project"
      lblNoData.Height = 40
      Exit Sub
    End If
    ' A new pie is created on each run; SelectReport disposes of the old one.
    pcPie = New PieControl.Pie
    pcPie.LegendWidth = 100
    pcPie.PieResolution = 20
    pcPie.LegendBackColor = SystemColors.Window
    Me.Controls.Add(pcPie)
    ' The pie fills the area under the report picker with a 4-pixel margin, without using
    ' graphTop.
    pcPie.Bounds = New Rectangle(4, cmbReport.Bottom + 2, Me.ClientSize.Width - 8, Me.ClientSize.Height - cmbReport.Bottom - 4)
    pcPie.Heading = "Project Budget vs Used"
    pcPie.SubHeading = ""
    ' Slices are in minutes but labels are in hours. With a 10-hour budget and 450 minutes used,
    ' the slices are 450 and 600 - 450 = 150, labelled "Hours (7.50)" and "Budget (10.00)".
    s.AddXY(projectTotal, "Hours (" & FormatNumber(projectTotal / 60, 2) & ")", Color.Blue)
    ' Over budget (for example 700 minutes against 600), the budget slice is 0 so the used slice
    ' fills the pie. The label still shows the full budget.
    If ProjectDetail.BudgetHours * 60 - projectTotal < 0 Then
      s.AddXY(0, "Budget (" & FormatNumber(ProjectDetail.BudgetHours, 2) & ")", Color.Red)
    Else
      s.AddXY(ProjectDetail.BudgetHours * 60 - projectTotal, "Budget (" & FormatNumber(ProjectDetail.BudgetHours, 2) & ")", Color.Red)
    End If
    pcPie.AddSeries(s)
    pcPie.Refresh()
  End Sub

  Private Sub TimeSheetReport()

        Cursor.Current = Cursors.WaitCursor
    Dim parents() As DataRow
    Dim JobDets As BriveNorData.JobDetails
    Dim clientdr As DataRow
    Dim projectIDs As Collection
    Dim ClientID As Guid
    Dim ProjectName As String
    Dim ClientName As String
    Dim CurrentText As String
    Dim dr As DataTable
    Dim startfield As String
    Dim Rowsreturned As Integer
    Dim tf As BriveNorData.TimeFormat
    Dim DisplayText As String
    Dim TaskName As String
        Dim Task As Guid
    Dim DefaultText() As Object = {"Client", "Project", "Task", "Job Description", "Date", "Duration", "Start", "End", "Pause"}
    ' DefaultText names the ReportView columns and SelectFields says how each one is filled. The
    ' two arrays are read by the same index, so an entry added to one needs a partner at the same
    ' position in the other. "starttime" appears twice and is told apart by the column name.
    Dim SelectFields() As Object = {"clientname", "projname", "taskname", "comment", "starttime", "duration-resttime", "starttime", "endtime", "resttime"}
        Dim mProject As Guid

    projectIDs = New Collection
    ' Uses the main form's BriveNorData instance for GetJobList.
    BClass = frmMain.BClass


        ' Collects every client's jobs from midnight of the start date up to one day past the end
        ' picker. They go into projectIDs as JobDetails values keyed by job ID.
        For Each clientdr In BriveNorData.DataManager.dsProjects.Tables("Clients").Rows
            startfield = clientdr("clientid")
            For Each JobDets In BClass.GetJobList(BriveNorData.ObjectType.Client, New Guid(startfield), CDate(dpStartDate.Value.ToShortDateString), DateAdd(DateInterval.Day, 1, dpEndDate.Value), True, True)
                projectIDs.Add(JobDets, JobDets.JobID.ToString)
            Next
        Next


        ' A new DataSet on each run, so the name ReportView is always free for the table added
        ' below.
        ds = New DataSet
        If Not ds.Tables.Count = 0 Then
            ds.Tables.Remove("ReportView")
        End If


        'build a table for report
        dr = ds.Tables.Add("ReportView")
        ' Date is typed DateTime so that sorting and the date-equality filters in
        ' BuildTimeSheetGraph compare dates. The other columns get the default string type.
        For Rowsreturned = 0 To UBound(DefaultText)
            CurrentText = DefaultText(Rowsreturned)
            Select Case CurrentText
                Case "Date"
                    dr.Columns.Add(CurrentText, System.Type.GetType("System.DateTime"))
                Case Else
                    dr.Columns.Add(CurrentText)
            End Select
        Next
        ' With no jobs the exports find this ReportView empty.
        If projectIDs.Count = 0 Then
            Cursor.Current = Cursors.Default
            ShowNoData()
            Exit Sub
        End If
        Dim NewReportRow() As Object


        ' One ReportView row per collected job, with values filled column by column into
        ' NewReportRow.
        For Each JobDets In projectIDs
            ReDim NewReportRow(UBound(DefaultText))

            ClientName = ""
            ProjectName = ""
            TaskName = ""
                ' IDs and names are reset per job, so one job's parents never show on the next.
                ClientID = New Guid
                mProject = New Guid
                Task = New Guid
            For Rowsreturned = 0 To UBound(SelectFields)
                CurrentText = SelectFields(Rowsreturned)
                Select Case CurrentText
                    Case "clientname", "projname", "taskname"
                            ' Parents are resolved from the job's ParentType. A task walks task,
                            ' then project, then client; a project walks project, then client; a
                            ' client only looks up its own name. A lookup is used only when
                            ' exactly one row matches; otherwise the name stays blank. The
                            ' TaskName check walks the task chain once per job, on the first name
                            ' column.
                            If JobDets.ParentType = BriveNorData.ObjectType.Task Then
                                If TaskName = "" Then
                                    parents = BriveNorData.DataManager.dsProjects.Tables("tasks").Select("taskid='" & JobDets.ParentID.ToString & "'")
                                    If parents.Length = 1 Then
                                        startfield = parents(0)("TaskID")
                                        Task = New Guid(startfield)
                                        TaskName = parents(0)("taskname")
                                        startfield = parents(0)("Projectid")
                                        mProject = New Guid(startfield)
                                        parents = BriveNorData.DataManager.dsProjects.Tables("Projects").Select("projectID='" & mProject.ToString & "'")
                                        If parents.Length = 1 Then
                                            ProjectName = parents(0)("ProjectName")
                                            startfield = parents(0)("ClientID")
                                            ClientID = New Guid(startfield)
                                            parents = BriveNorData.DataManager.dsProjects.Tables("Clients").Select("ClientID='" & ClientID.ToString & "'")
                                            If parents.Length = 1 Then
                                                ClientName = parents(0)("ClientName")
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                            If JobDets.ParentType = BriveNorData.ObjectType.Project Then
                                parents = BriveNorData.DataManager.dsProjects.Tables("Projects").Select("projectid='" & JobDets.ParentID.ToString & "'")
                                mProject = JobDets.ParentID
                                If parents.Length = 1 Then
                                    ProjectName = parents(0)("ProjectName")
                                    startfield = parents(0)("ClientID")
                                    ClientID = New Guid(startfield)
                                    parents = BriveNorData.DataManager.dsProjects.Tables("Clients").Select("ClientID='" & ClientID.ToString & "'")
                                    If parents.Length = 1 Then
                                        ClientName = parents(0)("ClientName")
                                    End If
                                End If
                            End If
                            If JobDets.ParentType = BriveNorData.ObjectType.Client Then
                                parents = BriveNorData.DataManager.dsProjects.Tables("Clients").Select("ClientID='" & JobDets.ParentID.ToString & "'")
                                ClientID = JobDets.ParentID
                                If parents.Length = 1 Then
                                    ClientName = parents(0)("ClientName")
                                End If
                            End If
                            ' All three name columns run the same resolution above, then each
                            ' takes its own name from it.
                            Select Case CurrentText
                                Case "clientname"
                                    DisplayText = ClientName
                                Case "projname"
                                    DisplayText = ProjectName
                                Case "taskname"
                                    DisplayText = TaskName
                            End Select
                        Case "comment"
                            DisplayText = JobDets.Description
                        Case "starttime"
                            ' The column name decides how the shared "starttime" field is
                            ' formatted: Date gets the short date, Start the short time.
                            If DefaultText(Rowsreturned) = "Start" Then
                                DisplayText = FormatDateTime(JobDets.StartTime, DateFormat.ShortTime)
                            Else
                                DisplayText = FormatDateTime(JobDets.StartTime, DateFormat.ShortDate)
                            End If
                        Case "duration-resttime"
                            ' Duration holds worked minutes (duration minus rest) as text. The
                            ' graphs and exports sum this column directly, without subtracting
                            ' rest again.
                            DisplayText = JobDets.Duration - JobDets.Rest
                        Case "endtime"
                            DisplayText = FormatDateTime(JobDets.EndTime, DateFormat.ShortTime)
                        Case "resttime"
                            ' Pause holds the rest already formatted by FormatDuration, so it
                            ' isn't summed anywhere.
                            tf = BriveNorData.FormatDuration(JobDets.Rest)
                            DisplayText = tf.FormatedDuration
                        Case Else
                    End Select
                    NewReportRow(Rowsreturned) = DisplayText
                Next
                dr.Rows.Add(NewReportRow)
            Next
            ' The view is sorted by Date before it goes to a graph builder. cmbReport.Text then
            ' decides which of the two reports sharing this method is drawn.
            dr.DefaultView.Sort = "Date"
            If cmbReport.Text = "Hours by client" Then
                BuildClientPercentGraph(dr.DefaultView)
            Else
                BuildTimeSheetGraph(dr.DefaultView)
            End If
            Cursor.Current = Cursors.Default
        End Sub


    Private Sub BuildClientPercentGraph(ByVal dv As DataView)

        Cursor.Current = Cursors.WaitCursor
        Dim TotCharToCalc As Integer
        Dim searchstr As String
        Dim pieColours() As Object = {Color.Blue, Color.Red, Color.Green, Color.Purple, Color.Orange, Color.Teal, Color.Gray, Color.Tan}
        Dim Clients As New Collection
        Dim ClientName As String
        Dim hours As Integer
        Dim dr As System.Data.DataRowView
        Dim tf As BriveNorData.TimeFormat
        Dim PieColour As Integer
        Dim s As PieControl.Series
        ' Hides the bar and line charts; the new pie takes their place under the report picker.
        KillChart()
        pcPie = New PieControl.Pie
        pcPie.LegendWidth = 110
        pcPie.PieResolution = 20
        pcPie.LegendBackColor = SystemColors.Window
        pcPie.Bounds = New Rectangle(4, cmbReport.Bottom + 2, Me.ClientSize.Width - 8, Me.ClientSize.Height - cmbReport.Bottom - 4)
        pcPie.Heading = "Time by Client"
        pcPie.ClearAll()

        ' Distinct client names are collected by keying a Collection on the name. Duplicate Adds
        ' throw and are ignored, so each name appears once, in first-seen order from the
        ' date-sorted view.
        For Each dr In dv
            Try
                Clients.Add(dr("client"), dr("client"))
            Catch
            End Try
        Next
        PieColour = 0
        s = New PieControl.Series

        For Each ClientName In Clients
            If PieColour >= 8 Then PieColour = 0
            dv.Sort = "date"
            s.SeriesColor = pieColours(PieColour)
            hours = 0
            ' Quotes in a client name are doubled so the RowFilter literal stays intact: Smith's
            ' becomes Smith''s.
            searchstr = "client='" + ClientName.Replace("'", "''") + "'"
            ' The filter stays on ReportView's DefaultView after the method ends, which is why the
            ' exports clear it before reading.
            dv.RowFilter = searchstr
            For Each dr In dv
                ' Duration already excludes rest. TotCharToCalc sums every client for the
                ' subheading.
                hours = hours + dr("duration")
                TotCharToCalc = TotCharToCalc + dr("duration")
            Next
            tf = BriveNorData.FormatDuration(hours)
            ' Legend labels are shortened: a name longer than 7 characters keeps its first 5 plus
            ' "...", so "Harborview" becomes "Harbo...".
            If Len(ClientName) > 7 Then
                ClientName = Mid(ClientName, 1, 5) & "..."
            Else
                ClientName = ClientName
            End If
            ' A client with no minutes gets no slice, but its turn still moves PieColour on.
            If hours > 0 Then
                s.AddXY(hours / 60, ClientName & " (" & tf.FormatedDuration & " " & tf.FormatString & ")")
            End If
            PieColour = PieColour + 1
        Next
        pcPie.AddSeries(s)
        tf = BriveNorData.FormatDuration(TotCharToCalc)
        pcPie.SubHeading = tf.FormatedDuration & " " & tf.FormatString & " hours total"
        ' The pie goes onto the form only after its series and subheading are set, then it is
        ' drawn.
        Me.Controls.Add(pcPie)
        pcPie.Refresh()
        Cursor.Current = Cursors.Default
    End Sub


    Private Sub BuildTimeSheetGraph(ByVal dv As DataView)
        Cursor.Current = Cursors.WaitCursor
        Dim searchstr As String
        Dim pieColours() As Object = {Color.Blue, Color.Red, Color.Green, Color.Purple, Color.Orange, Color.Teal, Color.Gray, Color.Tan}
        Dim Clients As New Collection
        Dim ClientName As String
        Dim hours As Integer
        Dim dr As System.Data.DataRowView
        Dim PieColour As Integer
        Dim CurrentDate As DateTime
        Dim s As ChartControl.Series

        Me.Controls.Add(lchart)
        ' PlaceLineChart clears and positions the line chart, which gets one series per client.
        PlaceLineChart("Timesheet report", 1)
        For Each dr In dv
            Try
                Clients.Add(dr("client"), dr("client"))
            Catch
            End Try
        Next
        PieColour = 0

        For Each ClientName In Clients
            If PieColour >= 8 Then PieColour = 0
            ' Each client's series covers every day of the range, with zero where nothing was
            ' logged, so every line has a point for every day.
            CurrentDate = dpStartDate.Value
            CurrentDate = CDate(CurrentDate.ToShortDateString)
            dv.Sort = "date"
            s = New ChartControl.Series
            ' A fresh series per client, coloured from pieColours in turn and wrapping back to the
            ' first colour after eight clients.
            s.SeriesColor = pieColours(PieColour)
            hours = 0
            Do While CurrentDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
                ' Matches the Date column by equality with the day at midnight. This matches
                ' because Date was filled from a short date with no time part.
                searchstr = "date = '" & BriveNorData.toSQLDate(CurrentDate) & "' and client='" & ClientName.Replace("'", "''") & "'"
                dv.RowFilter = searchstr
                For Each dr In dv
                    hours = hours + dr("duration")
                Next
                s.AddXY(hours / 60, DatePart(DateInterval.Day, CurrentDate))
                hours = 0
                CurrentDate = DateAdd(DateInterval.Day, 1, CurrentDate)
            Loop
            ' Series labels are cut at 11 characters: "Harborview Ltd" (14) becomes
            ' "Harborvie...".
            If Len(ClientName) > 11 Then
                s.SeriesLabel = Mid(ClientName, 1, 9) & "..."
            Else
                s.SeriesLabel = ClientName
            End If
            lchart.AddSeries(s)
            PieColour = PieColour + 1
        Next
        lchart.Refresh()
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub BuildTimeSheetExport()
        Dim DefaultText() As Object = {"Client", "Project", "Task", "Job Description", "Date", "Duration", "Start", "End", "Pause"}
    Dim dr As System.Data.DataRowView
    ' Reads the ReportView table built by the last TimeSheetReport run. The filter is cleared
    ' because both graph builders leave it set to one client.
    Dim lv As DataView = ds.Tables("ReportView").DefaultView
    lv.RowFilter = ""
        Dim ExportItems As String

        Dim col As String
    Dim line As String
    Dim TotalDuration As Integer = 0
        Dim colind As Integer
    ' An empty ReportView, as left by a run that found no jobs, gets a message instead of a file.
    If lv.Count = 0 Then
      MsgBox("There is no data to export", MsgBoxStyle.Information, "Nothing to export")
      Exit Sub
    End If
    ExportItems = "Export of data from BriveNor" & vbCrLf & "This report is the timesheet report for the period " & dpStartDate.Value.ToShortDateString & " to " & dpEndDate.Value.ToShortDateString & vbCrLf & vbCrLf
    For Each col In DefaultText
      ExportItems = ExportItems & col & vbTab
    Next
    ExportItems = ExportItems & vbCrLf
    ' Rows are written by date, then by the Start text within a day.
    lv.Sort = "date,start"
    For Each dr In lv
      line = ""
      For colind = 0 To DefaultText.Length - 1
        ' Duration is written formatted and summed raw into TotalDuration; every other column is
        ' written as stored.
        If DefaultText(colind) = "Duration" Then
          line = line & BriveNorData.FormatDuration(dr(CStr(DefaultText(colind)))).FormatedDuration & vbTab
          TotalDuration = TotalDuration + dr(CStr(DefaultText(colind)))
        Else
          line = line & dr(CStr(DefaultText(colind))) & vbTab
        End If
      Next
      ExportItems = ExportItems & line & vbCrLf
    Next
    ExportItems = ExportItems & vbCrLf & vbCrLf
    ' Same day count as the other text exports: DateDiff plus one.
    ExportItems = ExportItems & BriveNorData.FormatDuration(TotalDuration).FormatedDuration & " hours total for this " & DateDiff(DateInterval.Day, dpStartDate.Value, dpEndDate.Value) + 1 & " day period"
    ExportItems = ExportItems & vbCrLf & vbCrLf & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved"

    WriteTextFile("TimesheetExport", ExportItems)
  End Sub

    Private Sub BuildTimeSheetHTML()
        Cursor.Current = Cursors.WaitCursor
        Dim DefaultText() As Object = {"Client", "Project", "Task", "Job Description", "Date", "Duration", "Start", "End", "Pause"}
        Dim dr As System.Data.DataRowView
        ' Same source and filter clearing as BuildTimeSheetExport.
        Dim lv As DataView = ds.Tables("ReportView").DefaultView
        lv.RowFilter = ""
        Dim ExportItems As String

        Dim col As String
        Dim line As String
        Dim TotalDuration As Integer = 0
        Dim colind As Integer
        If lv.Count = 0 Then
            MsgBox("There is no data to export", MsgBoxStyle.Information, "Nothing to export")
            Exit Sub
        End If
        ExportItems = InitHTMLReport() & "<table border=""0"" width=""800""><tr><td colspan=2>Timesheet/Billing Summary</td></tr><tr><td width=50>Period</td><td> " & dpStartDate.Value.ToShortDateString & " to " & dpEndDate.Value.ToShortDateString & "</td></tr></table>" & vbCrLf
        ExportItems = ExportItems & "<table border=""0"" width=""800""><tr>"
        For Each col In DefaultText
            ExportItems = ExportItems & "<th>" & col & "</th>"
        Next
        ExportItems = ExportItems & "</tr>" & vbCrLf
        lv.Sort = "date,start"
        For Each dr In lv
            line = "<tr>"
            For colind = 0 To DefaultText.Length - 1
                If DefaultText(colind) = "Duration" Then
                    line = line & "<td>" & BriveNorData.FormatDuration(dr(CStr(DefaultText(colind)))).FormatedDuration & "</td>"
                    TotalDuration = TotalDuration + dr(CStr(DefaultText(colind)))
                Else
                    line = line & "<td>" & dr(CStr(DefaultText(colind))) & "</td>"
                End If
            Next
            ExportItems = ExportItems & line & "</tr>"
        Next
        ExportItems = ExportItems & "</table><table width=800><tr><td>"
        ' Here the day count is DateDiff from the start to one day past the end. With both pickers
        ' at the same time of day, that equals the plus-one used elsewhere: 3 Mar to 5 Mar gives
        ' 3.
        ExportItems = ExportItems & BriveNorData.FormatDuration(TotalDuration).FormatedDuration & " hours total for this " & DateDiff(DateInterval.Day, dpStartDate.Value, DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & " day period</td></tr></table>" & vbCrLf
        ExportItems = ExportItems & "<table border=""0"" width=""800""><tr><td colspan=""2"" valign=""center"" style=""color:silver"">" & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved" & "</td></tr></table>"
        ExportItems = ExportItems & FinalizeHTMLReport()

        Cursor.Current = Cursors.Default
        WriteHTMLFile("TimesheetExport", ExportItems)
    End Sub


  Private Sub HoursByClientExport()
    Cursor.Current = Cursors.WaitCursor
    Dim TotalDuration As Integer
        Dim dr As System.Data.DataRowView
        ' The filter is cleared because the graph builders leave ReportView's view filtered to one
        ' client.
        Dim lv As DataView = ds.Tables("ReportView").DefaultView
    lv.RowFilter = ""
        Dim ExportItems As String

    Dim Clients As New Collection
    Dim ClientName As String
    Dim dt As DataTable
    Dim ndr As DataRow
        Dim colind, rowind As Integer
    If lv.Count = 0 Then
      Cursor.Current = Cursors.Default
      MsgBox("There is no data to export", MsgBoxStyle.Information, "Nothing to export")
      Exit Sub
    End If
    ExportItems = "Export of data from BriveNor" & vbCrLf & "This report is the hours by client between " & dpStartDate.Value.ToShortDateString & " and " & dpEndDate.Value.ToShortDateString & vbCrLf & vbCrLf
    ExportItems = ExportItems & "Date" & vbTab & "Client" & vbTab & "Customer Hours" & vbCrLf
    lv.Sort = "date,client"
    Dim CurrentDate As DateTime = CDate(dpStartDate.Value.ToShortDateString)
    For Each dr In lv
      Try
        ' Distinct client names, deduplicated by keying the Collection on the name.
        Clients.Add(dr("client"), dr("client"))
      Catch
      End Try
    Next
    rowind = 0
    dt = New DataTable
    dt.Columns.Add("Date")
    dt.Columns.Add("Client")
    dt.Columns.Add("Duration")
    ' For each client and each day of the range, that client's minutes for the day go into a row
    ' of dt, zero days included. TotalDuration accumulates all of them.
    For Each ClientName In Clients
      If rowind > 8 Then rowind = 0
      CurrentDate = CDate(dpStartDate.Value.ToShortDateString)
      lv.Sort = "date"
      Do While CurrentDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
        colind = 0
        Dim searchstr As String = "date = '" & BriveNorData.toSQLDate(CurrentDate) & "' and client='" & ClientName.Replace("'", "''") & "'"
        lv.RowFilter = searchstr
        For Each dr In lv
          colind = colind + dr("duration")
        Next
        TotalDuration = TotalDuration + colind
        ndr = dt.NewRow
        ' The date is stored as toSQLDate text and turned back into a date with fromSQLDate when
        ' written.
        ndr("Date") = BriveNorData.toSQLDate(CurrentDate)
        ndr("Client") = ClientName
        ndr("duration") = colind
        dt.Rows.Add(ndr)
        CurrentDate = DateAdd(DateInterval.Day, 1, CurrentDate)
      Loop
      rowind = rowind + 1
    Next

    ' Sorting dt by Date then Client groups the output by day rather than by client.
    dt.DefaultView.Sort = "date,client"
    For Each dr In dt.DefaultView
    ' Zero rows are skipped, so a client with 90 minutes on 3 Mar and none on 4 Mar gives a single
    ' line.
    If Not dr("duration") = 0 Then
      ExportItems = ExportItems & BriveNorData.fromSQLDate(dr("date")).ToShortDateString & vbTab
      ExportItems = ExportItems & dr("Client") & vbTab
      ExportItems = ExportItems & BriveNorData.FormatDuration(dr("duration")).FormatedDuration & vbCrLf
    End If
    Next
    ExportItems = ExportItems & vbCrLf & vbCrLf
    ExportItems = ExportItems & BriveNorData.FormatDuration(TotalDuration).FormatedDuration & " hours total for this " & DateDiff(DateInterval.Day, dpStartDate.Value, dpEndDate.Value) + 1 & " day period"
    ExportItems = ExportItems & vbCrLf & vbCrLf & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved"

    Cursor.Current = Cursors.Default
    WriteTextFile("ClientHours", ExportItems)
  End Sub

  Private Sub HoursByClientHTML()
    Cursor.Current = Cursors.WaitCursor
    Dim TotalDuration As Integer
    Dim OtherClients As Integer
        Dim dr As System.Data.DataRowView
        Dim lv As DataView = ds.Tables("ReportView").DefaultView
    lv.RowFilter = ""
        Dim ExportItems As String
    Dim Clients As New Collection
    Dim ClientName As String
    Dim dt As DataTable
    Dim ndr As DataRow
        Dim colind, rowind As Integer
    If lv.Count = 0 Then
      Cursor.Current = Cursors.Default
      MsgBox("There is no data to export", MsgBoxStyle.Information, "Nothing to export")
      Exit Sub
    End If
    ' HTML form of HoursByClientExport, built from the same per-client, per-day rows.
    ExportItems = InitHTMLReport() & "<table border=0 width=800><tr><td colspan=2>Hours by client</td></tr><tr><td width=50>Period</td><td> " & dpStartDate.Value.ToShortDateString & " to " & dpEndDate.Value.ToShortDateString & "</td></tr></table>" & vbCrLf
    ExportItems = ExportItems & "<table border=""0"" width=""800""><tr><th>Date</th><th>Client</th><th>Customer Hours</th></tr>" & vbCrLf
    lv.Sort = "date,client"
    Dim CurrentDate As DateTime = CDate(dpStartDate.Value.ToShortDateString)
    For Each dr In lv
      Try
        Clients.Add(dr("client"), dr("client"))
      Catch
      End Try
    Next
    rowind = 0
    dt = New DataTable
    dt.Columns.Add("Date")
    dt.Columns.Add("Client")
    dt.Columns.Add("Duration")
    For Each ClientName In Clients
      If rowind > 8 Then rowind = 0
      CurrentDate = CDate(dpStartDate.Value.ToShortDateString)
      lv.Sort = "date"
      Do While CurrentDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
        colind = 0
        Dim searchstr As String = "date = '" & BriveNorData.toSQLDate(CurrentDate) & "' and client='" & ClientName.Replace("'", "''") & "'"
        lv.RowFilter = searchstr
        For Each dr In lv
          colind = colind + dr("duration")
        Next
        TotalDuration = TotalDuration + colind
        ndr = dt.NewRow
        ndr("Date") = BriveNorData.toSQLDate(CurrentDate)
        ndr("Client") = ClientName
        ndr("duration") = colind
        dt.Rows.Add(ndr)
        CurrentDate = DateAdd(DateInterval.Day, 1, CurrentDate)
      Loop
      rowind = rowind + 1
    Next

    ' Same date-then-client order and zero-row skip as the text export.
    dt.DefaultView.Sort = "date,client"
    For Each dr In dt.DefaultView
    If Not dr("duration") = 0 Then
      ExportItems = ExportItems & "<tr><td>" & BriveNorData.fromSQLDate(dr("date")).ToShortDateString & "</td><td>"
      ExportItems = ExportItems & dr("Client") & "</td><td>"
      ExportItems = ExportItems & BriveNorData.FormatDuration(dr("duration")).FormatedDuration & "</td></tr>" & vbCrLf
    End If
    Next
    TotalDuration = TotalDuration + OtherClients
    ExportItems = ExportItems & vbCrLf & vbCrLf & "<tr><td colspan=3>"
    ExportItems = ExportItems & BriveNorData.FormatDuration(TotalDuration).FormatedDuration & " hours total for this " & DateDiff(DateInterval.Day, dpStartDate.Value, dpEndDate.Value) + 1 & " day period</td></tr>" & vbCrLf
    ExportItems = ExportItems & "</table>" & vbCrLf
    ExportItems = ExportItems & "<table border=""0"" width=""800""><tr><td colspan=""2"" valign=""center"" style=""color:silver"">" & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved" & "</td></tr></table>"
    ExportItems = ExportItems & FinalizeHTMLReport()

    Cursor.Current = Cursors.Default
    WriteHTMLFile("ClientHours", ExportItems)
  End Sub


  Private Sub ChargableReport()
    Cursor.Current = Cursors.WaitCursor
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    Dim s As New ChartControl.Series
    Dim dr As System.Data.DataRowView
    Dim pcount As Integer = 0
    Dim ChargableReportHours As Integer = 0
    ' ncheck is never assigned, so it keeps Integer's default 0, and each day's first filter picks
    ' rows with nonchargable=0.
    Dim ncheck As Integer
        Dim ChargableReportDate As DateTime
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    dv.Sort = "starttime"
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      Cursor.Current = Cursors.Default
      ShowNoData()
      Exit Sub
    End If
    Dim thisDate As DateTime = CDate(dpStartDate.Value.ToShortDateString)
    ChargableReportDate = thisDate
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      pcount = 0
      ' First pass: minutes of type ncheck that start and end on this day.
      selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "' and nonchargable=" & ncheck
      dv.RowFilter = selectstr
      For Each dr In dv
        ChargableReportHours = ChargableReportHours + (dr.Item("duration") - dr.Item("rest"))
      Next
      ' Second pass over the same day without the type test, giving the day's total minutes as the
      ' denominator.
      selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
      dv.RowFilter = selectstr
      For Each dr In dv
        pcount = pcount + (dr.Item("duration") - dr.Item("rest"))
      Next
      If pcount = 0 Then
        ' A day with no work plots 0 instead of dividing by zero.
        s.AddXY(0, CStr(DatePart(DateInterval.Day, ChargableReportDate)))
      Else
        ' Rounded to two decimals through FormatNumber and converted back to Double: 300 of 480
        ' minutes gives 62.5.
        s.AddXY(CDbl(FormatNumber((ChargableReportHours / pcount * 100), 2)), CStr(DatePart(DateInterval.Day, ChargableReportDate)))
      End If
      ChargableReportHours = 0
      ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    PlaceBarChart("% Chargable per day", 10)
    s.SeriesColor = Color.Blue
    s.SeriesLabel = "Chargable"
    bChart.AddSeries(s)
    bChart.Refresh()
    Cursor.Current = Cursors.Default
  End Sub

  Private Sub ChargableExport()
    Cursor.Current = Cursors.WaitCursor
    Dim dr As System.Data.DataRowView
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    Dim pcount As Integer = 0
    Dim ncheck As Integer
        ' Total and TotalChargable cover the whole range for the Totals line; ChargableReportHours
        ' and pcount are per day.
        Dim Total As Integer = 0
        Dim TotalChargable As Integer = 0
        Dim ExportData As String
        Dim ChargableReportDate As DateTime
    Dim ChargableReportHours As Integer = 0
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    dv.Sort = "starttime"
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      ShowNoData()
      Exit Sub
    End If
    ExportData = "Export of data from BriveNor" & vbCrLf & "This report is the % chargable between " & dpStartDate.Value.ToShortDateString & " and " & dpEndDate.Value.ToShortDateString & vbCrLf & vbCrLf
    ExportData = ExportData & "Date" & vbTab & "% Chargable" & vbTab & "Hours" & vbTab & "Day Total" & vbCrLf
    Dim thisDate As DateTime = CDate(dpStartDate.Value.ToShortDateString)
    ChargableReportDate = thisDate
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      pcount = 0
      ' Uses the same ncheck value of 0 as ChargableReport for the chargeable pass.
      selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "' and nonchargable=" & ncheck
      dv.RowFilter = selectstr
      For Each dr In dv
        ChargableReportHours = ChargableReportHours + (dr.Item("duration") - dr.Item("rest"))
        TotalChargable = TotalChargable + (dr.Item("duration") - dr.Item("rest"))
      Next
      selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
      dv.RowFilter = selectstr
      For Each dr In dv
        pcount = pcount + (dr.Item("duration") - dr.Item("rest"))
      Next
      ' A day without work prints 0.00 percent instead of dividing.
      If pcount > 0 Then
        ' The day value sits at midnight, so CStr gives just the date.
        ExportData = ExportData & CStr(ChargableReportDate) & vbTab
        ExportData = ExportData & FormatNumber((ChargableReportHours / pcount * 100), 2) & vbTab
        ExportData = ExportData & BriveNorData.FormatDuration(ChargableReportHours).FormatedDuration & vbTab
        ExportData = ExportData & BriveNorData.FormatDuration(pcount).FormatedDuration & vbCrLf
      Else
        ExportData = ExportData & CStr(ChargableReportDate) & vbTab
        ExportData = ExportData & FormatNumber(0, 2) & vbTab
        ExportData = ExportData & BriveNorData.FormatDuration(ChargableReportHours).FormatedDuration & vbTab
        ExportData = ExportData & BriveNorData.FormatDuration(pcount).FormatedDuration & vbCrLf
      End If
      ChargableReportHours = 0
      Total = Total + pcount
      ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    ' The average is total chargeable minutes over total minutes, weighted by minutes like
    ' UtilizationExport.
    ExportData = ExportData & "Totals" & vbTab & FormatNumber(TotalChargable / Total * 100, 2) & "% average" & vbTab
    ExportData = ExportData & BriveNorData.FormatDuration(TotalChargable).FormatedDuration & vbTab
    ExportData = ExportData & BriveNorData.FormatDuration(Total).FormatedDuration & vbCrLf
    ExportData = ExportData & vbCrLf & vbCrLf & BriveNorData.FormatDuration(Total).FormatedDuration & " hours total for this " & DateDiff(DateInterval.Day, dpStartDate.Value, dpEndDate.Value) + 1 & " day period"
    ExportData = ExportData & vbCrLf & vbCrLf & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved"
    Cursor.Current = Cursors.Default
    WriteTextFile("ChargabilityReport", ExportData)
  End Sub

  Private Sub ChargableHTML()
    Cursor.Current = Cursors.WaitCursor
    Dim dr As System.Data.DataRowView
    Dim dv As DataView = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    Dim pcount As Integer = 0
    Dim ncheck As Integer
        Dim Total As Integer = 0
        Dim TotalChargable As Integer = 0
        Dim ExportData As String
        Dim ChargableReportDate As DateTime
    Dim ChargableReportHours As Integer = 0
    Dim selectstr As String = "starttime >= '" & BriveNorData.toSQLDate(CDate(dpStartDate.Value.ToShortDateString)) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, dpEndDate.Value)) & "'"
    dv.Sort = "starttime"
    dv.RowFilter = selectstr
    If dv.Count = 0 Then
      ShowNoData()
      Exit Sub
    End If
    ' HTML form of ChargableExport with the same per-day and range sums.
    ExportData = InitHTMLReport() & "<table border=""0"" width=""800""><tr><td colspan=2>% Chargable per day</td></tr><tr><td width=50>Period</td><td> " & dpStartDate.Value.ToShortDateString & " to " & dpEndDate.Value.ToShortDateString & "</td></tr></table>" & vbCrLf
    ExportData = ExportData & "<table border=""0"" width=""800""><tr><th>Date</th><th>% Chargable</th><th>Hours</th><th>Day Total</th></tr>" & vbCrLf
    Dim thisDate As DateTime = CDate(dpStartDate.Value.ToShortDateString)
    ChargableReportDate = thisDate
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      pcount = 0
      selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "' and nonchargable=" & ncheck
      dv.RowFilter = selectstr
      For Each dr In dv
        ChargableReportHours = ChargableReportHours + (dr.Item("duration") - dr.Item("rest"))
        TotalChargable = TotalChargable + (dr.Item("duration") - dr.Item("rest"))
      Next
      selectstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
      dv.RowFilter = selectstr
      For Each dr In dv
        pcount = pcount + (dr.Item("duration") - dr.Item("rest"))
      Next
      If pcount > 0 Then
        ExportData = ExportData & "<tr><td>" & CStr(ChargableReportDate) & "</td><td>"
        ExportData = ExportData & FormatNumber((ChargableReportHours / pcount * 100), 2) & "</td><td>"
        ExportData = ExportData & BriveNorData.FormatDuration(ChargableReportHours).FormatedDuration & "</td><td>"
        ExportData = ExportData & BriveNorData.FormatDuration(pcount).FormatedDuration & "</td></tr>" & vbCrLf
      Else
        ExportData = ExportData & "<tr><td>" & CStr(ChargableReportDate) & "</td><td>"
        ExportData = ExportData & FormatNumber(0, 2) & "</td><td>"
        ExportData = ExportData & BriveNorData.FormatDuration(ChargableReportHours).FormatedDuration & "</td><td>"
        ExportData = ExportData & BriveNorData.FormatDuration(pcount).FormatedDuration & "</td></tr>" & vbCrLf
      End If
      ChargableReportHours = 0
      Total = Total + pcount
      ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    ExportData = ExportData & "<tr><th>Totals</th><td>" & FormatNumber(TotalChargable / Total * 100, 2) & "% average</td><td>"
    ExportData = ExportData & BriveNorData.FormatDuration(TotalChargable).FormatedDuration & "</td><td>"
    ExportData = ExportData & BriveNorData.FormatDuration(Total).FormatedDuration & "</td></tr></table>" & vbCrLf
    ExportData = ExportData & "<table border=""0"" width=""800""><tr><td colspan=""2"" valign=""center"" style=""color:silver"">" & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved" & "</td></tr></table>"
    ExportData = ExportData & FinalizeHTMLReport()
    Cursor.Current = Cursors.Default
    WriteHTMLFile("ChargabilityReport", ExportData)
  End Sub

  Private Sub cmbProjects_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbProjects.SelectedValueChanged
    ' Charts are hidden before the placeholder check, so picking the placeholder leaves the area
    ' empty.
    KillChart()
    Dim s As New ChartControl.Series
    ' A fresh BriveNorData is used for the name-to-ID lookups below.
    BClass = New BriveNorData
    If cmbProjects.Text = "<Select a project>" Then Exit Sub
    Cursor.Current = Cursors.WaitCursor
    Dim obj As String
    Dim Clientname As String
    Dim searchstr As String
    Dim cd As BriveNorData.ClientDetails
    Dim mClientID As Guid
    Dim pd As BriveNorData.ProjectDetails
    Dim mProjectID As Guid
    Dim projectname As String
    Dim hours As Integer
    Dim dr As DataRowView
    Dim dv As DataView

    Dim sFilter As String

    'Extract the client & project name
    obj = cmbProjects.Text
    ' Splits the "client / project" text from AddProjectComboBox at the first " / ". For "Delta /
    ' Website", InStr gives 6, the client is the first 5 characters, "Delta", and the project
    ' starts at 5 + 4 = 9, giving "Website".
    Clientname = Mid(obj, 1, InStr(obj, " / ") - 1)
    projectname = Mid(obj, Len(Clientname) + 4)
    'Get the Client / Project Details

    mClientID = BClass.GetClientID(Clientname)
    cd = BriveNorData.GetClientDetails(mClientID)
    mProjectID = BClass.GetProjectID(cd.ClientID, projectname)
    pd = BriveNorData.GetProjectDetails(mProjectID)
    ' A job belongs to the project when its parentid is the project or one of its tasks. The OR
    ' list is wrapped in parentheses so the date tests apply to all of it.
    sFilter = "( parentid='" & pd.ProjectID.ToString & "' "
    ' Leaves the shared Tasks view filtered to this project.
    dv = BriveNorData.DataManager.dsProjects.Tables("Tasks").DefaultView
    dv.RowFilter = "projectid='" & pd.ProjectID.ToString & "'"
    dv.Sort = "taskname"
    For Each dr In dv
      sFilter = sFilter & "or parentid='" & dr("taskid") & "' "
    Next
    sFilter = sFilter & ")"
    ' The bar chart is placed before the loop and gets one series with a point per day.
    PlaceBarChart("Hours per day by project", 1)
    dv = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    dv.Sort = "starttime"
    ' As in the other reports, the day windows start at midnight of the start date.
    Dim ChargableReportDate As Date = CDate(dpStartDate.Value.ToShortDateString)
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      searchstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "' and " & sFilter
      dv.RowFilter = searchstr
      For Each dr In dv
        ' Summed in minutes and divided by 60 for the point, then zeroed for the next day.
        hours = hours + dr("duration") - dr("rest")
      Next
      s.AddXY(hours / 60, DatePart(DateInterval.Day, ChargableReportDate))
      hours = 0
      ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    Cursor.Current = Cursors.Default
    s.SeriesColor = Color.Blue
    bChart.AddSeries(s)
    bChart.Refresh()
  End Sub

  Private Sub HoursByProjectExport()
    BClass = New BriveNorData
    Dim mClientID As Guid
    Dim FilterStr As String
    Dim drv As DataRowView
    Dim pd As BriveNorData.ProjectDetails
    Dim searchstr, ExportData As String
    Dim Clientname, projectname As String
    Dim cd As BriveNorData.ClientDetails
    Dim mProjectID As Guid
    Dim dr As DataRowView
    Dim dv As DataView
    Dim total, hours, filterhours, alltotal As Integer
    ' Returns without writing a file while the placeholder is selected.
    If cmbProjects.Text = "<Select a project>" Then Exit Sub
    'Extract the client & project name
    Dim obj As String = cmbProjects.Text
    ' Same " / " split as cmbProjects_SelectedValueChanged.
    Clientname = Mid(obj, 1, InStr(obj, " / ") - 1)
    projectname = Mid(obj, Len(Clientname) + 4)
    'Get the Client / Project Details
    mClientID = BClass.GetClientID(Clientname)
    cd = BriveNorData.GetClientDetails(mClientID)
    mProjectID = BClass.GetProjectID(cd.ClientID, projectname)
    pd = BriveNorData.GetProjectDetails(mProjectID)
    FilterStr = "( parentid='" & pd.ProjectID.ToString & "' "
    dv = BriveNorData.DataManager.dsProjects.Tables("Tasks").DefaultView
    dv.RowFilter = "projectid='" & pd.ProjectID.ToString & "'"
    dv.Sort = "taskname"
    For Each drv In dv
      FilterStr = FilterStr & "or parentid='" & drv("taskid") & "' "
    Next
    FilterStr = FilterStr & ")"
    ExportData = "Export of data from BriveNor" & vbCrLf & "This report is the hours per day for project " & pd.ProjectName & " between " & dpStartDate.Value.ToShortDateString & " and " & dpEndDate.Value.ToShortDateString & vbCrLf & vbCrLf
    ExportData = ExportData & "Date" & vbTab & "% day" & vbTab & "Project Hours" & vbTab & "Day Total" & vbCrLf
    dv = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    dv.Sort = "starttime"
    Dim ChargableReportDate As Date = CDate(dpStartDate.Value.ToShortDateString)
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      ' Per day, the first filter sums the project's minutes into filterhours and total; the
      ' second sums all minutes into hours and alltotal.
      searchstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "' and " & FilterStr
      dv.RowFilter = searchstr
      For Each dr In dv
        filterhours = filterhours + dr("duration") - dr("rest")
        total = total + dr("duration") - dr("rest")
      Next
      searchstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
      dv.RowFilter = searchstr
      For Each dr In dv
        hours = hours + dr("duration") - dr("rest")
        alltotal = alltotal + dr("duration") - dr("rest")
      Next
      ExportData = ExportData & FormatDateTime(ChargableReportDate, DateFormat.ShortDate) & vbTab
      ' "% day" is the project's share of the day's work, and a day without work prints 0.00. For
      ' example, 120 project minutes out of 480 prints 25.00.
      ExportData = ExportData & FormatNumber(If(hours = 0, 0, filterhours / hours * 100), 2) & vbTab
      ExportData = ExportData & BriveNorData.FormatDuration(filterhours).FormatedDuration & vbTab
      ExportData = ExportData & BriveNorData.FormatDuration(hours).FormatedDuration & vbCrLf
      filterhours = 0
      hours = 0
      ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    ' The range average weighs by minutes (total over alltotal) and is guarded against zero the
    ' same way.
    ExportData = ExportData & "Totals" & vbTab & FormatNumber(If(alltotal = 0, 0, total / alltotal * 100), 2) & "% average" & vbTab
    ExportData = ExportData & BriveNorData.FormatDuration(total).FormatedDuration & vbTab
    ExportData = ExportData & BriveNorData.FormatDuration(alltotal).FormatedDuration & vbCrLf
    ExportData = ExportData & vbCrLf & vbCrLf & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved"
    WriteTextFile("HoursProjectExport", ExportData)
  End Sub

  Private Sub HoursByProjectHTML()
    BClass = New BriveNorData
    Dim mClientID As Guid
    Dim FilterStr As String
    Dim drv As DataRowView
    Dim pd As BriveNorData.ProjectDetails
    Dim searchstr, ExportData As String
    Dim Clientname, projectname As String
    Dim cd As BriveNorData.ClientDetails
    Dim mProjectID As Guid
    Dim dr As DataRowView
    Dim dv As DataView
    Dim total, hours, filterhours, alltotal As Integer
    If cmbProjects.Text = "<Select a project>" Then Exit Sub
    'Extract the client & project name
    Dim obj As String = cmbProjects.Text
    Clientname = Mid(obj, 1, InStr(obj, " / ") - 1)
    projectname = Mid(obj, Len(Clientname) + 4)
    'Get the Client / Project Details
    mClientID = BClass.GetClientID(Clientname)
    cd = BriveNorData.GetClientDetails(mClientID)
    mProjectID = BClass.GetProjectID(cd.ClientID, projectname)
    pd = BriveNorData.GetProjectDetails(mProjectID)
    FilterStr = "( parentid='" & pd.ProjectID.ToString & "' "
    dv = BriveNorData.DataManager.dsProjects.Tables("Tasks").DefaultView
    dv.RowFilter = "projectid='" & pd.ProjectID.ToString & "'"
    dv.Sort = "taskname"
    For Each drv In dv
      FilterStr = FilterStr & "or parentid='" & drv("taskid") & "' "
    Next
    FilterStr = FilterStr & ")"
    ' HTML form of HoursByProjectExport, with the same filters and sums.
    ExportData = InitHTMLReport() & "<table border=""0"" width=""800""><tr><td colspan=2>Hours per day for project " & pd.ProjectName & "</td></tr><tr><td width=50>Period</td><td> " & dpStartDate.Value.ToShortDateString & " to " & dpEndDate.Value.ToShortDateString & "</td></tr></table>" & vbCrLf
    ExportData = ExportData & "<table width=800><tr><td>Date</td><td>% day</td><td>Project Hours</td><td>Day Total</td></tr>" & vbCrLf
    dv = BriveNorData.DataManager.dsJobData.Tables("Jobs").DefaultView
    dv.Sort = "starttime"
    Dim ChargableReportDate As Date = CDate(dpStartDate.Value.ToShortDateString)
    Do While ChargableReportDate < DateAdd(DateInterval.Day, 1, dpEndDate.Value)
      searchstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "' and " & FilterStr
      dv.RowFilter = searchstr
      For Each dr In dv
        filterhours = filterhours + dr("duration") - dr("rest")
        total = total + dr("duration") - dr("rest")
      Next
      searchstr = "starttime >= '" & BriveNorData.toSQLDate(ChargableReportDate) & "' and endtime < '" & BriveNorData.toSQLDate(DateAdd(DateInterval.Day, 1, ChargableReportDate)) & "'"
      dv.RowFilter = searchstr
      For Each dr In dv
        hours = hours + dr("duration") - dr("rest")
        alltotal = alltotal + dr("duration") - dr("rest")
      Next
      ExportData = ExportData & "<tr><td>" & FormatDateTime(ChargableReportDate, DateFormat.ShortDate) & "</td><td>"
      ' Same zero guard and two-decimal share as the text export.
      ExportData = ExportData & FormatNumber(If(hours = 0, 0, filterhours / hours * 100), 2) & "</td><td>"
      ExportData = ExportData & BriveNorData.FormatDuration(filterhours).FormatedDuration & "</td><td>"
      ExportData = ExportData & BriveNorData.FormatDuration(hours).FormatedDuration & "</td></tr>" & vbCrLf
      filterhours = 0
      hours = 0
      ChargableReportDate = DateAdd(DateInterval.Day, 1, ChargableReportDate)
    Loop
    ExportData = ExportData & "<tr><th>Totals</th><td>" & FormatNumber(If(alltotal = 0, 0, total / alltotal * 100), 2) & "% average</td><td>"
    ExportData = ExportData & BriveNorData.FormatDuration(total).FormatedDuration & "</td><td>"
    ExportData = ExportData & BriveNorData.FormatDuration(alltotal).FormatedDuration & "</td></tr></table>" & vbCrLf
    ExportData = ExportData & "<table border=""0"" width=""800""><tr><td colspan=""2"" valign=""center"" style=""color:silver"">" & "BriveNor © 2003-2005 LormeVan Limited, all rights reserved" & "</td></tr></table>"
    ExportData = ExportData & FinalizeHTMLReport()
    WriteHTMLFile("HoursProjectExport", ExportData)
  End Sub

    ''' <summary>
    ''' Reads an optional header from \My Documents\BriveNorHTMLHeader.htm. Without the file, the
    ''' HTML export starts directly with the report table.
    ''' </summary>
    Private Function InitHTMLReport() As String
        Dim filename, ExportData As String
        Dim tr As System.IO.TextReader
        filename = "\My Documents\BriveNorHTMLHeader.htm"
        ExportData = ""
        ' When present, the whole file is read as text and put unchanged at the start of the HTML
        ' export.
        If System.IO.File.Exists(filename) = True Then
            tr = System.IO.File.OpenText(filename)
            ExportData = tr.ReadToEnd
            tr.Close()
        End If
        InitHTMLReport = ExportData
    End Function

    ''' <summary>
    ''' Reads an optional footer from BriveNorHTMLFooter.htm, returning an empty string when the file
    ''' is absent.
    ''' </summary>
    Private Function FinalizeHTMLReport() As String
        Dim filename, ExportData As String
        Dim tr As System.IO.TextReader
        filename = "\My Documents\BriveNorHTMLFooter.htm"
        ExportData = ""
        ' Looked up in the same \My Documents folder as the header file and the save dialogs. Its
        ' text is appended unchanged after the report tables.
        If System.IO.File.Exists(filename) = True Then
            tr = System.IO.File.OpenText(filename)
            ExportData = tr.ReadToEnd
            tr.Close()
        End If
        FinalizeHTMLReport = ExportData
    End Function
End Class
