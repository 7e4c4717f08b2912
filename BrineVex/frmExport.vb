' Builds a job report for a date range, narrowed by client, project or task, shows it in a
' sortable list view, and writes it to a CSV file. Choosing a client fills the project list and
' choosing a project fills the task list, so each lower filter depends on the one above it.
' Clicking Get Jobs fetches jobs through bClass, resolves each job's client, project and task
' names from DataManager.dsProjects, and stores the rows in the "ReportView" table in ds. The list
' is always rebuilt from that table's DefaultView, so sorting and export both follow the view's
' current order. bClass must be assigned by the caller before any button or selection is used.
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.IO
Imports System.Data.Common
Imports BriveNor.BriveNorData
Public Class frmExport

    ''' <summary>
    ''' Set from outside after construction; every ID lookup and job query in this form goes through
    ''' it.
    ''' </summary>
    Public bClass As BriveNor.BriveNorData

    ''' <summary>
    ''' Holds only the "ReportView" table, which Get Jobs rebuilds and column clicks re-sort.
    ''' </summary>
    Private ds As New DataSet

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        lsvJobReport.Font = New Font("Tahoma", 8, FontStyle.Regular)

        ' Reads DataManager.dsProjects here, so the project data must be loaded before the form is
        ' constructed.
        populateClientDropDown()

        ' The order of these additions fixes the image indices: 0 client, 1 project, 2 task, 3
        ' job, and so on up to 7. Rows use index 3, the job icon.
        ImageList1.Images.Add(New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.client16.ico"), 16, 16))
        ImageList1.Images.Add(New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.project16.ico"), 16, 16))
        ImageList1.Images.Add(New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.task16.ico"), 16, 16))
        ImageList1.Images.Add(New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.job16.ico"), 16, 16))
        ImageList1.Images.Add(New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.selected16.ico"), 16, 16))
        ImageList1.Images.Add(New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.jobpaused.ico"), 16, 16))
        ImageList1.Images.Add(New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.jobrun.ico"), 16, 16))
        ImageList1.Images.Add(New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.runningchild16.ico"), 16, 16))
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' The window filled the device's screen; here its client area stands for the screen's working
    ''' area. When that is wider than it is tall, the list fills the height left after 92
    ''' pixels at the top and 33 at the bottom. The buttons and total move to the right of the end
    ''' date picker. Otherwise the list is a fixed 120 pixels high, with the buttons below it at y
    ''' 216.
    ''' </summary>
    Private Sub SetOrientation(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'Make the list view show quite a big more information.
        If ClientRectangle.Width > ClientRectangle.Height Then

            Me.lblDateRange.Bounds = New Rectangle(4, 4, 64, 16)
            Me.m_StartPicker.Bounds = New Rectangle(71, 4, 70, 18)
            Me.m_EndPicker.Bounds = New Rectangle(167, 4, 70, 18)
            Me.lblclientdropdown.Bounds = New Rectangle(4, 28, 64, 16)
            Me.cmbClientList.Bounds = New Rectangle(71, 24, 166, 20)
            Me.lblProjectDropdown.Bounds = New Rectangle(4, 48, 64, 16)
            Me.cmbProjectList.Bounds = New Rectangle(71, 46, 166, 20)
            Me.lblTaskDropDown.Bounds = New Rectangle(4, 68, 64, 16)
            Me.cmbTaskList.Bounds = New Rectangle(71, 68, 166, 20)

            Me.lsvJobReport.Bounds = New Rectangle(4, 92, ClientRectangle.Width - 8, ClientRectangle.Height - 125)
            Me.cmdGetJobs.Bounds = New Rectangle(Me.m_EndPicker.Right + 2, Me.m_EndPicker.Top, 60, 20)
            Me.cmdExport.Bounds = New Rectangle(Me.m_EndPicker.Right + 2, Me.cmdGetJobs.Bottom + 2, 60, 20)

            Me.lblTotalDuration.Bounds = New Rectangle(Me.m_EndPicker.Right + 2, Me.cmdExport.Bottom + 2, 60, 16)
            Me.lblTotalDuration.TextAlign = ContentAlignment.TopCenter
        Else
            Me.lblDateRange.Bounds = New Rectangle(4, 4, 64, 16)
            Me.m_StartPicker.Bounds = New Rectangle(71, 4, 70, 18)
            Me.m_EndPicker.Bounds = New Rectangle(167, 4, 70, 18)
            Me.lblclientdropdown.Bounds = New Rectangle(4, 28, 64, 16)
            Me.cmbClientList.Bounds = New Rectangle(71, 24, 166, 20)
            Me.lblProjectDropdown.Bounds = New Rectangle(4, 48, 64, 16)
            Me.cmbProjectList.Bounds = New Rectangle(71, 46, 166, 20)
            Me.lblTaskDropDown.Bounds = New Rectangle(4, 68, 64, 16)
            Me.cmbTaskList.Bounds = New Rectangle(71, 68, 166, 20)

            Me.lsvJobReport.Bounds = New Rectangle(4, 92, ClientRectangle.Width - 8, 120)
            Me.cmdGetJobs.Bounds = New Rectangle(4, 216, 60, 20)
            Me.cmdExport.Bounds = New Rectangle(67, 216, 60, 20)

            Me.lblTotalDuration.Bounds = New Rectangle(191, 216, 40, 16)
            Me.lblTotalDuration.TextAlign = ContentAlignment.TopLeft
        End If
    End Sub

    Private Sub cmdGetJobs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGetJobs.Click
        Cursor.Current = Cursors.WaitCursor

        Dim TempString As String

        ' The two arrays run in parallel: entry i of VisibleColumns is the heading for field i of
        ' fieldList. "starttime" appears twice, and its column heading decides whether it shows as
        ' a date or a time.
        Dim VisibleColumns() As Object = New Object() {"Client", "Project", "Task", "Job Description", "Date", "Duration", "Start", "End", "Pause"}
        Dim fieldList() As Object = New Object() {"clientname", "projname", "taskname", "comment", "starttime", "duration-resttime", "starttime", "endtime", "resttime"}

        For i As Integer = 0 To UBound(fieldList)
            TempString = TempString & fieldList(i) & ","
        Next
        TempString = Mid(TempString, 1, Len(TempString) - 1)


        Dim resultset As New Collection

        ' The most specific filter wins. A task needs its project and client names too, a project
        ' needs its client, and with no client chosen every non-archived client is queried.
        If cmbTaskList.Text <> "" Then
            ' The end passed to GetJobList is the day after the end picker's value, not the picked
            ' date itself.
            resultset = bClass.GetJobList(ObjectType.Task, bClass.GetTaskID(cmbClientList.Text, cmbProjectList.Text, cmbTaskList.Text), Me.m_StartPicker.Value, DateAdd(DateInterval.Day, 1, Me.m_EndPicker.Value), True, False)
        ElseIf cmbProjectList.Text <> "" Then
            resultset = bClass.GetJobList(ObjectType.Project, bClass.GetProjectID(bClass.GetClientID(cmbClientList.Text), cmbProjectList.Text), Me.m_StartPicker.Value, DateAdd(DateInterval.Day, 1, Me.m_EndPicker.Value), True, False)
        ElseIf cmbClientList.Text <> "" Then
            resultset = bClass.GetJobList(ObjectType.Client, bClass.GetClientID(cmbClientList.Text), Me.m_StartPicker.Value, DateAdd(DateInterval.Day, 1, Me.m_EndPicker.Value), True, False)
        Else
            Dim rwList As DataRow()
            Dim rw As DataRow
            Dim ClientID As String

            ' Only clients with archived=0 are included, the same set the client drop-down shows.
            rwList = DataManager.dsProjects.Tables("Clients").Select("archived=0")

            For Each rw In rwList
                ClientID = rw("clientid")
                For Each j As JobDetails In bClass.GetJobList(ObjectType.Client, New System.Guid(ClientID), Me.m_StartPicker.Value, DateAdd(DateInterval.Day, 1, Me.m_EndPicker.Value), True, False)
                    ' Jobs from all clients are merged under their JobID as key, so keys must be
                    ' unique across clients; Collection.Add throws on a repeated key.
                    resultset.Add(j, j.JobID.ToString)
                Next
            Next
        End If

        ' Drops the previous run's table so that Add below does not collide with the existing
        ' "ReportView" name.
        If ds.Tables.Count <> 0 Then ds.Tables.Remove("ReportView")

        Dim dt As DataTable = ds.Tables.Add("ReportView")

        ' Clear removes the columns as well as the items, so the headers are rebuilt on every run.
        Me.lsvJobReport.Clear()

        For i As Integer = 0 To UBound(VisibleColumns)
            Dim c As ColumnHeader = New ColumnHeader
            c.Text = VisibleColumns(i)
            c.Width = 40
            Me.lsvJobReport.Columns.Add(c)

            Dim Fieldname As String = VisibleColumns(i)

            ' Only "Date" is typed as DateTime, so it sorts by date while every other column,
            ' Duration included, sorts as text.
            Select Case Fieldname
                Case "Date"
                    dt.Columns.Add(Fieldname, System.Type.GetType("System.DateTime"))
                Case Else
                    dt.Columns.Add(Fieldname)
            End Select
        Next

        Dim rows() As Object
        Dim item As ListViewItem
        Dim sClient As String
        Dim sProject As String
        Dim sTask As String
        Dim fieldlookup As Object

        Dim lClientID As Guid
        Dim lProjectID As Guid
        Dim lTaskID As Guid

        Dim Job As JobDetails
        Dim rowList() As DataRow
        Dim Value As String
        Dim TotalTime As Integer
        Dim iDuration As TimeFormat

        ' Each job yields one value per entry of fieldList, collected in rows for the DataTable;
        ' the list view is filled later from the sorted view.
        For Each Job In resultset

            item = New ListViewItem
            ReDim rows(VisibleColumns.Length - 1)

            ' Cleared per job so that a name found for one job never carries over to the next.
            sClient = ""
            sProject = ""
            sTask = ""
            lClientID = Nothing
            lProjectID = Nothing
            lTaskID = Nothing

            item.ImageIndex = 3

            For i As Integer = 0 To UBound(fieldList)
                fieldlookup = fieldList(i)
                If fieldlookup = "clientname" OrElse fieldlookup = "projname" OrElse fieldlookup = "taskname" Then
                    ' A task parent is walked up from task to project to client, and each step
                    ' runs only if exactly one row matched. The sTask guard stops the lookup from
                    ' repeating for the second and third name fields once the task is found.
                    If Job.ParentType = ObjectType.Task AndAlso sTask = "" Then
                        rowList = DataManager.dsProjects.Tables("tasks").Select("taskid='" & Job.ParentID.ToString() & "'")
                        If rowList.Length() = 1 Then
                            Value = rowList(0)("TaskID")
                            lTaskID = New Guid(Value)
                            sTask = rowList(0)("taskname")
                            Value = rowList(0)("Projectid")
                            lProjectID = New Guid(Value)
                            rowList = DataManager.dsProjects.Tables("Projects").Select("projectID='" & lProjectID.ToString & "'")
                            If rowList.Length = 1 Then
                                sProject = rowList(0)("ProjectName")
                                Value = rowList(0)("ClientID")
                                lClientID = New Guid(Value)
                                rowList = DataManager.dsProjects.Tables("Clients").Select("ClientID='" & lClientID.ToString & "'")
                                If rowList.Length = 1 Then sClient = rowList(0)("ClientName")
                            End If
                        End If
                    End If
                    ' A project parent leaves sTask empty. Its lookup runs again for each of the
                    ' three name fields because it has no guard.
                    If Job.ParentType = ObjectType.Project Then
                        rowList = DataManager.dsProjects.Tables("Projects").Select("projectid='" & Job.ParentID.ToString() & "'")
                        lProjectID = Job.ParentID
                        If rowList.Length() = 1 Then
                            sProject = rowList(0)("ProjectName")
                            Value = rowList(0)("ClientID")
                            lClientID = New Guid(Value)
                            rowList = DataManager.dsProjects.Tables("Clients").Select("ClientID='" & lClientID.ToString & "'")
                            If rowList.Length = 1 Then sClient = rowList(0)("ClientName")
                        End If
                    End If
                    ' A client parent fills only sClient, so the Project and Task columns stay
                    ' blank.
                    If Job.ParentType = ObjectType.Client Then
                        rowList = DataManager.dsProjects.Tables("Clients").Select("ClientID='" & Job.ParentID.ToString() & "'")
                        lClientID = Job.ParentID
                        If rowList.Length = 1 Then sClient = rowList(0)("ClientName")
                    End If
                    If fieldList(i) = "clientname" Then
                        TempString = sClient
                    End If
                    If fieldList(i) = "projname" Then
                        TempString = sProject
                    End If
                    If fieldList(i) = "taskname" Then
                        TempString = sTask
                    End If
                Else
                    If fieldlookup = "comment" Then
                        TempString = Job.Description
                    ElseIf fieldlookup = "starttime" Then
                        ' The first "starttime" sits under the Date column and gets the short
                        ' date; the second sits under Start and gets the short time.
                        If VisibleColumns(i) = "Start" Then
                            TempString = FormatDateTime(Job.StartTime, DateFormat.ShortTime)
                        Else
                            TempString = FormatDateTime(Job.StartTime, DateFormat.ShortDate)
                        End If
                    ElseIf fieldlookup = "duration-resttime" Then
                        ' Worked time is duration minus rest. For example, Duration 90 and Rest 15
                        ' add 75 to TotalTime and show 75 formatted, in the same units.
                        TotalTime = TotalTime + Job.Duration - Job.Rest
                        iDuration = FormatDuration(Job.Duration - Job.Rest)
                        TempString = iDuration.FormatedDuration
                    ElseIf fieldlookup = "endtime" Then
                        TempString = FormatDateTime(Job.EndTime, DateFormat.ShortTime)
                    ElseIf fieldlookup = "resttime" Then
                        ' Pause shows the rest time alone, formatted the same way as Duration.
                        iDuration = FormatDuration(Job.Rest)
                        TempString = iDuration.FormatedDuration
                    End If
                End If
                rows(i) = TempString
                If i = 0 Then
                    item.Text = TempString
                Else
                    item.SubItems.Add(TempString)
                End If
            Next
            ' The Date column converts the short-date string back to a DateTime as the row is
            ' added.
            dt.Rows.Add(rows)
        Next

        ' Sorts by date ascending first. A later click on the Date header will then switch it to
        ' descending.
        dt.DefaultView.Sort = "Date"
        Me.BuildReportList(dt.DefaultView)

        ' When the total is zero or below, as with no jobs, the label is hidden instead of showing
        ' a zero.
        If TotalTime > 0 Then
            Me.lblTotalDuration.Visible = True
            Dim tDuration As TimeFormat = FormatDuration(TotalTime)
            Me.lblTotalDuration.Text = tDuration.FormatedDuration
        Else : Me.lblTotalDuration.Visible = False
        End If
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Rebuilds every list item from the view in its current sort order, converting each column
    ''' value to a string, including the DateTime in Date.
    ''' </summary>
    Private Sub BuildReportList(ByVal dv As DataView)

        Me.lsvJobReport.Items.Clear()
        Dim drj As DataRowView
        Dim itemLog As ListViewItem

        For Each drj In dv
            ' One string per table column. ListViewItem turns the first into the item's text and
            ' the rest into sub-items, matching the column headers added in order.
            Dim sTemp(dv.Table.Columns.Count - 1) As String
            Dim sPointer As Integer = 0

            For sPointer = 0 To dv.Table.Columns.Count - 1
                sTemp(sPointer) = drj.Row(sPointer)
            Next
            itemLog = New ListViewItem(sTemp)
            itemLog.ImageIndex = 3
            Me.lsvJobReport.Items.Add(itemLog)
        Next
    End Sub

    Private Overloads Sub lsvJobReport_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lsvJobReport.ColumnClick

        ' Clicking the column already sorted ascending switches it to descending. Any other click,
        ' including the same column while descending, sorts ascending. For example, "Date" becomes
        ' "Date DESC", then "Date" again. The caption equals the column name here because the
        ' columns were added without a separate caption.
        If ds.Tables("ReportView").DefaultView.Sort = ds.Tables("ReportView").Columns(e.Column).Caption Then
            ds.Tables("ReportView").DefaultView.Sort = ds.Tables("ReportView").Columns(e.Column).Caption & " DESC"
        Else
            ds.Tables("ReportView").DefaultView.Sort = ds.Tables("ReportView").Columns(e.Column).Caption
        End If

        BuildReportList(ds.Tables("ReportView").DefaultView)

    End Sub

    Private Sub populateClientDropDown()

        Me.cmbClientList.Items.Clear()

        ' The leading blank entry lets the user choose "no client", which makes Get Jobs query all
        ' clients.
        Me.cmbClientList.Items.Add("")

        Dim rwList As DataRow() = DataManager.dsProjects.Tables("Clients").Select("archived=0")
        Dim i As Integer
        For i = 0 To rwList.Length - 1
            Me.cmbClientList.Items.Add(rwList(i)("clientname"))
        Next

    End Sub

    ''' <summary>
    ''' With no client, the project filter is blanked and disabled. Otherwise it is cleared and
    ''' refilled from the client's non-archived projects; with none, its items stay empty.
    ''' </summary>
    Private Sub CheckClientProjectPopulation()
        If Me.cmbClientList.Text = "" Then
            Me.cmbProjectList.Text = ""
            Me.cmbProjectList.Enabled = False
        Else
            Dim ClientID As Guid = bClass.GetClientID(Me.cmbClientList.Text)
            Me.cmbProjectList.Text = ""
            Me.cmbProjectList.Enabled = True
            Me.cmbProjectList.Items.Clear()
            ' Same filter as populateProjectDropDown, used here only to test whether any projects
            ' exist.
            Dim rwList As DataRow() = DataManager.dsProjects.Tables("projects").Select("clientid='" & ClientID.ToString & "' and archived=0")
            If rwList.Length > 0 Then
                Call populateProjectDropDown(ClientID)
                Me.cmbProjectList.Enabled = True
            End If
        End If
    End Sub

    Private Sub cmbClientList_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbClientList.SelectedIndexChanged
        CheckClientProjectPopulation()
    End Sub

    ''' <summary>
    ''' The blank first entry lets the user clear the project filter and fall back to the whole
    ''' client.
    ''' </summary>
    Private Sub populateProjectDropDown(ByVal ClientID As Guid)
        Dim i As Integer
        Me.cmbProjectList.Items.Clear()
        Me.cmbProjectList.Items.Add("")
        Dim rwList As DataRow() = DataManager.dsProjects.Tables("projects").Select("clientid='" & ClientID.ToString & "' and archived=0")
        For i = 0 To rwList.Length - 1
            Me.cmbProjectList.Items.Add(rwList(i)("projectname"))
        Next
    End Sub

    Private Sub cmdExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        WriteCSVFile()
    End Sub

    ''' <summary>
    ''' With a profile name, a header block of profile lines and a blank line comes before the rows.
    ''' Export takes the items shown in the list view, so it matches the current sort and is empty
    ''' until Get Jobs has run.
    ''' </summary>
    Public Sub WriteCSVFile(Optional ByVal ProfileToUse As String = "")

        ' The default file name is toSQLDate(Now) with spaces, hyphens and colons removed.
        SaveFileDialog1.FileName = Replace(Replace(Replace(toSQLDate(Now), " ", ""), "-", ""), ":", "")
        SaveFileDialog1.Filter = "CSV Files|*.csv|All Files|*.*"

        Dim FileSaveLoc As String

        If SaveFileDialog1.ShowDialog() = DialogResult.Cancel Then
            Exit Sub
        Else
            FileSaveLoc = SaveFileDialog1.FileName
            Dim sw As New StreamWriter(FileSaveLoc)

            If ProfileToUse <> "" Then
                Dim iProfile As ProfileDetails = bClass.GetProfile(ProfileToUse)
                sw.WriteLine(iProfile.CompanyName)
                sw.WriteLine(iProfile.UserName)
                sw.WriteLine(iProfile.Address)
                sw.WriteLine(iProfile.City)
                ' An empty State is skipped so that no blank line appears inside the address
                ' block.
                If iProfile.State.Length > 0 Then sw.WriteLine(iProfile.State)
                sw.WriteLine(iProfile.Country)
                sw.WriteLine("")
            End If

            ' No heading row is written; each line holds one job's values in column order.
            For Each SubItem As ListViewItem In Me.lsvJobReport.Items
                sw.Write(CsvField(SubItem.Text))
                Dim cnt As Integer
                ' Index 0 is the item's Text, so sub-items start at 1 and run to one less than the
                ' column count.
                For cnt = 1 To Me.lsvJobReport.Columns.Count - 1
                    sw.Write("," & CsvField(SubItem.SubItems(cnt).Text))
                Next
                ' Each row ends with CR LF. A field holding a line break stays inside quotes
                ' through CsvField.
                sw.Write(vbCrLf)
            Next
            sw.Close()
        End If
    End Sub

    ''' <summary>
    ''' A value holding a comma, a quote or a line break is written in quotes, its quotes doubled.
    ''' </summary>
    Private Shared Function CsvField(ByVal Value As String) As String
        ' A value with none of these characters is returned as is. The value He said "hi" becomes
        ' "He said ""hi""", with the outer quotes added and the inner ones doubled.
        If Value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return Value
        Return """" & Value.Replace("""", """""") & """"
    End Function

    Private Sub cmbClientList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbClientList.SelectedIndexChanged
        CheckClientProjectPopulation()
    End Sub

    Private Sub cmbProjectList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbProjectList.SelectedIndexChanged
        CheckProjectTaskPopulation()
    End Sub

    ''' <summary>
    ''' The task filter is always reset and disabled first, then re-enabled only when both a client
    ''' and a project are chosen.
    ''' </summary>
    Private Sub CheckProjectTaskPopulation()

        Dim ClientID As Guid = System.Guid.Empty
        Dim ProjectID As Guid = System.Guid.Empty
        Me.cmbTaskList.Text = ""
        Me.cmbTaskList.Enabled = False

        If Me.cmbClientList.Text <> "" Then
            ClientID = bClass.GetClientID(Me.cmbClientList.Text)
            If Me.cmbProjectList.Text <> "" Then
                ProjectID = bClass.GetProjectID(ClientID, Me.cmbProjectList.Text)
                populateTaskDropDown(ProjectID)
                Me.cmbTaskList.Enabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' The blank first entry lets the user clear the task filter. Unlike clients and projects,
    ''' tasks are not filtered on an archived flag.
    ''' </summary>
    Private Sub populateTaskDropDown(ByVal ProjectID As Guid)
        Dim i As Integer

        Me.cmbTaskList.Items.Clear()
        Me.cmbTaskList.Items.Add("")
        Dim rwList As DataRow() = DataManager.dsProjects.Tables("Tasks").Select("projectid='" & ProjectID.ToString & "'")
        For i = 0 To rwList.Length - 1
            Me.cmbTaskList.Items.Add(rwList(i)("TaskName"))
        Next

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
