' Stand-in for System.Data.SqlServerCe.SqlCeConnection (SQL Server CE), handing on to SQLite through Mono.Data.Sqlite.
' "Data Source=..." names the database file; under MONO_IOMAP=all a device path such as \My Documents\x.sdf maps
' to /My Documents/x.sdf, as it does for System.IO.
Imports Mono.Data.Sqlite

Public Class SqlCeConnection
    Friend ReadOnly Sqlite As SqliteConnection

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(DateAddFunction))
    End Sub

    Public Sub New(ByVal connectionString As String)
        Sqlite = New SqliteConnection(connectionString)
    End Sub

    Public Sub Open()
        Sqlite.Open()
    End Sub

    Public Sub Close()
        Sqlite.Close()
    End Sub
End Class
