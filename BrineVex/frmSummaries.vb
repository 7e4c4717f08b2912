' Shows every job recorded on the date picked in the date picker, for clients whose archived flag
' is 0, as one list row each with the client, project and task names, times, pause and net
' duration, plus a total. The load event, date changes and the closing of the job details window
' all rebuild the view through BuildAgendaView. BuildAgendaView collects jobs, fills a
' "ReportView" table in DS and passes its sorted view to BuildJobList, which redraws the list.
' Column clicks re-sort that same table and call BuildJobList again, and the properties menu opens
' the focused job by the JobID held in its last column.
Imports BriveNor.BriveNorData
Public Class frmSummaries

    Public Sub New()
        MyBase.New()

        Dim UseContext As Boolean = False
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The font size comes from DataManager.Settings, so these four controls follow that
        ' setting while the other controls keep their designer fonts.
        Dim fntControls As New Font("Tahoma", DataManager.Settings.MainFontSize, FontStyle.Regular)
        '-- Set the font name and size as per the options in the options 
        '-- dialog
        Me.cmdAgendaNext.Font = fntControls
        Me.cmdAgendaPrev.Font = fntControls
        Me.lstJobs.Font = fntControls
        Me.lblHelp.Font = fntControls
        'Add any initialization after the MyBase.New() call
        If UseContext = True Then '-- We actually don't ever want to get to this bit here, but I 
            '-- wanted to have the option just in case later on.
            Me.BuildAgendaView()
        End If
        '-- Get the associated icons
        With Me.ImageList1
            .Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.client16.ico"), 16, 16))
            .Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.project16.ico"), 16, 16))
            .Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.task16.ico"), 16, 16))
            .Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.job16.ico"), 16, 16))
            .Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.selected16.ico"), 16, 16))
            .Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.jobpaused.ico"), 16, 16))
            .Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.jobrun.ico"), 16, 16))
            .Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.runningchild16.ico"), 16, 16))
        End With
        Cursor.Current = Cursors.Default
    End Sub

    Dim smFont As Font = New Font("Tahoma", 7, FontStyle.Regular)
    ''' <summary>
    ''' Taken from frmMain.BClass when the form is built and read again at the start of every
    ''' BuildAgendaView; mnuProperties_Click uses it to load a job.
    ''' </summary>
    Public bClass As BriveNor.BriveNorData = frmMain.BClass

    ''' <summary>
    ''' Declared WithEvents so that frmJobDetails_Closed runs when the details window closes.
    ''' </summary>
    Private WithEvents frmJobDetails As frmJobDetails

    Private Sub frmSummaries_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim btnWidth As Integer = 50
        ' Prev, the date picker and Next take 50 + 2 + 65 + 2 + 50 = 169 pixels, so starting 85
        ' left of the middle centres the group; at a width of 240 Prev starts at 35 and Next ends
        ' at 204.
        Me.cmdAgendaPrev.Bounds = New System.Drawing.Rectangle((Me.Width / 2) - 85, 2, btnWidth, 20)
        Me.dpAgendaDate.Bounds = New System.Drawing.Rectangle(Me.cmdAgendaPrev.Right + 2, Me.cmdAgendaPrev.Top, 65, 20)
        Me.cmdAgendaNext.Bounds = New System.Drawing.Rectangle(Me.dpAgendaDate.Right + 2, 2, btnWidth, 20)
        ' The list starts at 24, below the 20-pixel buttons, and leaves 84 pixels of the height
        ' for the total and help labels and the borders.
        Me.lstJobs.Bounds = New System.Drawing.Rectangle(4, Me.cmdAgendaPrev.Bottom + 2, Me.Width - 8, Me.Height - 84)
        Me.lblTotal.Bounds = New System.Drawing.Rectangle(4, Me.lstJobs.Bottom + 2, Me.Width - 8, 20)
        Me.lblHelp.Bounds = New System.Drawing.Rectangle(4, Me.lblTotal.Bottom + 2, Me.Width - 8, 30)
    End Sub

    Private Sub BuildAgendaView()
        Dim strTemp As String


        Cursor.Current = Cursors.WaitCursor
        Dim ClientID As Guid
        Dim ProjectID As Guid
        Dim TaskID As Guid
        ' aryFields and aryFieldCodes are read in step by index: aryFields gives each column name
        ' and aryFieldCodes says how to fill it. "starttime" appears twice, once for Date and once
        ' for Start.
        Dim aryFields() As Object = {"Client", "Project", "Task", "Job Description", "Date", "Duration", "Start", "End", "Pause", "JobID"}
        Dim aryFieldCodes() As Object = {"clientname", "projname", "taskname", "comment", "starttime", "duration-resttime", "starttime", "endtime", "resttime", "jobid"}


        Dim i As Integer

        Dim drTemp As DataRow
        Dim JobList As Collection = New Collection
        Dim JobDetail As JobDetails

        bClass = frmMain.BClass
        ' Each client with archived=0 is asked for its jobs from the picked date to one day later.
        ' The JobID string is the Collection key, so a job returned twice would make Add raise an
        ' error.
        For Each drTemp In DataManager.dsProjects.Tables("Clients").Select("archived=0")
            strTemp = drTemp("clientid")
            For Each JobDetail In bClass.GetJobList(ObjectType.Client, New Guid(strTemp), dpAgendaDate.Value, DateAdd(DateInterval.Day, 1, dpAgendaDate.Value), True, False)
                JobList.Add(JobDetail, JobDetail.JobID.ToString(), Nothing, Nothing)
            Next
        Next

        ' The early branch clears the list's columns with its rows, so no header is left to sort
        ' the last table built.
        If JobList.Count = 0 Then
            Cursor.Current = Cursors.Default
            ' Clear removes the columns as well as the items, so the list stays empty until a
            ' later build finds jobs.
            Me.lstJobs.Clear()
            Me.lblTotal.Text = "No time recorded on " & FormatDateTime(dpAgendaDate.Value, DateFormat.LongDate)

        Else
            ' A fresh DataSet is made on every build that has jobs, and lstJobs_ColumnClick sorts
            ' whichever table is in DS at that moment.
            DS = New DataSet
            Dim ajobid As JobDetails
            With DS
                If .Tables.Count <> 0 Then
                    .Tables.Remove("ReportView")
                End If
                Dim dtDailySummary As DataTable = .Tables.Add("ReportView")
                Dim fieldname As String
                Dim fieldtype As String

                For i = 0 To UBound(aryFields)
                    fieldname = aryFields(i)
                    fieldtype = ""
                    Select Case fieldname

                        ' Only Date is typed as DateTime, so its short-date text is stored as a
                        ' date. Every other column holds strings, so sorting on them compares
                        ' text.
                        Case "Date"
                            fieldtype = "System.DateTime"
                    End Select
                    If fieldtype <> "" Then
                        dtDailySummary.Columns.Add(fieldname, System.Type.GetType(fieldtype))
                    Else
                        dtDailySummary.Columns.Add(fieldname)
                    End If

                Next

                For Each ajobid In JobList
                    Dim aryAddField(aryFields.Length - 1) As Object
                    Dim strAddData As String
                    Dim tmpclientname As String = ""
                    Dim tmpprojname As String = ""
                    Dim tmptaskname As String = ""
                    Dim dr() As DataRow
                    Dim drt1() As DataRow
                    ' The IDs are cleared for each job, and the name variables start empty, so a
                    ' lookup that does not find exactly one row leaves that name blank.
                    ClientID = Nothing
                    ProjectID = Nothing
                    TaskID = Nothing
                    For i = 0 To UBound(aryFieldCodes)
                        Select Case aryFieldCodes(i)
                            Case "clientname", "projname", "taskname"
                                ' For a task parent the chain is task, then project, then client.
                                ' The tmptaskname check lets the three name columns share a single
                                ' lookup. Project and client parents are looked up again for each
                                ' of the three name columns.
                                If ajobid.ParentType = ObjectType.Task Then
                                    If tmptaskname = "" Then
                                        dr = DataManager.dsProjects.Tables("tasks").Select("taskid='" & ajobid.ParentID.ToString & "'")
                                        If dr.Length = 1 Then
                                            strTemp = dr(0).Item("TaskID")
                                            TaskID = New Guid(strTemp)
                                            tmptaskname = dr(0).Item("taskname")
                                            strTemp = dr(0).Item("Projectid") '--This is in the Task
                                            ProjectID = New Guid(strTemp)
                                            drt1 = DataManager.dsProjects.Tables("Projects").Select("projectID='" & ProjectID.ToString & "'")
                                            If drt1.Length = 1 Then
                                                tmpprojname = drt1(0).Item("ProjectName")
                                                strTemp = drt1(0).Item("ClientID") '--This is in the project
                                                ClientID = New Guid(strTemp)
                                                drt1 = DataManager.dsProjects.Tables("Clients").Select("ClientID='" & ClientID.ToString & "'")
                                                If drt1.Length = 1 Then
                                                    tmpclientname = drt1(0).Item("ClientName")
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If ajobid.ParentType = ObjectType.Project Then
                                    drt1 = DataManager.dsProjects.Tables("Projects").Select("projectid='" & ajobid.ParentID.ToString & "'")
                                    ProjectID = ajobid.ParentID
                                    If drt1.Length = 1 Then
                                        tmpprojname = drt1(0).Item("ProjectName")
                                        strTemp = drt1(0).Item("ClientID") '--This is in the project
                                        ClientID = New Guid(strTemp)
                                        drt1 = DataManager.dsProjects.Tables("Clients").Select("ClientID='" & ClientID.ToString & "'")
                                        If drt1.Length = 1 Then
                                            tmpclientname = drt1(0).Item("ClientName")
                                        End If
                                    End If
                                End If
                                If ajobid.ParentType = ObjectType.Client Then
                                    drt1 = DataManager.dsProjects.Tables("Clients").Select("ClientID='" & ajobid.ParentID.ToString & "'")
                                    ClientID = ajobid.ParentID
                                    If drt1.Length = 1 Then
                                        tmpclientname = drt1(0).Item("ClientName")
                                    End If
                                End If
                                '------------------------------------------------
                                If aryFieldCodes(i) = "clientname" Then
                                    strAddData = tmpclientname
                                End If
                                If aryFieldCodes(i) = "projname" Then
                                    strAddData = tmpprojname
                                End If
                                If aryFieldCodes(i) = "taskname" Then
                                    strAddData = tmptaskname
                                End If
                            Case "comment"
                                strAddData = ajobid.Description
                            Case "starttime"
                                If aryFields(i) = "Start" Then
                                    strAddData = FormatDateTime(ajobid.StartTime, DateFormat.ShortTime)
                                Else
                                    strAddData = FormatDateTime(ajobid.StartTime, DateFormat.ShortDate)
                                End If
                            Case "duration-resttime"
                                ' This stores the raw difference as text; for example a Duration
                                ' of 5400 with a Rest of 600 gives "4800". BuildJobList turns it
                                ' back into a number for the total and formats it only when it
                                ' displays it.
                                strAddData = ajobid.Duration - ajobid.Rest
                            Case "endtime"
                                strAddData = FormatDateTime(ajobid.EndTime, DateFormat.ShortTime)
                            Case "resttime"
                                Dim tf As TimeFormat
                                ' Unlike Duration, Pause is stored already formatted, so sorting
                                ' on it compares the formatted text.
                                tf = FormatDuration((ajobid.Rest))
                                strAddData = tf.FormatedDuration
                            Case "jobid"
                                strAddData = ajobid.JobID.ToString
                        End Select
                        aryAddField(i) = strAddData
                    Next i
                    dtDailySummary.Rows.Add(aryAddField)

                Next ajobid
                ' The sort string here is what lstJobs_ColumnClick compares against. The first
                ' click on Date therefore switches straight to descending.
                dtDailySummary.DefaultView.Sort = "Date"
                BuildJobList(dtDailySummary.DefaultView)
            End With
            Cursor.Current = Cursors.Default
        End If
    End Sub
    Private Sub BuildJobList(ByVal dv As DataView)
        'Set the columns of the list on demand.
        Dim totalduration As Integer = 0
        lstJobs.Clear()
        ' Columns are rebuilt from the table on each call. JobID gets a width of 1 so it is almost
        ' hidden while still being sub-item 9, which mnuProperties_Click reads.
        For Each clm As DataColumn In dv.Table.Columns
            Dim hd As ColumnHeader = New ColumnHeader
            hd.Text = clm.ColumnName
            If hd.Text = "JobID" Then
                hd.Width = 1
            Else
                hd.Width = 50
            End If
            lstJobs.Columns.Add(hd)
        Next
        For Each drtask As DataRowView In dv
            Dim lvit(dv.Table.Columns.Count - 1) As String
            For i2 As Integer = 0 To dv.Table.Columns.Count - 1
                If dv.Table.Columns(i2).ColumnName = "Duration" Then
                    ' The running total adds the raw numbers from the table, so the total is exact
                    ' and only formatted once at the end.
                    totalduration = totalduration + drtask.Row(i2)
                    lvit(i2) = FormatDuration(CInt(drtask.Row(i2))).FormatedDuration
                Else
                    lvit(i2) = drtask.Row(i2)
                End If

            Next
            Dim lvitem As ListViewItem = New ListViewItem(lvit)
            ' Index 3 is the job icon because of the order in which the constructor filled
            ' ImageList1.
            lvitem.ImageIndex = 3
            lstJobs.Items.Add(lvitem)
        Next
        Dim tfReportTotal As TimeFormat = FormatDuration(totalduration)
        ' FormatString comes from the same TimeFormat as the formatted total and follows that
        ' number in the label.
        Me.lblTotal.Text = tfReportTotal.FormatedDuration & " " & tfReportTotal.FormatString & " total for " & FormatDateTime(dpAgendaDate.Value, DateFormat.LongDate)
    End Sub

    Private Sub mnuProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProperties.Click
        ' Without a focused row there is no JobID to read, so nothing opens.
        If Me.lstJobs.FocusedItem Is Nothing Then
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        Me.frmJobDetails = New frmJobDetails
        Dim strTemp As String
        Me.lstJobs.FocusedItem.Selected = True
        ' Sub-item 9 is JobID because it is the tenth entry of aryFields.
        strTemp = Me.lstJobs.FocusedItem.SubItems(9).Text
        Me.frmJobDetails.jobDetails = Me.bClass.GetJobDetails(New Guid(strTemp))
        Me.frmJobDetails.PopulateForm()
        Me.frmJobDetails.Show()
        ' This form stays hidden until frmJobDetails_Closed rebuilds the view and shows it again,
        ' so any edits made in the details window appear in the list.
        Me.Hide()
    End Sub

    Private Sub cmdAgendaNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAgendaNext.Click
        ' Setting Value raises dpAgendaDate_ValueChanged, which rebuilds the view, so the buttons
        ' do not call BuildAgendaView themselves.
        Me.dpAgendaDate.Value = DateAdd(DateInterval.Day, 1, Me.dpAgendaDate.Value)
    End Sub

    Private Sub cmdAgendaPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAgendaPrev.Click
        Me.dpAgendaDate.Value = DateAdd(DateInterval.Day, -1, Me.dpAgendaDate.Value)
    End Sub

    Private Sub frmJobDetails_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmJobDetails.Closed
        Me.BuildAgendaView()
        Me.Show()
    End Sub

    Private Sub dpAgendaDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dpAgendaDate.ValueChanged
        Me.BuildAgendaView()
    End Sub

    Private Sub frmSummaries_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BuildAgendaView()
    End Sub
    ''' <summary>
    ''' Replaced on each build that finds jobs. On an empty day it still holds the previous day's
    ''' table.
    ''' </summary>
    Private DS As DataSet = New DataSet
    Private Sub lstJobs_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstJobs.ColumnClick
        ' The sort toggles per column. A first click on Client sorts "Client". A second click
        ' sorts "Client DESC". A third click no longer matches "Client" and goes back to
        ' ascending. Caption is the column name, since the columns are created without a caption.
        If DS.Tables("ReportView").DefaultView.Sort = DS.Tables("ReportView").Columns(e.Column).Caption Then
            DS.Tables("ReportView").DefaultView.Sort = DS.Tables("ReportView").Columns(e.Column).Caption & " DESC"
        Else
            DS.Tables("ReportView").DefaultView.Sort = DS.Tables("ReportView").Columns(e.Column).Caption
        End If
        BuildJobList(DS.Tables("ReportView").DefaultView)
    End Sub


End Class
