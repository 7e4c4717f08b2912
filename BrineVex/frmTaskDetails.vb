' Shows the details of one task and lists the jobs whose parent is that task. On load,
' BuildChildList copies the matching rows from the shared job data into a local ChildList table,
' sums their time and finds the first and last dates; CreateChildListView and DisplayInfo then
' fill the two list views. The combo's chargeable text is captured after loading. When OK is
' clicked with a changed status, the user may apply it to every child job, which rewrites the job
' file.
Imports BriveNor

Public Class frmTaskDetails
    ''' <summary>
    ''' Holds only the ChildList table, which BuildChildList rebuilds and column clicks re-sort.
    ''' </summary>
    Dim dsetData As New DataSet
    Public TaskID As Guid

    Dim DataMan As New BriveNorData.DataManager

    Private Structure TaskInfo
        Dim totalTime As BriveNorData.TimeFormat
        Dim FirstDate As String
        Dim LastDate As String
        Dim TotalJobs As Long
    End Structure
    ''' <summary>
    ''' Replaced with a fresh value at the start of each BuildChildList call, so totals never carry
    ''' over.
    ''' </summary>
    Dim Info As TaskInfo
    'The tasks charagble status when created.
    Public ChargableStatusOnStart As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        Dim OptionsFont As Font
        OptionsFont = New Font("Tahoma", DataMan.Settings.MainFontSize, FontStyle.Regular)
        lblCaption.Font = OptionsFont

        ' Becomes image 0, which CreateChildListView assigns to every child row.
        Me.ImageList1.Images.Add(New Drawing.Icon(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("BrineVex.job16.ico"), 16, 16))
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Me.Text = Me.txtName.Text
        ' An unchanged status closes the form without touching children. The comparison value is
        ' set in Load after BuildChildList, so any value set before loading is overwritten.
        If ChargableStatusOnStart = cmbChargable.Text Then Me.Close() : Return


        Dim drSubItems() As DataRow

        'Ask the user if they want to change it on all child jobs.
        drSubItems = BriveNorData.DataManager.dsJobData.Tables("Jobs").Select("ParentID='" & TaskID.ToString & "'")
        If drSubItems.Length > 0 Then
            If MsgBox("Do you want to change all the child jobs to " & cmbChargable.Text & " now?", MsgBoxStyle.YesNo, "Change Jobs?") = MsgBoxResult.Yes Then
                Dim dr As DataRow
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                For Each dr In drSubItems
                    ' Any text other than the three listed maps to NonChargable.
                    Select Case cmbChargable.Text
                        Case "Chargable"
                            dr("nonchargable") = BriveNorData.ChargableType.Chargable
                        Case "Pre Sales"
                            dr("nonchargable") = BriveNorData.ChargableType.PreSales
                        Case "Operational"
                            dr("nonchargable") = BriveNorData.ChargableType.Operational
                        Case Else
                            dr("nonchargable") = BriveNorData.ChargableType.NonChargable
                    End Select
                    ' Marks each row unchanged, so the edit is not left pending in the row's
                    ' change tracking. The file is written once after the loop, and only if the
                    ' user answered Yes.
                    dr.AcceptChanges()
                Next
                BriveNorData.DataManager.WriteJobFile()
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If

        End If
        Me.Close()

    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' chkCancel records that the form was cancelled; cmdAdd closes without setting it.
        Me.chkCancel.Checked = True
        Me.Close()
    End Sub

    Private Sub frmTaskDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtName.Focus()
        'Populate the child jobs list.
        BuildChildList()
        ChargableStatusOnStart = cmbChargable.Text
    End Sub
    Sub BuildChildList()
        Dim drSubItems() As DataRow
        Dim strValues() As String
        Dim dt As DataTable
        Dim Duration As Long

        'Clear Children
        Info = New TaskInfo


        Try
            ' On the first call the table does not exist yet and Remove throws; the empty Catch
            ' lets loading continue.
            dsetData.Tables.Remove("ChildList")
        Catch ex As Exception

        End Try

        dt = dsetData.Tables.Add("ChildList")
        dt.Columns.Add("ItemName")
        dt.Columns.Add("Date")
        dt.Columns.Add("ItemID")
        dt.Columns.Add("Type")
        ' Sized to the four columns and reused for every row; Rows.Add copies the values into the
        ' new row.
        ReDim strValues(dt.Columns.Count - 1)


        'Load Jobs First.
        drSubItems = BriveNorData.DataManager.dsJobData.Tables("Jobs").Select("parentid='" & TaskID.ToString & "'")
        Dim i As Integer
        For i = 0 To drSubItems.Length - 1
            strValues(0) = drSubItems(i)!description
            strValues(1) = drSubItems(i)!starttime
            strValues(2) = drSubItems(i)!JobID

            ' Time is duration minus rest, so a job of 90 with 15 rest adds 75.
            Duration += drSubItems(i)!duration - drSubItems(i)!rest

            strValues(3) = BriveNorData.ObjectType.Job
            dt.Rows.Add(strValues)
        Next
        'Populate information
        Info.TotalJobs = drSubItems.Length
        Info.totalTime = BriveNorData.FormatDuration(Duration)


        'Sort the data...
        dt.DefaultView.Sort = "Date"

        'First and Last date.
        If drSubItems.Length = 0 Then
            Info.FirstDate = ""
            Info.LastDate = ""
        Else
            ' After sorting, the first and last view rows give the earliest and latest dates; the
            ' view has one row per child, so Length - 1 is the last index.
            Info.FirstDate = dt.DefaultView(0).Item("Date")
            Info.LastDate = dt.DefaultView(drSubItems.Length - 1).Item("Date")
        End If

        'Fill and display the list.
        CreateChildListView(dt.DefaultView)
        DisplayInfo()
    End Sub
    ''' <summary>
    ''' Appends four summary rows without clearing lstInformation first.
    ''' </summary>
    Private Sub DisplayInfo()
        Dim LVI As ListViewItem = New ListViewItem
        LVI.Text = "Total Time Recorded"
        Dim strSubItem As String = Me.Info.totalTime.FormatedDuration & " " & Me.Info.totalTime.FormatString
        LVI.SubItems.Add(strSubItem)
        Me.lstInformation.Items.Add(LVI)

        LVI = New ListViewItem
        LVI.Text = "Total jobs recorded"
        LVI.SubItems.Add(CStr(Me.Info.TotalJobs))
        Me.lstInformation.Items.Add(LVI)

        LVI = New ListViewItem
        LVI.Text = "First Recorded Job"
        If Me.Info.FirstDate = "" Then
            LVI.SubItems.Add("")
        Else
            LVI.SubItems.Add(BriveNorData.fromSQLDate(Me.Info.FirstDate))
        End If

        Me.lstInformation.Items.Add(LVI)

        LVI = New ListViewItem
        LVI.Text = "Last Recorded Job"
        ' Tests FirstDate for the last-date row too. Both dates are set or cleared together, so
        ' the result is the same.
        If Me.Info.FirstDate = "" Then
            LVI.SubItems.Add("")
        Else
            LVI.SubItems.Add(BriveNorData.fromSQLDate(Me.Info.LastDate))
        End If
        Me.lstInformation.Items.Add(LVI)

    End Sub
    Private Sub CreateChildListView(ByVal dv As DataView)
        ' Cleared first because column clicks rebuild the list on every sort.
        lstChildren.Items.Clear()
        Dim lviItem As ListViewItem
        Dim drv As DataRowView
        Dim strValue As String
        For Each drv In dv
            lviItem = New ListViewItem
            lviItem.Text = drv.Row(0)
            strValue = drv.Row(1)
            ' An empty start time shows as blank instead of being converted.
            If strValue.Length = 0 Then
                lviItem.SubItems.Add("")
            Else
                lviItem.SubItems.Add(FormatDateTime(BriveNorData.fromSQLDate(strValue), DateFormat.ShortDate))
            End If
            strValue = drv.Row(2)
            lviItem.SubItems.Add(strValue)
            lviItem.ImageIndex = 0
            lstChildren.Items.Add(lviItem)
        Next
    End Sub

    Private Sub lstChildren_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstChildren.ColumnClick
        ' Columns.Add(name) sets the caption to the name, so this compares the current sort with
        ' the clicked column. A first click on "Date" sorts ascending. A second click sees "Date"
        ' and switches to "Date DESC". A third click no longer matches, so sorting returns to
        ' ascending.
        If dsetData.Tables("ChildList").DefaultView.Sort = dsetData.Tables("ChildList").Columns(e.Column).Caption Then
            dsetData.Tables("ChildList").DefaultView.Sort = dsetData.Tables("ChildList").Columns(e.Column).Caption & " DESC"
        Else
            dsetData.Tables("ChildList").DefaultView.Sort = dsetData.Tables("ChildList").Columns(e.Column).Caption
        End If
        CreateChildListView(dsetData.Tables("ChildList").DefaultView)
    End Sub

    Private Sub txtName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtName.Validating
        ' Setting e.Cancel keeps focus in the name box until the apostrophe is removed.
        If InStr(txtName.Text, "'") <> 0 Then
            MsgBox("Apostrophies are not allowed in names.  Please remove the apostrophie", MsgBoxStyle.OKOnly Or MsgBoxStyle.Exclamation, "Invalid Character")
            e.Cancel = True
        End If
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        'Child View selected
        If TabControl1.SelectedIndex > 0 Then
            Me.InputPanel1.Enabled = False
            TabControl1.Height = 264
        Else
            InputPanel1.Enabled = True
            TabControl1.Height = 185
        End If

    End Sub
End Class
