Imports System.IO
Imports System.Windows.Forms
Imports BriveNor
Imports BriveNor.BriveNorData
Imports Xunit

''' <summary>
''' The File, Tools and Help jobs of the main window, each through its menu item. A file dialog is
''' answered as a user would: the path typed as the file name, then Save or Open.
''' </summary>
Public Class FileToolsTests
    ''' <summary>
    ''' The dialog a menu click opens is modal, so the click does not return until the dialog is
    ''' answered. This timer's ticks are handled while the dialog runs its own message loop, and
    ''' every 100 ms they look for the dialog so it can be answered.
    ''' </summary>
    Private WithEvents FileAnswerer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' This is the text typed as the file name on the next tick. WithFile sets it before the timer
    ''' starts.
    ''' </summary>
    Private AnswerPath As String

    Private Sub FileAnswerer_Tick(sender As Object, e As EventArgs) Handles FileAnswerer.Tick
        ' Until a form whose type is named DialogForm is open, the tick returns and the timer
        ' keeps polling.
        Dim f = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(x) x.GetType.Name = "DialogForm")
        If f Is Nothing Then Return
        ' The timer stops before the dialog is answered, so each WithFile call answers one dialog
        ' only.
        FileAnswerer.Stop()
        ' The file name box is the control whose type is exactly ComboBox and whose style is
        ' DropDown. A combo box of a derived type, or one with a drop-down-list style, is passed
        ' over.
        f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = AnswerPath
        ' Whichever of Save or Open the dialog shows is clicked, so one handler serves both saving
        ' and opening.
        f.Controls.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
    End Sub

    ''' <summary>
    ''' The path is set and the timer started before click runs, because click blocks inside the
    ''' dialog until a tick answers it.
    ''' </summary>
    Private Sub WithFile(path As String, click As Action)
        AnswerPath = path
        FileAnswerer.Start()
        click()
    End Sub

    ''' <summary>
    ''' This reads the settings file from disk rather than from memory, so a test sees what was
    ''' actually saved. It returns the SettingValue of the first row with that SettingName; if there
    ''' is no such row, the (0) index throws.
    ''' </summary>
    Private Shared Function Saved(name As String) As String
        Dim ds As New DataSet
        ds.ReadXml(Docs & "BriveNorSettings.xml")
        Return ds.Tables("Settings").Select("SettingName='" & name & "'")(0)("SettingValue")
    End Function

    ''' <summary>
    ''' The client names are sorted so that assertions do not depend on the order of the nodes in
    ''' the tree.
    ''' </summary>
    Private Shared Function Names(main As BrineVex.frmMain) As String()
        Return main.tvClients.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).OrderBy(Function(t) t).ToArray
    End Function

    <Fact>
    Public Sub NewFile_MakesEmptyFilesThatLaterWorkGoesInto()
        ' The window starts on the ftNewOld files, which hold Acme and Bolt, so an empty tree
        ' afterwards shows the new files replaced them.
        Dim main = MainWindow.Start("ftNewOld")
        Try
            ' Leftover ftNewFile files are deleted, so the wait below can only succeed on a file
            ' this run created.
            For Each f In Directory.GetFiles(Docs, "ftNewFile*")
                File.Delete(f)
            Next
            ' The name is typed without an extension, yet both a .bjf and a .bpf file are expected
            ' in Docs under that name.
            WithFile("/My Documents/ftNewFile", AddressOf main.mnuNewFile.PerformClick)
            ' This waits up to 10 s for the new job file to appear.
            Assert.True(PumpUntil(Function() File.Exists(Docs & "ftNewFile.bjf"), 10))
            ' A predicate that is always False makes PumpUntil pump for the full second, letting
            ' the reload after the new file finish before the tree is checked.
            PumpUntil(Function() False, 1)
            Assert.Empty(main.tvClients.Nodes)
            Assert.Equal(0, DataManager.dsJobData.Tables("Jobs").Rows.Count)
            Dim c As New ClientDetails With {.ClientID = Guid.NewGuid, .ClientName = "Delta", .ClientAddress = "", .ClientCountry = ""}
            Dim p As New ProjectDetails With {.ProjectID = Guid.NewGuid, .ClientID = c.ClientID, .ProjectName = "Plan", .ProjectManager = ""}
            ' Data added through the shared BClass must land in the new files, not in the ftNewOld
            ' files the window started on.
            BrineVex.frmMain.BClass.updateClient(c, True)
            BrineVex.frmMain.BClass.AddProject(p)
            BrineVex.frmMain.BClass.AddJob(New JobDetails With {.JobID = Guid.NewGuid, .ParentID = p.ProjectID, .ParentType = ObjectType.Project, .Description = "Sketch", .StartTime = Now})
            Assert.Contains("Delta", File.ReadAllText(Docs & "ftNewFile.bpf"))
            Assert.Contains("Sketch", File.ReadAllText(Docs & "ftNewFile.bjf"))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Open_ShowsTheOtherFilesAndKeepsThemForTheNextStart()
        ' WriteFiles leaves MainWindow.Client set to ftOpenB's Acme. It is kept here because Start
        ' on the next line overwrites it with ftOpenA's Acme.
        MainWindow.WriteFiles("ftOpenB")
        Dim other = MainWindow.Client
        Dim main = MainWindow.Start("ftOpenA")
        Try
            ' Only the .bpf file is chosen; the lines that check the saved settings show that the
            ' matching .bjf file is taken along with it.
            WithFile("/My Documents/ftOpenB.bpf", AddressOf main.mnuFileOpen.PerformClick)
            Assert.True(PumpUntil(Function() Not DataManager.StartInProgress))
            ' Both file sets hold clients named Acme and Bolt, so the names alone cannot show
            ' which files loaded. The ClientID check that follows can.
            Assert.Equal({"Acme", "Bolt"}, Names(main))
            Assert.Single(DataManager.dsProjects.Tables("Clients").Select("ClientID='" & other.ClientID.ToString & "'"))
            ' The settings on disk now name ftOpenB's files, so the next start opens them.
            Assert.EndsWith("ftOpenB.bpf", Saved("DefaultProjectFile"))
            Assert.EndsWith("ftOpenB.bjf", Saved("DefaultJobFile"))
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>Writes a data file in the program's layout with the client Cobalt, its project and, if asked, a job.</summary>
    Private Shared Sub WriteDataFile(path As String, withJobs As Boolean)
        ' The clone has the dataset's tables and columns but no rows, so the written file follows
        ' the program's layout.
        Dim ds = DataManager.dsProjects.Clone()
        Dim id = Guid.NewGuid.ToString
        Dim project = Guid.NewGuid.ToString
        ' The values follow the column order of the Clients table; the client's ID string links
        ' the project row to it.
        ds.Tables("Clients").Rows.Add(id, "Cobalt", "", "", "")
        ds.Tables("Projects").Rows.Add(project, id, "Yard", "", 0, 0)
        If withJobs Then
            ' The Jobs table is added only when withJobs is true, so the refused-import test gets
            ' a file that has no Jobs table at all.
            ds.Tables.Add(DataManager.dsJobData.Tables("Jobs").Clone())
            ' The job runs from 1:00 to 2:00 today with a duration of 60, and its parent is the
            ' Yard project.
            ds.Tables("Jobs").Rows.Add(Guid.NewGuid.ToString, project, ObjectType.Project, "Imported", toSQLDate(Today.AddHours(1)), toSQLDate(Today.AddHours(2)), 60)
        End If
        ' The schema is written with the data, so reading the file restores the same tables and
        ' column types.
        ds.WriteXml(path, XmlWriteMode.WriteSchema)
    End Sub

    <Fact>
    Public Sub Import_MergesTheDataFileIntoTheOpenFiles()
        Dim main = MainWindow.Start("ftImport")
        Try
            WriteDataFile(Docs & "ftImport.bdf", True)
            WithFile("/My Documents/ftImport.bdf", AddressOf main.mnuImport.PerformClick)
            ' The "Import File?" box is answered Yes, because Start resets Answer to Yes.
            Assert.Contains("Import File?", Messages)
            ' Cobalt joins the open clients in the tree.
            Assert.Equal({"Acme", "Bolt", "Cobalt"}, Names(main))
            ' Cobalt and its job are written into the files the window has open, not just shown.
            Assert.Contains("Cobalt", File.ReadAllText(Docs & "ftImport.bpf"))
            Assert.Contains("Imported", File.ReadAllText(Docs & "ftImport.bjf"))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Import_OfAFileWithoutJobs_IsRefusedAndChangesNothing()
        Dim main = MainWindow.Start("ftRefused")
        Try
            WriteDataFile(Docs & "ftRefused.bdf", False)
            WithFile("/My Documents/ftRefused.bdf", AddressOf main.mnuImport.PerformClick)
            ' The file has no Jobs table, and the import is refused with a "Cannot Import" box.
            Assert.Contains("Cannot Import", Messages)
            Assert.Equal({"Acme", "Bolt"}, Names(main))
            ' After the refusal, neither the tree, the in-memory Clients table nor the file holds
            ' Cobalt.
            Assert.Empty(DataManager.dsProjects.Tables("Clients").Select("ClientName='Cobalt'"))
            Assert.DoesNotContain("Cobalt", File.ReadAllText(Docs & "ftRefused.bpf"))
            ' The clients loaded at start stay in the file written when a client is added next.
            BrineVex.frmMain.BClass.updateClient(New ClientDetails With {.ClientID = Guid.NewGuid, .ClientName = "Dune", .ClientAddress = "", .ClientCountry = ""}, True)
            ' Writing after a refused import still keeps the clients that were loaded, plus the
            ' new one.
            Assert.All({"Acme", "Bolt", "Dune"}, Sub(n) Assert.Contains(n, File.ReadAllText(Docs & "ftRefused.bpf")))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Export_ListsTheClientsJobsAsCsvAndClosingShowsTheMainWindow()
        ' The extra job's description holds a comma, quotes and a line break, so it exercises the
        ' CSV quoting checked further down.
        Dim main = MainWindow.Start("ftExport", Sub(bc) bc.AddJob(New JobDetails With {.JobID = Guid.NewGuid, .ParentID = Project.ProjectID, .ParentType = ObjectType.Project,
            .Description = "Ink, ""wet""" & vbCrLf & "paper", .StartTime = Today, .EndTime = Today.AddHours(1), .Duration = 60}))
        Try
            main.mnuExport.PerformClick()
            ' Single throws unless exactly one export form is open, so the menu click must have
            ' opened it.
            Dim exp = Application.OpenForms.OfType(Of BrineVex.frmExport).Single()
            ' The main window is hidden while the export form is open.
            Assert.False(main.Visible)
            Assert.True(exp.ClientRectangle.Contains(exp.cmdExport.Bounds))
            ' Besides the two clients, the list has an empty entry, which sorts first.
            Assert.Equal({"", "Acme", "Bolt"}, exp.cmbClientList.Items.Cast(Of String).OrderBy(Function(c) c))
            exp.cmbClientList.SelectedItem = "Acme"
            exp.cmdGetJobs.PerformClick()
            ' SubItems(3) is the description column. Drawing is the running job under the Design
            ' task that WriteFiles adds.
            Assert.Equal({"Drawing", "Ink, ""wet""" & vbCrLf & "paper"}, exp.lsvJobReport.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(3).Text).OrderBy(Function(t) t))
            ' The old CSV is removed, so the read below sees only this export.
            File.Delete(Docs & "ftExport.csv")
            WithFile("/My Documents/ftExport.csv", AddressOf exp.cmdExport.PerformClick)
            ' A value holding a comma, a quote or a line break is quoted, its quotes doubled.
            Dim text = vbCrLf & File.ReadAllText(Docs & "ftExport.csv")
            ' The job sits on the project itself, so its task column is empty, giving "Site,,".
            Assert.Contains(vbCrLf & "Acme,Site,,""Ink, """"wet""""" & vbCrLf & "paper"",", text)
            Assert.Contains(vbCrLf & "Acme,Site,Design,Drawing,", text)
            ' Closing the export form brings the main window back.
            exp.Close()
            Assert.True(main.Visible)
        Finally
            main.Close()
        End Try
    End Sub

    Private Shared Function OpenOptions(main As BrineVex.frmMain) As BrineVex.settings
        ' The click returns with the options form still open, so the form is found among the open
        ' forms.
        main.mnuSettings.PerformClick()
        Return Application.OpenForms.OfType(Of BrineVex.settings).Single()
    End Function

    <Fact>
    Public Sub Options_OpenFilled_SaveAndApplyOnClose_ARefusedValueShowsItsMessage()
        Dim main = MainWindow.Start("ftOptions")
        Try
            Dim opts = OpenOptions(main)
            ' The options form opens filled with the current settings.
            Assert.Equal("Time (e.g. 1:30)", opts.cmbHoursFormat.Text)
            Assert.Equal(DataManager.Settings.DaysToDisplay.ToString, opts.nmdSettingsDaysToView.Text)
            opts.cmbHoursFormat.Text = "Decimal (e.g. 1.5)"
            opts.Close()
            ' Closing saves the choice, and "Decimal (e.g. 1.5)" is stored as "2".
            Assert.Equal("2", Saved("DurationFormat"))
            Dim node = main.tvClients.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Acme")
            ' Each level is selected before its children are read, as a user walks down Acme, then
            ' Site, then Design.
            For Each name In {"Site", "Design"}
                main.tvClients.SelectedNode = node
                node = node.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = name)
            Next
            main.tvClients.SelectedNode = node
            ' Under the decimal format, the job node shows its hours as a decimal number, such as
            ' "(1.50 hrs)".
            Assert.Matches("\(\d+\.\d+ hrs\)", node.Nodes(0).Text)

            opts = OpenOptions(main)
            opts.cmbHoursFormat.Text = "Minutes (e.g. 90)"
            opts.nmdMaxConcurrentTimedJobs.Text = "3"
            ' An empty number of days is a value the form refuses.
            opts.nmdSettingsDaysToView.Text = ""
            opts.Close()
            ' The refusal shows "Invalid Setting", and the main window stays open.
            Assert.Contains("Invalid Setting", Messages)
            Assert.False(main.IsDisposed)
            ' The hours format, "Minutes" stored as "3", is saved even though another value was
            ' refused.
            Assert.Equal("3", Saved("DurationFormat"))
            ' The window stays for the value to be corrected; closed then, every setting is saved.
            Assert.False(opts.IsDisposed)
            opts.nmdSettingsDaysToView.Text = "5"
            opts.Close()
            Assert.True(opts.IsDisposed)
            ' After the correction, the days value and the number of concurrent jobs reach the
            ' file too.
            Assert.Equal("5", Saved("DaysToDisplay"))
            Assert.Equal("3", Saved("MaxConcurrentTimedJobs"))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Help_StartsTheHelpViewerOnTheHelpPageThatShipsWithTheProgram()
        ' The help viewer started by the program is expected to write the path it was given into
        ' the file named by PEGHELP_LOG.
        Dim log = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("PEGHELP_LOG", log)
        Dim main = MainWindow.Start("ftHelp")
        Try
            main.mnuHelp.PerformClick()
            ' The viewer starts without the click waiting for it, so the log is polled until it
            ' has text.
            Assert.True(PumpUntil(Function() File.ReadAllText(log) <> ""))
            ' The path reaches the viewer as "\Windows\Help\BriveNorHelp.htm" and is logged
            ' followed by a line feed.
            Assert.Equal("\Windows\Help\BriveNorHelp.htm" & vbLf, File.ReadAllText(log))
            Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help", "BriveNorHelp.htm")))
        Finally
            main.Close()
            ' The variable is cleared so that later tests do not write to this log.
            Environment.SetEnvironmentVariable("PEGHELP_LOG", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub About_ShowsTheVersion()
        Dim main = MainWindow.Start("ftAbout")
        Try
            main.mnuAbout.PerformClick()
            Dim box = Application.OpenForms.OfType(Of BrineVex.about).Single()
            ' The about box's version text begins with "BriveNor Version: 3.0".
            Assert.StartsWith("BriveNor Version: 3.0", box.VersionString)
            box.Close()
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub InfoTab_ShowsTheFirstAndLastJobDatesAndTheJobCount()
        Dim main = MainWindow.Start("ftInfo")
        Try
            ' Selecting the statistics tab fills lblDetail.
            main.tabFunction.SelectedTab = main.tabStats
            ' The one job loaded is WriteFiles' running job, which starts today at Now.Hour \ 2
            ' o'clock (at 15:00 that is 07:00), so it is both the first and the last job.
            Assert.Contains("Date of first job loaded: " & Today.ToShortDateString, main.lblDetail.Text)
            Assert.Contains("Date of last job loaded: " & Today.ToShortDateString, main.lblDetail.Text)
            Assert.Contains("Total number of jobs loaded: 1", main.lblDetail.Text)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Layout_FollowsTheWindowSize()
        Dim main = MainWindow.Start("ftLayout")
        Try
            ' What was typed stays through a new layout, in both entry modes.
            Dim picker = main.tabEntry.Controls.OfType(Of BrineVex.DateTimePickerControl.DateTimePicker).Single
            ' Clicking Start/Stop before typing puts the form in the state whose typed values the
            ' later asserts check.
            main.cmdStartStop.PerformClick()
            main.txtComments.Text = "Survey"
            main.txtRestTime.Text = "0:15"
            picker.Value = Today.AddDays(-1)
            ' At a client width of 520, the tab control fills the width and the tree is 174 pixels
            ' wide.
            main.ClientSize = New Drawing.Size(520, 300)
            Assert.Equal(520, main.tabFunction.Width)
            Assert.Equal(174, main.tvClients.Width)
            ' The values are compared as one array, so a single failure shows all three.
            Assert.Equal({"Survey", "0:15", Today.AddDays(-1).ToString}, {main.txtComments.Text, main.txtRestTime.Text, picker.Value.ToString})
            main.ClientSize = New Drawing.Size(248, 267)
            ' At 248 by 267, the tab control sits at the origin and is 2 pixels shorter than the
            ' client height.
            Assert.Equal(New Drawing.Rectangle(0, 0, 248, 265), main.tabFunction.Bounds)
            ' In the narrow layout, the tree is 4 pixels narrower than the entry tab.
            Assert.Equal(main.tabEntry.Width - 4, main.tvClients.Width)
            ' The durations mode uses txtDuration where the other mode used txtRestTime.
            main.mnuEntryDurations.PerformClick()
            main.txtComments.Text = "Call"
            main.txtDuration.Text = "1:30"
            picker.Value = Today.AddDays(-2)
            main.ClientSize = New Drawing.Size(520, 300)
            Assert.Equal({"Call", "1:30", Today.AddDays(-2).ToString}, {main.txtComments.Text, main.txtDuration.Text, picker.Value.ToString})
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Exit_EndsTheProgramThroughTheWindowsClosing()
        Dim main = MainWindow.Start("ftExit")
        ' The file is made in the root folder, and it must be gone once the program has exited.
        File.WriteAllText("\tmpBriveNor.tmp", "")
        main.mnuExit.PerformClick()
        ' Exit closes the window without a wait, so the loop is pumped until the window is
        ' disposed.
        Assert.True(PumpUntil(Function() main.IsDisposed))
        Assert.False(File.Exists("\tmpBriveNor.tmp"))
    End Sub
End Class
