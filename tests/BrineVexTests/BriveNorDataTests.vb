Imports System.IO
Imports BriveNor
Imports Xunit

' The data layer keeps Shared state and fixed paths, so every test in the assembly runs serially.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The data layer's jobs, called as frmMain calls them: a BriveNorData for the work and a
''' DataManager whose Loaded events tell when a file is ready.
''' </summary>
Public Class BriveNorDataTests
    ''' <summary>
    ''' Device-style folder where the settings, project and job files of every test are written and
    ''' deleted.
    ''' </summary>
    Private Const Docs As String = "\My Documents\"
    Private ReadOnly BClass As New BriveNorData
    Private WithEvents DataMan As New BriveNorData.DataManager
    ''' <summary>
    ''' Starts unsignalled; each Loaded event releases one WaitOne and then resets itself, so Open
    ''' waits once per file.
    ''' </summary>
    Private ReadOnly Loaded As New Threading.AutoResetEvent(False)

    Private Shared ReadOnly Property Settings As BriveNorData.UserPreferences
        Get
            Return BriveNorData.DataManager.Settings
        End Get
    End Property

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every one; File.Delete is
    ''' silent when the file is missing.
    ''' </summary>
    Public Sub New()
        ' Each test starts from the default settings, with settings writes held back.
        BriveNorData.DataManager.StartInProgress = True
        File.Delete(Docs & "BriveNorSettings.xml")
        DataMan.InitializeSettings()
    End Sub

    Private Sub OnLoaded() Handles DataMan.ProjectFileLoaded, DataMan.JobFileLoaded
        Loaded.Set()
    End Sub

    ''' <summary>Opens (or creates) name.bpf and then name.bjf, as the program's handlers do.</summary>
    Private Sub Open(name As String)
        ' Drops a signal left over from an earlier load, so only this project file can end the
        ' wait below.
        Loaded.Reset()
        DataMan.ProjectFile = Docs & name & ".bpf"
        Assert.True(Loaded.WaitOne(10000), "ProjectFileLoaded")
        ' Assigned only after the project file has reported loaded; each wait fails the test with
        ' the event's name after 10 seconds.
        DataMan.JobFile = Docs & name & ".bjf"
        Assert.True(Loaded.WaitOne(10000), "JobFileLoaded")
    End Sub

    Private Sub OpenNew(name As String)
        ' Removes the named files and any month files that begin with the same name, so Open
        ' starts from nothing and creates them.
        For Each f In Directory.GetFiles(Docs, name & "*")
            File.Delete(f)
        Next
        Open(name)
    End Sub

    ''' <summary>
    ''' Builds one client, project and task linked by their IDs; the returned task leads back to the
    ''' rest through ProjectID and then ClientID.
    ''' </summary>
    Private Function AddTree() As BriveNorData.TaskDetails
        Dim c As New BriveNorData.ClientDetails With {.ClientID = Guid.NewGuid, .ClientName = "Acme", .ClientAddress = "1 Road", .ClientCountry = "NZ"}
        BClass.updateClient(c, True)
        Dim p As New BriveNorData.ProjectDetails With {.ProjectID = Guid.NewGuid, .ClientID = c.ClientID, .ProjectName = "Site", .ProjectManager = "Kim", .RateType = 1, .ProjectRate = 80, .BudgetHours = 12, .nonChargable = BriveNorData.ChargableType.PreSales}
        BClass.AddProject(p)
        Dim t As New BriveNorData.TaskDetails With {.TaskID = Guid.NewGuid, .ProjectID = p.ProjectID, .TaskName = "Design", .NonChargable = BriveNorData.ChargableType.Operational}
        BClass.AddTask(t)
        Return t
    End Function

    ''' <summary>
    ''' A completed 90-minute job under a task ID; the parent need not exist, as
    ''' Jobs_AddFinishUpdateAndList passes a fresh Guid.
    ''' </summary>
    Private Function AddJob(start As Date, parent As Guid, Optional text As String = "Coding") As Guid
        Dim j As New BriveNorData.JobDetails With {.JobID = Guid.NewGuid, .ParentID = parent, .ParentType = BriveNorData.ObjectType.Task, .Description = text, .StartTime = start, .EndTime = start.AddMinutes(90), .Duration = 90, .JobStatus = BriveNorData.JobStatus.Completed}
        BClass.AddJob(j)
        Return j.JobID
    End Function

    <Fact>
    Public Sub Settings_DefaultsWithoutFile_SavedFileReadsBack()
        Assert.Equal(BriveNorData.TimeDisplayOptions.TimeDisplay, Settings.DurationFormat)
        Assert.Equal(BriveNorData.TimeEntryMode.FullTimer, Settings.EntryMethod)
        Assert.Equal(6, Settings.JobDisplay)
        Assert.Equal(15, Settings.DefaultTimeBlockSize)
        Assert.Equal(2, Settings.MaxConcurrentTimedJobs)
        Assert.Equal("$"c, Settings.CurrencySymbol)
        Assert.Equal(DayOfWeek.Monday, Settings.FirstDayOfWeek)
        Assert.Equal(Docs & "BriveNor.bpf", Settings.ProjectFile)
        Try
            ' Writes are let through for the save only; Finally holds them back again even if a
            ' setter throws.
            BriveNorData.DataManager.StartInProgress = False
            Settings.DurationFormat = BriveNorData.TimeDisplayOptions.MinutesDisplay
            Settings.RoundingMethod = BriveNorData.RoundingMethod.Nearest
            Settings.AssumeDurationHours = False
            Settings.CurrencySymbol = "€"c
            Settings.WeekHours = "37.5"
            Settings.ProjectFile = Docs & "dtSet.bpf"
            BriveNorData.DataManager.SaveSettings()
        Finally
            BriveNorData.DataManager.StartInProgress = True
        End Try
        ' An unsaved change: reading the file back must replace it with the saved MinutesDisplay.
        Settings.DurationFormat = BriveNorData.TimeDisplayOptions.DecimalDisplay
        Call New BriveNorData.DataManager().InitializeSettings()
        Assert.Equal(BriveNorData.TimeDisplayOptions.MinutesDisplay, Settings.DurationFormat)
        Assert.Equal(BriveNorData.RoundingMethod.Nearest, Settings.RoundingMethod)
        Assert.False(Settings.AssumeDurationHours)
        Assert.Equal("€"c, Settings.CurrencySymbol)
        Assert.Equal("37.5", Settings.WeekHours)
        Assert.Equal(Docs & "dtSet.bpf", Settings.ProjectFile)
        ' GeneratorVersion is not set by this test, yet the file read back gives 3.0.
        Assert.Equal(3.0, Settings.GeneratorVersion)
    End Sub

    <Fact>
    Public Sub Settings_ValueThatCannotConvert_DefaultsUsedAndLoadedRaised()
        Dim rows = BriveNorData.DataManager.dsSettings.Tables("Settings")
        ' The table still holds the defaults loaded by the constructor; 7 is a whole number, but a
        ' quarter is not.
        rows.Select("SettingName='JobDisplay'")(0)("SettingValue") = "7"
        rows.Select("SettingName='DefaultTimeBlockSize'")(0)("SettingValue") = "a quarter"
        BriveNorData.DataManager.dsSettings.WriteXml(Docs & "BriveNorSettings.xml", XmlWriteMode.WriteSchema)
        Dim raised = 0
        ' Counts how often the load below raises the event, which must happen once even though the
        ' file's values are not used.
        AddHandler DataMan.SettingsFileLoaded, Sub() raised += 1
        DataMan.InitializeSettings()
        Assert.Equal(1, raised)
        Assert.False(Settings.SuspendWrite)
        ' JobDisplay is back to 6, not 7: one value that cannot convert sets aside the whole file,
        ' not just its own setting.
        Assert.Equal({6, 15}, {Settings.JobDisplay, Settings.DefaultTimeBlockSize})
    End Sub

    <Fact>
    Public Sub ProjectFile_NewFileIsWritten_WrittenFileReadsBack()
        OpenNew("dtProj")
        Assert.True(File.Exists(Docs & "dtProj.bpf"))
        Dim c As New BriveNorData.ClientDetails With {.ClientID = Guid.NewGuid, .ClientName = "Acme", .ClientAddress = "", .ClientCountry = ""}
        BClass.updateClient(c, True)
        ' With an empty DataSet and a cleared JobFile, both the Acme row and the job file name can
        ' only come back from the reload of dtProj.bpf.
        BriveNorData.DataManager.dsProjects = New DataSet
        Settings.JobFile = ""
        Loaded.Reset()
        DataMan.ProjectFile = Docs & "dtProj.bpf"
        Assert.True(Loaded.WaitOne(10000))
        Assert.Equal("Acme", BriveNorData.GetClientDetails(c.ClientID).ClientName)
        ' The job file is named after the project file: dtProj.bpf gives dtProj.bjf.
        Assert.Equal(Docs & "dtProj.bjf", Settings.JobFile)
    End Sub

    <Fact>
    Public Sub ClientsProjectsTasks_AddUpdateAndRead()
        OpenNew("dtTree")
        Dim t = AddTree()
        Dim p = BriveNorData.GetProjectDetails(t.ProjectID)
        ' Compared as Object arrays, element by element with Equals, so the types must match too:
        ' RateType is the Integer 1, ProjectRate the Double 80.0.
        Assert.Equal(New Object() {"Site", "Kim", 1, 80.0, 12.0, BriveNorData.ChargableType.PreSales}, New Object() {p.ProjectName, p.ProjectManager, p.RateType, p.ProjectRate, p.BudgetHours, p.nonChargable})
        Dim c = BriveNorData.GetClientDetails(p.ClientID)
        c.ClientName = "Acme Ltd"
        c.ClientCountry = "AU"
        ' Without the second argument the existing client is changed; the address set by AddTree
        ' stays and Archived is still False.
        BClass.updateClient(c)
        c = BriveNorData.GetClientDetails(p.ClientID)
        Assert.Equal(New Object() {"Acme Ltd", "1 Road", "AU", False}, New Object() {c.ClientName, c.ClientAddress, c.ClientCountry, c.Archived})
        Dim t2 = BClass.GetTaskDetails(t.TaskID)
        Assert.Equal(New Object() {"Design", t.ProjectID, BriveNorData.ChargableType.Operational}, New Object() {t2.TaskName, t2.ProjectID, t2.NonChargable})
    End Sub

    <Fact>
    Public Sub Jobs_AddFinishUpdateAndList()
        OpenNew("dtJobs")
        Dim parent = Guid.NewGuid
        Dim start = Today.AddHours(9)
        Dim running As New BriveNorData.JobDetails With {.JobID = Guid.NewGuid, .ParentID = parent, .ParentType = BriveNorData.ObjectType.Task, .Description = "Start", .StartTime = start, .JobStatus = BriveNorData.JobStatus.InProgress}
        BClass.AddJob(running)
        Assert.Equal(BriveNorData.JobStatus.InProgress, BClass.GetJobDetails(running.JobID).JobStatus)
        ' Finishing fills in the end time, the 45 minutes, the new description and 5 minutes of
        ' rest, and marks the job Completed.
        BClass.FinishJob(running.JobID, start.AddMinutes(45), 45, "Done", 5)
        Dim j = BClass.GetJobDetails(running.JobID)
        Assert.Equal(New Object() {start.AddMinutes(45), 45, "Done", 5, BriveNorData.JobStatus.Completed}, New Object() {j.EndTime, j.Duration, j.Description, j.Rest, j.JobStatus})
        j.StartTime = start.AddHours(1)
        j.EndTime = start.AddHours(3)
        j.Duration = 120
        j.nonChargable = BriveNorData.ChargableType.NonChargable
        BClass.UpdateJob(j)
        AddJob(start, Guid.NewGuid)
        ' Reopening reads the job file back, so the list below shows what was saved, not what is
        ' in memory.
        Open("dtJobs")
        Dim list = BClass.GetJobList("parentid='" & parent.ToString & "'")
        Assert.Equal(1, list.Count)
        Dim l As BriveNorData.JobDetails = list(1)
        Assert.Equal(New Object() {running.JobID, start.AddHours(1), start.AddHours(3), 120, BriveNorData.ChargableType.NonChargable}, New Object() {l.JobID, l.StartTime, l.EndTime, l.Duration, l.nonChargable})
        ' An empty filter lists both jobs: the one under parent and the job under a fresh Guid.
        Assert.Equal(2, BClass.GetJobList("").Count)
    End Sub

    <Fact>
    Public Sub Chargability_OfAJob_ReadFromTheJobFile()
        OpenNew("dtCharge")
        Dim j As New BriveNorData.JobDetails With {.JobID = Guid.NewGuid, .ParentID = Guid.NewGuid, .Description = "Demo", .StartTime = Now, .nonChargable = BriveNorData.ChargableType.PreSales}
        BClass.AddJob(j)
        Assert.Equal(BriveNorData.ChargableType.PreSales, BClass.isObjectNonChargable(BriveNorData.ObjectType.Job, j.JobID))
    End Sub

    <Fact>
    Public Sub RunningJobDetails_FoundByID_UnknownIDGivesNoJob()
        ' The running job list is Shared, so it is cleared before and after to leave no jobs to
        ' other tests.
        BriveNorData.ClearRunningJobList()
        Dim a As New BriveNorData.JobDetails With {.JobID = Guid.NewGuid, .Description = "A"}
        Dim b As New BriveNorData.JobDetails With {.JobID = Guid.NewGuid, .Description = "B"}
        BClass.AddToRunningJobList(a)
        BClass.AddToRunningJobList(b)
        Assert.Equal("A", BClass.GetRunningJobDetails(a.JobID.ToString).Description)
        ' An unknown ID gives back a JobDetails whose JobID is Guid.Empty rather than throwing.
        Assert.Equal(Guid.Empty, BClass.GetRunningJobDetails(Guid.NewGuid.ToString).JobID)
        BriveNorData.ClearRunningJobList()
    End Sub

    <Fact>
    Public Sub ArchivedItems_LeftOutWhenActiveOnly_UntilUnarchived()
        OpenNew("dtInactive")
        AddTree()
        BClass.ArchiveItem("Clients", "Acme")
        BClass.ArchiveItem("Projects", "Site")
        ' Rows(0) is the only client and project, as OpenNew started from empty files and AddTree
        ' added one of each.
        Dim clientRow = BriveNorData.DataManager.dsProjects.Tables("Clients").Rows(0)
        Dim projectRow = BriveNorData.DataManager.dsProjects.Tables("Projects").Rows(0)
        ' By default the row helpers leave archived rows out and give Nothing; passing False
        ' includes them.
        Assert.Null(BriveNorData.ClientFromRow(clientRow))
        Assert.Null(BriveNorData.ProjectFromRow(projectRow))
        Assert.True(BriveNorData.ClientFromRow(clientRow, False).Archived)
        BClass.UnArchiveItem(BriveNorData.ObjectType.Project, "Site")
        Assert.Equal("Site", BriveNorData.ProjectFromRow(projectRow).ProjectName)
    End Sub

    <Fact>
    Public Sub Durations_ParsedAndFormatted()
        Settings.AssumeDurationHours = False
        ' With AssumeDurationHours off, a bare number is minutes, a decimal is hours (1.5 × 60 =
        ' 90), 1:30 is 90 and blank is 0.
        Assert.Equal({90, 90, 90, 0}, {BriveNorData.DurationToMins("90"), BriveNorData.DurationToMins("1.5"), BriveNorData.DurationToMins("1:30"), BriveNorData.DurationToMins("")})
        Settings.AssumeDurationHours = True
        ' With it on, a bare number is hours: 2 × 60 = 120.
        Assert.Equal(120, BriveNorData.DurationToMins("2"))
        Assert.ThrowsAny(Of Exception)(Sub() BriveNorData.DurationToMins("soon"))
        Dim shown = Function(minutes As Integer)
                        Dim f = BriveNorData.FormatDuration(minutes)
                        Return f.FormatedDuration & " " & f.FormatString
                    End Function
        ' The default TimeDisplay writes h:mm with two-digit minutes: 125 is 2 hours and 5
        ' minutes, shown as 2:05.
        Assert.Equal({"1:30 hrs", "2:05 hrs", "2:00 hrs"}, {shown(90), shown(125), shown(120)})
        Settings.DurationFormat = BriveNorData.TimeDisplayOptions.DecimalDisplay
        ' 100 / 60 = 1.666..., shown to two places as 1.67.
        Assert.Equal("1.67 hrs", shown(100))
        Settings.DurationFormat = BriveNorData.TimeDisplayOptions.MinutesDisplay
        Assert.Equal("90 mins", shown(90))
    End Sub

    <Fact>
    Public Sub Archive_OldMonthsMoveToMonthFiles_JoinTheirFiles_AndComeBack()
        OpenNew("dtArc")
        Dim m = Today.AddMonths(-2)
        ' Month files take the job file's name plus the year and month as yyyyMM.
        Dim monthFile = Docs & "dtArc" & m.ToString("yyyyMM") & ".bjf"
        ' A job booked today, then one booked later for a date two months back.
        AddJob(Now, Guid.NewGuid, "Today")
        Dim old = AddJob(New Date(m.Year, m.Month, 10, 9, 0, 0), Guid.NewGuid, "Old")
        ' The job file as a run of the program two months ago would have left it.
        BriveNorData.DataManager.dsJobData.WriteXml(Docs & "dtArc.bjf", XmlWriteMode.WriteSchema)
        ' Loading moves the jobs of earlier months out to their month file, leaving only today's
        ' job in memory.
        Open("dtArc")
        Assert.True(File.Exists(monthFile))
        Dim left = BClass.GetJobList("")
        Assert.Equal(1, left.Count)
        Assert.Equal("Today", CType(left(1), BriveNorData.JobDetails).Description)
        ' A later job of that month, as an import brings it, joins the jobs already in its file.
        Dim later = AddJob(New Date(m.Year, m.Month, 20, 9, 0, 0), Guid.NewGuid, "Imported")
        ' Memory now holds today's job and the Imported one, but not Old, which is only in the
        ' month file.
        BriveNorData.DataManager.dsJobData.WriteXml(Docs & "dtArc.bjf", XmlWriteMode.WriteSchema)
        ' The second load moves Imported into the month file that already holds Old; both must
        ' come back below.
        Open("dtArc")
        Settings.MonthsFilesToOpen = 3
        DataMan.GetArchivedJobs()
        Assert.Equal("Old", BClass.GetJobDetails(old).Description)
        Assert.Equal("Imported", BClass.GetJobDetails(later).Description)
        Assert.Equal(3, BClass.GetJobList("").Count)
    End Sub

    <Fact>
    Public Sub ImportFrom_MergesClientsProjectsAndJobs()
        OpenNew("dtSrc")
        Dim t = AddTree()
        Dim job = AddJob(Now, t.TaskID, "Imported")
        Dim source = BriveNorData.DataManager.dsProjects.Copy()
        ' Copied because a DataTable can belong to only one DataSet; adding the original would
        ' throw.
        source.Tables.Add(BriveNorData.DataManager.dsJobData.Tables("Jobs").Copy())
        ' One file holding the project tables and the jobs together, in the form ImportFrom reads.
        source.WriteXml(Docs & "dtSrc.bdf", XmlWriteMode.WriteSchema)
        OpenNew("dtDst")
        DataMan.ImportFrom(Docs & "dtSrc.bdf")
        Open("dtDst")
        Dim p = BriveNorData.GetProjectDetails(t.ProjectID)
        Assert.Equal("Acme", BriveNorData.GetClientDetails(p.ClientID).ClientName)
        Assert.Equal("Site", p.ProjectName)
        ' Older chargability values arrive as NonChargable.
        Assert.Equal(BriveNorData.ChargableType.NonChargable, BClass.GetTaskDetails(t.TaskID).NonChargable)
        Assert.Equal("Imported", BClass.GetJobDetails(job).Description)
    End Sub

    <Fact>
    Public Sub ValidateTimes_RoundsOutwardsAndMeasures()
        ' Expand rounds the start back and the end forward to the 15-minute default block.
        Settings.RoundingMethod = BriveNorData.RoundingMethod.Expand
        Dim d As New Date(2025, 3, 2)
        Dim v = BClass.ValidateTimes(d, d, "9", "07", "10", "08", "0:15")
        ' 9:07 becomes 9:00 and 10:08 becomes 10:15 (615 minutes after midnight); the duration is
        ' 615 − 540 = 75, with the 15 minutes of rest reported separately.
        Assert.Equal(New Object() {d.AddHours(9), d.AddMinutes(615), 75, 15, True}, New Object() {v.StartTime, v.EndTime, v.Duration, v.RestTime, v.isCompleteStartStop})
        v = BClass.ValidateTimes(d, d, "9", "07", "", "", "")
        ' With no end time only the start is rounded, to 540 minutes (9:00); the duration is 0 and
        ' the entry is not complete.
        Assert.Equal(New Object() {d.AddMinutes(540), 0, False}, New Object() {v.StartTime, v.Duration, v.isCompleteStartStop})
    End Sub

    <Fact>
    Public Sub ValidateTimes_EndBeforeStartOnSameDay_Raises()
        Dim d As New Date(2025, 3, 2)
        ' 10:00 to 9:00 on one date throws, with a message containing prior.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() BClass.ValidateTimes(d, d, "10", "00", "9", "00", ""))
        Assert.Contains("prior", ex.Message)
    End Sub

    <Fact>
    Public Sub RoundDateTime_FollowsMethodAndCarriesPastMidnight()
        Dim d As New Date(2025, 3, 2)
        Dim r = BClass.RoundDateTime(d, 9, 7)
        Assert.Equal(7, r.MinsAfterRounding)
        Settings.RoundingMethod = BriveNorData.RoundingMethod.Nearest
        Settings.DefaultTimeBlockSize = 20
        ' With 20-minute blocks, 9:10 lies exactly halfway and goes down to 0; 9:11 goes up to 20.
        Assert.Equal({0, 20}, {BClass.RoundDateTime(d, 9, 10).MinsAfterRounding, BClass.RoundDateTime(d, 9, 11).MinsAfterRounding})
        Settings.RoundingMethod = BriveNorData.RoundingMethod.Expand
        Settings.DefaultTimeBlockSize = 15
        r = BClass.RoundDateTime(d, 23, 55, BriveNorData.RoundingDirection.Forwards)
        ' 23:55 rounded forwards to a 15-minute block passes midnight: the next day at 0:00.
        Assert.Equal(New Object() {d.AddDays(1), 0, 0}, New Object() {r.DateAfterRounding, r.HourAfterRounding, r.MinsAfterRounding})
    End Sub

    <Fact>
    Public Sub GenerateJobString_FollowsJobDisplayBits()
        Dim j As New BriveNorData.JobDetails With {.StartTime = New Date(2025, 10, 25, 9, 0, 0), .Description = "Coding"}
        ' The shown duration is the second argument less the third: 120 − 30 = 90, written 1:30,
        ' after the date under the default JobDisplay of 6.
        Assert.Equal("25 Oct (1:30 hrs) ", BClass.GenerateJobString(j, 120, 30))
        Settings.JobDisplay = 7
        Assert.Equal("25 Oct - Coding (1:30 hrs) ", BClass.GenerateJobString(j, 120, 30))
        Settings.JobDisplay = 4
        ' 4 shows only the duration; 10 − 30 is below zero and is shown as 0:00.
        Assert.Equal("0:00 hrs", BClass.GenerateJobString(j, 10, 30))
        Settings.JobDisplay = 0
        ' 0 puts date and duration side by side, without brackets or a trailing space.
        Assert.Equal("25 Oct 1:30 hrs", BClass.GenerateJobString(j, 90, 0))
    End Sub
End Class
