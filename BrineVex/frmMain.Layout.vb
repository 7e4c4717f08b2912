Option Explicit On 

Imports BriveNor.BriveNorData
Imports System.Data
Imports BriveNor.MsgControls
Imports BriveNor.ButtonControls
Imports BriveNor.Functions
Imports System.Runtime.InteropServices


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The tree's images, in the index order the other forms use.
        Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.client16.ico"), 16, 16))
        Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.project16.ico"), 16, 16))
        Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.task16.ico"), 16, 16))
        Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.job16.ico"), 16, 16))
        Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.selected16.ico"), 16, 16))
        Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.jobpaused.ico"), 16, 16))
        Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.jobrun.ico"), 16, 16))
        Me.ImageList1.Images.Add(New Icon(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("BrineVex.runningchild16.ico"), 16, 16))
    End Sub

#End Region

#Region "Constants"
    Private Const DaysToLimitBeta As Integer = 60
    Private Const DaysToLimitTrial As Integer = 15
    Private Const SysVersion As Double = 3.0
    Private ReadOnly VersionDate As String = System.IO.File.GetLastWriteTime(System.Reflection.Assembly.GetExecutingAssembly().Location).ToString("yyyy-MM-dd")
    Private RunningNode As TreeNode
#End Region

#Region "private properties"
    ''' <summary>
    ''' Set by the path that selects a tree node itself, so the next AfterSelect skips
    ''' CheckSelectedTask.
    ''' </summary>
    Private CopyInProgress As Boolean 'set to true if we are down this path, to stop re-processing too much
    ''' <summary>
    ''' Pixel positions for the entry tab, filled in by SetOrientation for the current orientation.
    ''' </summary>
    Private TreeLeft, LabelLeft, ControlLeft, Row1Top, Row2Top, Row3Top, Row4Top, Row5Top As Integer
    ''' <summary>
    ''' Last client-area size laid out, compared by ResizeScreen to skip repeat layouts.
    ''' </summary>
    Private LastWidth, LastHeight As Integer
#End Region

#Region "Public Properties"

