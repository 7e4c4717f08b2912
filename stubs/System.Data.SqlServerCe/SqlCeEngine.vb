' Stand-in for System.Data.SqlServerCe.SqlCeEngine (SQL Server CE): creates the database file, an empty SQLite database.
Imports Mono.Data.Sqlite

Public Class SqlCeEngine
    Private ReadOnly connectionString As String

    Public Sub New(ByVal connectionString As String)
        Me.connectionString = connectionString
    End Sub

    Public Sub CreateDatabase()
        SqliteConnection.CreateFile(New SqliteConnectionStringBuilder(connectionString).DataSource)
    End Sub
End Class
