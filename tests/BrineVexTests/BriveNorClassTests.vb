Imports Xunit

Public Class BriveNorClassTests
    ' The path of the older Unarchive form: an archived project is listed with its client until it is unarchived.
    <Fact>
    Public Sub ArchivedProjectIsListedUntilUnarchived()
        Dim briveNor As New brineVexClass.briveNorClass
        Dim tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim item As String = "Client " & tag & "|Project " & tag

        Assert.True(briveNor.CreateDatabaseStructure())
        Dim clientID As Integer = briveNor.AddClient("Client " & tag)
        Assert.NotEqual(0, clientID)
        briveNor.AddProject("Project " & tag, clientID, 40)
        briveNor.ArchiveItem("Projects", "Project " & tag)
        Assert.Contains(item, ArchivedItems(briveNor))

        briveNor.UnArchiveItem("Projects", "Project " & tag)
        Assert.DoesNotContain(item, ArchivedItems(briveNor))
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
