' Shows one project's child tasks and jobs with summary statistics, alongside editable project
' fields. Load calls BuildChildList, which selects the tasks and jobs for ProjectID from the
' shared BriveNorData tables. It fills the private ChildList table and the Info structure, then
' passes the sorted view to CreateChildListView and calls DisplayInfo. Column clicks re-sort that
' same table's default view and rebuild the list. ProjectID must be set before the form loads. Add
' copies the name into the form caption before closing, while Cancel first checks chkCancel.
Imports BriveNor

Public Class frmProjectProperties
    Inherits System.Windows.Forms.Form
    ' Purpose: Display information associated with a project
    '          Enable the editing of the projects properties
    '
    ' Events triggered: None
    '
    ' Parameters: None

    Public ProjectID As Guid
    ''' <summary>
    ''' Holds only the ChildList table, which each BuildChildList run rebuilds and which column
    ''' sorting reads again.
    ''' </summary>
    Private dsetData As New DataSet

    ' Information variables
    Private Info As ProjectInfo

    ''' <summary>
    ''' Totals from one BuildChildList run, read by DisplayInfo; the time fields are the values
    ''' FormatDuration returns.
    ''' </summary>
    Private Structure ProjectInfo
        Dim totalTime As BriveNorData.TimeFormat
        Dim DirectTime As BriveNorData.TimeFormat
        Dim SubChildTime As BriveNorData.TimeFormat
        Dim FirstDate As String
        Dim LastDate As String
        Dim TotalJobs As Long
        Dim DirectJobs As Long
        Dim SubChildJobs As Long
        Dim TotalTasks As Integer
    End Structure

    ''' <summary>
    ''' Captured in the constructor right after InitializeComponent, before the user can change
    ''' cmbChargable.
    ''' </summary>
    Public ChargableStatusOnStart As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.task16.ico"), 16, 16))
        ' The task icon added just above becomes image index 0 and this job icon index 1;
        ' CreateChildListView relies on that order, so swapping the two adds would swap the icons.
        ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.job16.ico"), 16, 16))

        Dim lblFont As Font
        ' The label font size comes from the shared settings rather than the designer.
        lblFont = New Font("Tahoma", BriveNorData.DataManager.Settings.MainFontSize, FontStyle.Regular)
        lblCaption.Font = lblFont

        Cursor.Current = Cursors.Default

        ' Store current status
        ChargableStatusOnStart = Me.cmbChargable.Text
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Me.Text = txtName.Text
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        chkCancel.Checked = True
        Me.Close()
    End Sub

    Private Sub frmProjectProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtName.Focus()
        Me.BuildChildList()
    End Sub

    Public Sub BuildChildList()

        Dim Tasks(), subJobs() As DataRow
        Dim strFirstDate As String = ""
        Dim strLastDate As String = ""
        Dim i, I2 As Integer
        Dim TotalDuration As Long
        Dim newRow() As String

        ' Info is reset because SubChildJobs is accumulated with +=, so a repeat call would
        ' otherwise add to the old count.
        Info = New ProjectInfo()

        Try
            ' On the first call there is no ChildList table and Remove throws; the exception is
            ' swallowed so every run starts from a fresh table.
            dsetData.Tables.Remove("ChildList")
        Catch ex As Exception

        End Try

        Dim childList As DataTable = dsetData.Tables.Add("ChildList")

        ' Columns
        childList.Columns.Add("ItemName")
        ' Columns added by name only are untyped strings, so sorting on Date is a text sort, and
        ' task rows with an empty date come first.
        childList.Columns.Add("Date")
        childList.Columns.Add("ItemID")
        childList.Columns.Add("Type")

        ' Add the data        
        ReDim newRow(childList.Columns.Count - 1)

        ' Tasks
        Tasks = BriveNorData.DataManager.dsProjects.Tables("tasks").Select("projectid='" & _
             ProjectID.ToString & "'")

        ' Each task adds a row with a blank date; its jobs are counted and folded into the time
        ' and date range but are not listed.
        For i = 0 To Tasks.Length - 1
            newRow(0) = Tasks(i).Item("taskname")
            newRow(1) = ""
            newRow(2) = Tasks(i).Item("taskid")
            newRow(3) = BriveNorData.ObjectType.Task
            childList.Rows.Add(newRow)

            ' find the child jobs
            subJobs = BriveNorData.DataManager.dsJobData.Tables("Jobs").Select("parentid='" & _
                  Tasks(i).Item("taskid") & "'")
            Me.Info.SubChildJobs += subJobs.Length

            For I2 = 0 To subJobs.Length - 1
                ' A zero running total marks that no job has been folded in yet, so that job seeds
                ' both the first and last date.
                If TotalDuration = 0 Then
                    ' First Time around
                    strFirstDate = subJobs(I2).Item("starttime")
                    strLastDate = strFirstDate
                Else
                    ' Okay, it has been here before, do our checks
                    If subJobs(I2).Item("starttime") < strFirstDate Then
                        strFirstDate = subJobs(I2).Item("starttime")
                    End If
                    If subJobs(I2).Item("starttime") > strLastDate Then
                        strLastDate = subJobs(I2).Item("starttime")
                    End If
                End If
                ' Net time is duration minus rest; for example, duration 90 and rest 15 add 75 to
                ' the total.
                TotalDuration = TotalDuration + subJobs(I2).Item("duration") - subJobs(I2).Item("rest")
            Next
        Next

        ' Get some time information
        Info.SubChildTime = BriveNorData.FormatDuration(TotalDuration)
        ' Snapshot of the task-level time, used to split out DirectTime later; for example, 120
        ' here plus 45 from direct jobs gives a total of 165 and a direct time of 45.
        Dim SubTotal As Long = TotalDuration

        Info.TotalTasks = Tasks.Length

        ' Jobs
        subJobs = BriveNorData.DataManager.dsJobData.Tables("Jobs").Select("parentid='" & Me.ProjectID.ToString & "'")
        ' Jobs parented directly by the project are listed with their start time and keep adding
        ' to the same running total and date range, so the range spans both levels.
        For i = 0 To subJobs.Length - 1
            newRow(0) = subJobs(i).Item("description")
            newRow(1) = subJobs(i).Item("starttime")
            newRow(2) = subJobs(i).Item("JobID")
            newRow(3) = BriveNorData.ObjectType.Job
            childList.Rows.Add(newRow)

            If TotalDuration = 0 Then

                ' First Time around
                strFirstDate = subJobs(i).Item("starttime")
                strLastDate = strFirstDate
            Else
                ' Okay, it has been here before, do our checks
                If subJobs(i).Item("starttime") < strFirstDate Then
                    strFirstDate = subJobs(i).Item("starttime")
                End If
                If subJobs(i).Item("starttime") > strLastDate Then
                    strLastDate = subJobs(i).Item("starttime")
                End If
            End If

            TotalDuration = TotalDuration + subJobs(i).Item("duration") - subJobs(i).Item("rest")

        Next

        ' Store the sub values
        Info.DirectJobs = subJobs.Length

        ' Store overall totals
        Info.totalTime = BriveNorData.FormatDuration(TotalDuration)
        Info.DirectTime = BriveNorData.FormatDuration(TotalDuration - SubTotal)
        Info.FirstDate = strFirstDate
        Info.LastDate = strLastDate

        ' The total job count is the direct jobs plus the jobs found under tasks.
        Info.TotalJobs = Info.DirectJobs + Info.SubChildJobs

        childList.DefaultView.Sort = "Date"

        CreateChildListView(childList.DefaultView)

        ' Display the info
        DisplayInfo()

    End Sub

    Private Sub CreateChildListView(ByVal dv As DataView)
        lstChildren.Items.Clear()
        Dim dRowV As DataRowView
        ' Rows arrive in the order set by the view's Sort, which is Date on load or whatever the
        ' last column click chose.
        For Each dRowV In dv
            Dim newItem As New ListViewItem
            Dim strDate As String
            newItem.Text = dRowV.Row(0)
            ' Tasks carry an empty date and show a blank cell; job dates go through fromSQLDate
            ' and are shown as short dates.
            strDate = dRowV.Row(1)
            If strDate.Length = 0 Then
                newItem.SubItems.Add("")
            Else
                newItem.SubItems.Add(FormatDateTime(BriveNorData.fromSQLDate(strDate), DateFormat.ShortDate))
            End If
            ' strDate is reused here to hold the item ID, which becomes the third sub-item.
            strDate = dRowV.Row(2)
            If dRowV.Row(3) = BriveNorData.ObjectType.Task Then
                newItem.ImageIndex = 0
            Else
                newItem.ImageIndex = 1
            End If
            newItem.SubItems.Add(strDate)
            lstChildren.Items.Add(newItem)
        Next
    End Sub

    Private Sub lstChildren_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstChildren.ColumnClick
        ' Sort appropriately
        With Me.dsetData.Tables("ChildList").DefaultView
            ' e.Column indexes ChildList by position (ItemName, Date, ItemID), and the caption
            ' defaults to the column name. Clicking the same column while it is ascending switches
            ' to DESC, and a further click goes back to ascending, because "X DESC" does not equal
            ' the caption.
            If .Sort = dsetData.Tables("ChildList").Columns(e.Column).Caption Then
                ' reverse the sort
                .Sort = dsetData.Tables("ChildList").Columns(e.Column).Caption & " DESC"
            Else
                .Sort = dsetData.Tables("ChildList").Columns(e.Column).Caption
            End If
        End With
        Me.CreateChildListView(dsetData.Tables("ChildList").DefaultView)
    End Sub

    Private Sub txtName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtName.Validating
        ' InStr returns the position, so any nonzero value counts as true; setting e.Cancel keeps
        ' focus in the name box until the apostrophe is removed.
        If InStr(txtName.Text, "'") Then
            MsgBox("Apostrophies are not allowed in names.  Please remove the apostrophie", MsgBoxStyle.Exclamation, "Invalid Character")
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub txtBudgetHours_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBudgetHours.Validating
        ' This only warns; e.Cancel is left unset, so focus can still leave the box with
        ' non-numeric text.
        If txtBudgetHours.Text <> "" Then
            If Not IsNumeric(txtBudgetHours.Text) Then
                MsgBox("The budget hours must be the number of hours", MsgBoxStyle.Exclamation, "Invalid Budget Hours")
            End If
        End If
    End Sub

    Private Sub txtProjectManager_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtProjectManager.Validating
        ' This warns about the rate text and does not cancel the focus change.
        If txtProjectRate.Text <> "" Then
            If Not IsNumeric(txtProjectRate.Text) Then
                MsgBox("The project hourly rate you have entered is not a valid number", MsgBoxStyle.Exclamation, "Invalid Rate")
            End If
        End If
    End Sub

    Private Sub DisplayInfo()
        Dim newItem As New ListViewItem
        Dim strDate As String

        ' Rows are appended to lstInformation, and nothing here clears it, so each call adds a
        ' full set of rows.
        newItem.Text = "Total Time Recorded"
        strDate = Info.totalTime.FormatedDuration & " " & Info.totalTime.FormatString
        newItem.SubItems.Add(strDate)
        lstInformation.Items.Add(newItem)

        newItem = New ListViewItem
        newItem.Text = "Total jobs recorded"
        newItem.SubItems.Add(Info.TotalJobs)
        lstInformation.Items.Add(newItem)

        newItem = New ListViewItem
        newItem.Text = "First Recorded Job"
        If Info.FirstDate = "" Then
            newItem.SubItems.Add("")
        Else
            newItem.SubItems.Add(BriveNorData.fromSQLDate(Info.FirstDate))
        End If
        lstInformation.Items.Add(newItem)

        newItem = New ListViewItem
        newItem.Text = "Last Recorded Job"
        ' FirstDate and LastDate are set together, so testing FirstDate alone decides for both.
        If Info.FirstDate = "" Then
            newItem.SubItems.Add("")
        Else
            newItem.SubItems.Add(BriveNorData.fromSQLDate(Info.LastDate))
        End If
        lstInformation.Items.Add(newItem)

        newItem = New ListViewItem
        newItem.Text = "Jobs in child tasks"
        newItem.SubItems.Add(Info.SubChildJobs)
        lstInformation.Items.Add(newItem)

        newItem = New ListViewItem
        newItem.Text = "Time in child tasks"
        strDate = Info.SubChildTime.FormatedDuration & " " & Info.SubChildTime.FormatString
        newItem.SubItems.Add(strDate)
        lstInformation.Items.Add(newItem)

        newItem = New ListViewItem
        newItem.Text = "Total child tasks"
        newItem.SubItems.Add(Info.TotalTasks)
        lstInformation.Items.Add(newItem)

        newItem = New ListViewItem
        newItem.Text = "Budget Used"
        ' AndAlso skips CDbl on an empty box and avoids dividing by zero. For example, 90 minutes
        ' against a 3 hour budget gives 90 / 180 * 100 = 50.00%.
        If txtBudgetHours.Text <> "" AndAlso CDbl(txtBudgetHours.Text) <> 0 Then
            strDate = FormatNumber(((BriveNorData.DurationToMins(Info.totalTime.FormatedDuration) / (CDbl(txtBudgetHours.Text) * 60)) * 100), 2)
            newItem.SubItems.Add(strDate & "%")
        Else
            newItem.SubItems.Add("No budget defined")
        End If
        lstInformation.Items.Add(newItem)

    End Sub

    ''' <summary>
    ''' Any tab change enables InputPanel1 and resets the tab control to a fixed height of 185.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Me.InputPanel1.Enabled = True
        Me.TabControl1.Height = 185
    End Sub
End Class
