Imports System.IO
Imports System.Windows.Forms
Imports BriveNor

''' <summary>
''' Starts the program's main window as the program does, on files the test has written, and
''' answers the message boxes it shows (the trial notice at every start among them).
''' </summary>
Public Module MainWindow
    Public Const Docs As String = "\My Documents\"
    ''' <summary>The captions of the message boxes answered, in order.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The button the next message boxes are answered with.</summary>
    Public Answer As DialogResult = DialogResult.Yes
    Private WithEvents Answerer As New Timer With {.Interval = 50}
    Public Client As BriveNorData.ClientDetails, Project As BriveNorData.ProjectDetails
    Public Task As BriveNorData.TaskDetails, RunningJob As BriveNorData.JobDetails

    Private Sub Answerer_Tick(sender As Object, e As EventArgs) Handles Answerer.Tick
        For Each f As Form In Application.OpenForms
            If f.GetType.Name = "MessageBoxForm" Then
                Messages.Add(f.Text)
                f.DialogResult = Answer
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Runs the message loop until done is true or the time is up.</summary>
    Public Function PumpUntil(done As Func(Of Boolean), Optional seconds As Integer = 20) As Boolean
        Dim endAt = Now.AddSeconds(seconds)
        Do Until done() OrElse Now > endAt
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return done()
    End Function

    ''' <summary>
    ''' Writes a settings file naming name.bpf/.bjf with two clients, one with a project, a task
    ''' and a job running since this morning; more, if given, then changes them.
    ''' </summary>
    Public Sub WriteFiles(name As String, Optional more As Action(Of BriveNorData) = Nothing)
        For Each f In Directory.GetFiles(Docs, name & "*").Concat({Docs & "BriveNorSettings.xml"})
            File.Delete(f)
        Next
        BriveNorData.DataManager.StartInProgress = True
        Dim dm As New BriveNorData.DataManager, bc As New BriveNorData
        dm.InitializeSettings()
        Dim loaded As New Threading.AutoResetEvent(False)
        AddHandler dm.ProjectFileLoaded, Sub() loaded.Set()
        AddHandler dm.JobFileLoaded, Sub() loaded.Set()
        dm.ProjectFile = Docs & name & ".bpf"
        loaded.WaitOne(10000)
        dm.JobFile = Docs & name & ".bjf"
        loaded.WaitOne(10000)
        Client = New BriveNorData.ClientDetails With {.ClientID = Guid.NewGuid, .ClientName = "Acme", .ClientAddress = "", .ClientCountry = ""}
        bc.updateClient(Client, True)
        bc.updateClient(New BriveNorData.ClientDetails With {.ClientID = Guid.NewGuid, .ClientName = "Bolt", .ClientAddress = "", .ClientCountry = ""}, True)
        Project = New BriveNorData.ProjectDetails With {.ProjectID = Guid.NewGuid, .ClientID = Client.ClientID, .ProjectName = "Site", .ProjectManager = "", .BudgetHours = 10}
        bc.AddProject(Project)
        Task = New BriveNorData.TaskDetails With {.TaskID = Guid.NewGuid, .ProjectID = Project.ProjectID, .TaskName = "Design"}
        bc.AddTask(Task)
        RunningJob = New BriveNorData.JobDetails With {.JobID = Guid.NewGuid, .ParentID = Task.TaskID, .ParentType = BriveNorData.ObjectType.Task, .Description = "Drawing", .StartTime = Today.AddHours(Now.Hour \ 2), .JobStatus = BriveNorData.JobStatus.InProgress}
        bc.AddJob(RunningJob)
        If more IsNot Nothing Then more(bc)
        BriveNorData.DataManager.StartInProgress = False
        BriveNorData.DataManager.SaveSettings()
    End Sub

    ''' <summary>Starts the main window on the files of WriteFiles and waits until they have loaded.</summary>
    Public Function Start(name As String, Optional more As Action(Of BriveNorData) = Nothing) As BrineVex.frmMain
        WriteFiles(name, more)
        BriveNorData.DataManager.StartInProgress = True
        BriveNorData.ClearRunningJobList()
        BriveNorData.RunningNodes.Clear()
        BriveNorData.PausedJobs.Clear()
        Messages.Clear()
        Answer = DialogResult.Yes
        Answerer.Start()
        Dim main As New BrineVex.frmMain
        main.Show()
        PumpUntil(Function() Not BriveNorData.DataManager.StartInProgress)
        PumpUntil(Function() False, 1)
        Return main
    End Function
End Module
