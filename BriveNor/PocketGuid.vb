''' <summary>
''' Makes the identifiers of new clients, projects, tasks and jobs.
''' </summary>
Public Class PocketGuid
    Public Shared Function NewGuid() As Guid
        Return Guid.NewGuid()
    End Function
End Class
