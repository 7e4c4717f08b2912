Imports System.IO
Imports Xunit

Public Class BriveNorClassTests
    ' The path of the older Unarchive form: an archived project is listed with its client until it is unarchived.
    ' Archiving names the project's client, so a project of the same name under another client stays current.
    <Fact>
    Public Sub ArchivedProjectIsListedUntilUnarchived()
        Dim briveNor As New brineVexClass.briveNorClass
        Dim tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim item As String = "Client " & tag & "|Project " & tag

        Assert.True(briveNor.CreateDatabaseStructure())
        Dim clientID As Integer = briveNor.AddClient("Client " & tag)
        Assert.NotEqual(0, clientID)
        briveNor.AddProject("Project " & tag, clientID, 40)
        briveNor.AddProject("Project " & tag, briveNor.AddClient("Other " & tag), 40)
        briveNor.ArchiveItem("Projects", "Project " & tag, "Client " & tag)
        Assert.Contains(item, ArchivedItems(briveNor))
        Assert.DoesNotContain("Other " & tag & "|Project " & tag, ArchivedItems(briveNor))

        briveNor.UnArchiveItem("Projects", "Project " & tag)
        Assert.DoesNotContain(item, ArchivedItems(briveNor))
    End Sub

    ' Export and import after a deletion has left a gap in the client keys: the running job still runs and keeps its task,
    ' project and client.
    <Fact>
    Public Sub ImportedExportKeepsEachRowWithItsParents()
        Dim briveNor As New brineVexClass.briveNorClass
        Dim tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)

        Assert.True(briveNor.CreateDatabaseStructure())
        briveNor.DeleteClient(briveNor.AddClient("Gone " & tag))
        Dim taskID As Integer = briveNor.AddTask(briveNor.AddProject("Project " & tag, briveNor.AddClient("Client " & tag), 40), "Task " & tag)
        briveNor.AddJob(taskID, "running", Now)
        Dim exportFile As String = Path.GetTempFileName()
        File.WriteAllText(exportFile, briveNor.ExportDatabase())
        briveNor.ImportDatabase(exportFile, True)
        File.Delete(exportFile)

        Dim job As brineVexClass.briveNorClass.JobDetails = briveNor.GetJobDetails(briveNor.GetRunningJobID())
        Assert.Equal("Client " & tag, job.ClientName)
        Assert.Equal("Project " & tag, job.ProjectName)
        Assert.Equal("Task " & tag, job.TaskName)
    End Sub

    ' Reads the list as Unarchive.LoadArchivedList does, as "client|project".
    Private Shared Function ArchivedItems(ByVal briveNor As brineVexClass.briveNorClass) As List(Of String)
        Dim items As New List(Of String)
        Dim dr = briveNor.ListArchivedItems
        Do While dr.Read
            items.Add(CType(dr.Item("clientname"), String) & "|" & CType(dr.Item("Projname"), String))
        Loop
        dr.Close()
        Return items
    End Function
End Class