#End Region

    

    Private Sub tvClients_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvClients.AfterSelect
        Dim treeitem As BriveNor.BriveNorData.TreeParentInfo
        ' Reassigning JobFile when the job data set is missing or has no tables comes before any
        ' tree lookups in this handler.
        If IsNothing(DataManager.dsJobData) OrElse DataManager.dsJobData.Tables.Count = 0 Then
            DataMan.JobFile = DataManager.Settings.JobFile
        End If
        If IsNothing(tvClients.SelectedNode) = False Then
            Dim itemtype As BriveNor.BriveNorData.ObjectType = BClass.GetObjectType(tvClients.SelectedNode.Tag)
            If itemtype <> ObjectType.Job Then
                treeitem = tvClients.SelectedNode.Tag
            End If

            Select Case itemtype
                Case BriveNor.BriveNorData.ObjectType.Client
                    'get a list of projects for this job
                    If tvClients.SelectedNode.Nodes.Count = 0 Then
                        ' This filter and the sort below change the table's single DefaultView, so
                        ' anything else reading that view sees only this client's unarchived
                        ' projects until it is reset.
                        DataManager.dsProjects.Tables("projects").DefaultView.RowFilter = "archived=0 and clientid='" & treeitem.ItemID.ToString & "'"
                        DataManager.dsProjects.Tables("projects").DefaultView.Sort = "ProjectName"

                        'loop through and add the projectnode to the treeview
                        If DataManager.dsProjects.Tables("Projects").DefaultView.Count > 0 Then
                            For Each row As DataRowView In DataManager.dsProjects.Tables("projects").DefaultView
                                Dim projectnode As TreeNode
                                projectnode = NodeFromProject(ProjectFromRow(row.Row, True))
                                If IsNothing(projectnode) = False Then
                                    tvClients.SelectedNode.Nodes.Add(projectnode)
                                End If

                            Next
                        End If
                        tvClients.SelectedNode.Expand()
                    End If

                Case BriveNor.BriveNorData.ObjectType.Project
                    'get a list of tasks for this project
                    If tvClients.SelectedNode.Nodes.Count = 0 Then
                        GetChildJobs(treeitem.ItemID, BriveNor.BriveNorData.ParentType.Project, tvClients.SelectedNode)
                        BuildTaskNodes(tvClients.SelectedNode)
                        tvClients.SelectedNode.Expand()
                    End If

                Case BriveNor.BriveNorData.ObjectType.Task
                    If tvClients.SelectedNode.Nodes.Count = 0 Then
                        GetChildJobs(treeitem.ItemID, BriveNor.BriveNorData.ParentType.Task, tvClients.SelectedNode)
                        tvClients.SelectedNode.Expand()
                    End If

            End Select


        End If

        'have some strange situations where the list items don't seem to get 
        'activated when the treenode is clicked.  
        'this is especially the case when you click a node that is the same as the 
        'last one clicked (when logicially there is nothing on the screen to click)
        'to prevent it, always re-run this code unless we have just come down via
        'the checktreestatus path, in which case, we don't need to redo the screen
        'and start/stop the job again (1st time it will fix everything, 2nd time
        'it will stop and start the task already underway!)
        If CopyInProgress = False Then
            CheckSelectedTask()
        End If
        ' Cleared on every pass, so the flag suppresses only a single CheckSelectedTask call.
        CopyInProgress = False

    End Sub

    ' A right press selects the node under it before the context menu opens, as the stylus's tap-and-hold does.
    Private Sub tvClients_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvClients.MouseDown
        Dim pressed As TreeNode = tvClients.GetNodeAt(e.X, e.Y)
        If e.Button = MouseButtons.Right AndAlso Not IsNothing(pressed) Then tvClients.SelectedNode = pressed
    End Sub

    Private Sub mnuImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuImport.Click

        ' syncing only works for the same pocket pc environment.  
        'if we want to sync the data to another pc, then need to rely on 
        'a file move to desktop or email.
        'syncing on the ppc will be done via the ppc sync program, which will have to be updated
        'to handle the new ppc file formats
        'desktop sync will go on a vpn server and be 
        'implemented on the 3.0 desktop
        'above will require the data to be carried into the sybase formats and vice versa
        'therefore, sync functions becoming part of the import function.

        'file to import will be a bdf file created by the desktop functions
        OpenFileDialog1.Filter = "BriveNor 2.2 Data Files|*.bdf"
        OpenFileDialog1.FileName = "BriveNorData.bdf"
        OpenFileDialog1.InitialDirectory = "\My Documents"
        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            If MsgBox("This will import the data into the current BriveNor 3.0 file.  The source file will not be changed.  This process may take a few minutes - are you sure you want to do this?", MsgBoxStyle.YesNo, "Import File?") = MsgBoxResult.Yes Then
                ' Stays True only while ImportFrom runs.
                ImportInProgress = True
                'update the display
                Me.Refresh()
                'show a waitcursor
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                DataMan.ImportFrom(OpenFileDialog1.FileName)

                'switch back the cursor
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Me.Refresh()
                ImportInProgress = False
            End If
        End If
    End Sub


    Private Sub OpenJobFile(ByVal FileName As String)
        Dim sf As String = DataMan.ProjectFile
        Dim s As String = Replace(sf, ".bpf", "")
        ' The file must start with the open project file's path minus ".bpf". For example, "\My
        ' Documents\Work.bpf" accepts "\My Documents\Work2.bjf" but rejects "\My
        ' Documents\Home.bjf".
        Dim s2 As String = Mid(FileName, 1, Len(s))
        If s2 <> s Then
            'not the same
            MsgBox("The file does not appear to be from the same series as the file currently open, please open a file from the correct series", MsgBoxStyle.Exclamation, "Invalid File")
        Else
            'refresh the data.  
            DataMan.DontArchive = True
            ' The setting is stored first and DataMan reads its file name back from it, so both
            ' always name the same job file.
            DataManager.Settings.JobFile = FileName
            DataMan.JobFile = DataManager.Settings.JobFile
        End If
    End Sub
    ''' <summary>
    ''' Only .bjf files are offered. OpenJobFile then checks that the chosen file belongs to the
    ''' open series.
    ''' </summary>
    Private Sub mnufileopenJobs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileOpenJobs.Click

        OpenFileDialog1.Filter = "BriveNor Project Files|*.bjf"
        OpenFileDialog1.FileName = "BriveNor.bjf"
        OpenFileDialog1.InitialDirectory = "\My Documents"
        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            OpenJobFile(OpenFileDialog1.FileName)
        End If


    End Sub

    Private Sub ResizeScreen(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' On the device the window filled the screen's working area; here the layout reads the
        ' window's client area, so it follows the window's size. On the first call both values
        ' are zero, so layout always runs unless the size has not changed since the last call.
        If LastWidth = ClientRectangle.Width And LastHeight = ClientRectangle.Height Then
            'nothing has changed - no need to act
            Exit Sub
        End If
        ' The size is recorded even when SetOrientation skips layout for lack of settings data, so
        ' another call at the same size does nothing.
        LastWidth = ClientRectangle.Width
        LastHeight = ClientRectangle.Height
        SetOrientation()


    End Sub

    Private Sub SetOrientation()
        'check if we have any data - if not skip as we have not yet done a data sync.
        'if condition added post first sync
        If IsNothing(DataManager.dsSettings) = True OrElse DataManager.dsSettings.Tables.Count = 0 Then
        Else
            If ClientRectangle.Width > ClientRectangle.Height Then
                'width more than height then landscape
                'left most pixel for tree and labels
                TreeLeft = 2
                LabelLeft = 178
                ControlLeft = 236
                Row1Top = 2
                Row2Top = 40
                Row3Top = 82
                Row4Top = 102
                Row5Top = 123
                ' Major version 4 with minor 20 or less keeps all but one pixel of the
                ' client-area height. Any other version leaves 28 pixels below the tab control.
                If System.Environment.OSVersion.Version.Major = 4 And System.Environment.OSVersion.Version.Minor <= 20 Then
                    tabFunction.Bounds = New Rectangle(0, 0, ClientRectangle.Width, ClientRectangle.Height - 1)
                Else
                    tabFunction.Bounds = New Rectangle(0, 0, ClientRectangle.Width, ClientRectangle.Height - 28)
                End If

                ' Width LabelLeft - 4 = 174 puts the tree's right edge at 176, two pixels short of
                ' the landscape label column.
                tvClients.Bounds = New Rectangle(2, 2, LabelLeft - 4, tabEntry.Height - 4)

            Else

                ' portrait orientation
                TreeLeft = 2
                LabelLeft = 2
                ControlLeft = DaysToLimitBeta
                Row1Top = 127
                Row2Top = 148
                Row3Top = 169
                Row4Top = 189
                Row5Top = 210


                ' Portrait gives the tab control a fixed height of 265 at full width.
                tabFunction.Bounds = New Rectangle(0, 0, ClientRectangle.Width, 265)
                tabEntry.Controls.Add(tvClients)
                ' The tree covers rows 2 to 126, so portrait Row1Top starts at 127, just below it.
                tvClients.Bounds = New Rectangle(2, 2, tabEntry.Width - 4, 124)
            End If

            ' Each about-box label starts two pixels below the previous one. That gives tops of 4,
            ' 26, 88 and 130 for heights of 20, 60, 40 and 40.
            lblTitle.Bounds = New Rectangle(4, 4, Me.Width - 8, 20)
            lblDetail.Bounds = New Rectangle(4, lblTitle.Bottom + 2, Me.Width - 8, 60)
            lblWebSite.Bounds = New Rectangle(4, lblDetail.Bottom + 2, Me.Width - 8, 40)
            lblSupportInfo.Bounds = New Rectangle(4, lblWebSite.Bottom + 2, Me.Width - 8, 40)


            If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
                SetEntryDurations()
            Else
                SetEntryFullTimer()
            End If

            ' The summary tab is laid out only when its combo exists.
            If IsNothing(cmbSummaryOf) = False Then
                LayoutSummaryTab()
            End If


        End If

    End Sub


    Private Sub SetEntryFullTimer()

        ' Each control below is created only if it is Nothing. Repeated calls reuse the same
        ' instances and just move and restyle them.
        ClearControls()
        Dim f As New Font("Tahoma", DataManager.Settings.MainFontSize, FontStyle.Regular)
        Dim loc As Integer 'stores the left of each column
        Dim rt As Integer 'stores the top of each row
        Dim wd As Integer 'stores the width of the displayed fields, approx 2/3 scrn wd
        tvClients.Font = f 'set the size of the treeview font as well.

        If DataManager.Settings.EntryMethod = TimeEntryMode.Durations Then
            tabEntry.Text = "Durations"
        Else
            tabEntry.Text = "Full Timer"
        End If

        If IsNothing(lblComments) Then
            lblComments = New Label
        End If
        '-- Set the dimensions of the lblComments label located on the tabEntry --
        lblComments.Bounds = New Rectangle(LabelLeft, Row1Top, 56, 16)
        lblComments.Text = "Description"
        lblComments.Font = f
        ' In landscape each label sits above its control in the right-hand column. In portrait the
        ' label is on the left and the control starts at ControlLeft on the same row.
        If ClientRectangle.Width > ClientRectangle.Height Then
            rt = lblComments.Bottom + 1
            loc = LabelLeft
            ' The description spans the rest of the page. A 320-pixel landscape page gives 320 -
            ' (178 + 2) = 140.
            wd = tabEntry.Width - (LabelLeft + TreeLeft)
        Else
            rt = Row1Top
            loc = ControlLeft
            wd = tabEntry.Width - (ControlLeft + TreeLeft)
        End If
        If IsNothing(cmbDescription) Then
            cmbDescription = New ComboBox
        End If
        ' The combo and the text box get identical bounds. Exactly one of them is shown, chosen by
        ' DescriptionUseCombo.
        cmbDescription.Bounds = New Rectangle(loc, rt, wd, 20)
        If DataManager.Settings.DescriptionUseCombo = True Then
            cmbDescription.Visible = True
        Else
            cmbDescription.Visible = False
        End If
        cmbDescription.Font = f

        ' The entry boxes start empty when made; a new layout keeps what was typed in them.
        If IsNothing(txtComments) Then
            txtComments = New TextBox
            txtComments.Text = ""
        End If
        txtComments.Bounds = New Rectangle(loc, rt, wd, 20)
        txtComments.MaxLength = 255
        'the length of the comments field in the data table is 255.
        'we can not let the user type more characters in a text box which has
        'the desciptions than this field can hold, 255 is what shows as
        'default value for MSFT SQL when you select design view, double click the field name
        'and look at the length.

        txtComments.Font = f
        If DataManager.Settings.DescriptionUseCombo = True Then
            'if we are not using the combo, then display the text box
            txtComments.Visible = False
        Else
            txtComments.Visible = True
        End If

        If IsNothing(lblStart) Then
            lblStart = New Label
        End If
        lblStart.Bounds = New Rectangle(LabelLeft, Row2Top, 34, 20)
        lblStart.Text = "Start"
        lblStart.Font = f

        If IsNothing(tbStartTime) Then
            tbStartTime = New TimeBoxControl.TimeBox
        End If
        tbStartTime.Bounds = New Rectangle(ControlLeft, Row2Top, 73, 20)
        tbStartTime.MinuteIncrement = DataManager.Settings.DefaultTimeBlockSize
        tbStartTime.Font = f

        If ClientRectangle.Width > ClientRectangle.Height Then
            rt = tbStartTime.Bottom + 1
            loc = LabelLeft
        Else
            rt = Row2Top
            loc = tbStartTime.Right + 2
        End If

        If IsNothing(lblEnd) Then
            lblEnd = New Label
        End If
        lblEnd.Bounds = New Rectangle(loc, rt, 28, 20)
        lblEnd.Text = "End"
        lblEnd.Font = f
        If ClientRectangle.Width > ClientRectangle.Height Then
            rt = tbStartTime.Bottom + 1
            loc = ControlLeft
        Else
            rt = Row2Top
            loc = 164
        End If


        If IsNothing(tbEndTime) Then
            tbEndTime = New TimeBoxControl.TimeBox
        End If
        tbEndTime.Bounds = New Rectangle(loc, rt, 73, 20)
        tbEndTime.MinuteIncrement = DaysToLimitTrial
        tbEndTime.Font = f

        If IsNothing(lblRest) Then
            lblRest = New Label
        End If
        lblRest.Bounds = New Rectangle(LabelLeft, Row3Top, 56, 16)
        lblRest.Text = "Paused"
        lblRest.Font = f
        If IsNothing(txtRestTime) Then
            txtRestTime = New TextBox
            txtRestTime.Text = ""
        End If
        txtRestTime.Bounds = New Rectangle(ControlLeft, Row3Top, 36, 19)
        txtRestTime.Font = f

        If ClientRectangle.Width > ClientRectangle.Height Then
            rt = Row5Top
            loc = ControlLeft
        Else
            rt = Row3Top
            loc = 164
        End If

        If IsNothing(cmdStartStop) Then
            cmdStartStop = New Button
        End If
        ' Each layout resets this button to a disabled "Start".
        cmdStartStop.Enabled = False
        cmdStartStop.Bounds = New Rectangle(loc, rt, 36, 19)
        cmdStartStop.Text = "Start"
        cmdStartStop.Font = f
        If ClientRectangle.Width > ClientRectangle.Height Then
            rt = Row5Top
            loc = ControlLeft + 38
        Else
            rt = Row3Top
            loc = cmdStartStop.Right + 2
        End If

        If IsNothing(cmdPause) Then
            cmdPause = New Button
        End If
        cmdPause.Enabled = False
        cmdPause.Bounds = New Rectangle(loc, rt, 36, 19)
        cmdPause.Text = "Pause"
        cmdPause.Font = f

        If IsNothing(lbldate) Then
            lbldate = New Label
        End If
        lbldate.Bounds = New Rectangle(LabelLeft, Row4Top, 34, 16)
        lbldate.Text = "Date"
        lbldate.Font = f
        If IsNothing(m_JobDatePicker) Then
            m_JobDatePicker = New DateTimePickerControl.DateTimePicker
            ' Builds today's date from its parts, so the picker holds midnight with no time of day.
            m_JobDatePicker.Value = New Date(DateAndTime.Year(Now), DateAndTime.Month(Now), DateAndTime.Day(Now))
        End If
        m_JobDatePicker.Bounds = New Rectangle(ControlLeft, Row4Top, 72, 19)
        m_JobDatePicker.BackColor = System.Drawing.SystemColors.Window
        m_JobDatePicker.ForeColor = System.Drawing.SystemColors.WindowText
        m_JobDatePicker.Format = DateTimePickerControl.DateTimePickerFormat.Short

        m_JobDatePicker.Font = f
        If ClientRectangle.Width > ClientRectangle.Height Then
            rt = txtRestTime.Bottom + 1
            loc = ControlLeft + 38
        Else
            rt = Row4Top
            loc = ControlLeft
        End If
        lblSummary.Font = New Font("Tahoma", 7, FontStyle.Regular)
        If ClientRectangle.Width > ClientRectangle.Height Then
            ' The summary ends 4 pixels short of the form's right edge. It goes below the buttons
            ' in landscape and below the date picker in portrait.
            lblSummary.Bounds = New Rectangle(txtComments.Left, cmdStartStop.Bottom + 2, Me.Width - (txtComments.Left + 4), 16)

        Else
            lblSummary.Bounds = New Rectangle(txtComments.Left, m_JobDatePicker.Bottom + 2, Me.Width - (txtComments.Left + 4), 16)
        End If


        tabEntry.Controls.Add(tbStartTime)
        tabEntry.Controls.Add(tbEndTime)
        ' Both time boxes are set here from DefaultTimeBlockSize, replacing any increment assigned
        ' earlier in this method.
        tbStartTime.MinuteIncrement = DataManager.Settings.DefaultTimeBlockSize
        tbEndTime.MinuteIncrement = DataManager.Settings.DefaultTimeBlockSize

        ' Controls are attached only after all bounds are set.
        tabEntry.Controls.Add(tvClients)
        tabEntry.Controls.Add(lblComments)
        tabEntry.Controls.Add(txtComments)
        tabEntry.Controls.Add(cmbDescription)
        tabEntry.Controls.Add(lblEnd)
        tabEntry.Controls.Add(lblStart)
        tabEntry.Controls.Add(tbEndTime)
        tabEntry.Controls.Add(tbStartTime)
        tabEntry.Controls.Add(txtRestTime)
        tabEntry.Controls.Add(lblRest)
        tabEntry.Controls.Add(cmdStartStop)
        tabEntry.Controls.Add(cmdPause)
        tabEntry.Controls.Add(lbldate)
        tabEntry.Controls.Add(m_JobDatePicker)
        tabEntry.Controls.Add(lblSummary)

    End Sub

End Class
