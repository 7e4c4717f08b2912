' Stand-in for System.Data.SqlServerCe.SqlCeDataReader (SQL Server CE), reading the rows of a SQLite query.
Imports Mono.Data.Sqlite

Public Class SqlCeDataReader
    Private ReadOnly reader As SqliteDataReader

    Friend Sub New(ByVal reader As SqliteDataReader)
        Me.reader = reader
    End Sub

    ' A reader read to its end is closed: a SQL Server CE reader holds nothing open, while a
    ' pending SQLite statement would hold back the commit of later changes on the connection.
    Public Function Read() As Boolean
        If reader.Read() Then Return True
        reader.Close()
        Return False
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As Object
        Get
            Return reader(index)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return reader(name)
        End Get
    End Property

    Public ReadOnly Property FieldCount As Integer
        Get
            Return reader.FieldCount
        End Get
    End Property

    Public Function GetName(ByVal index As Integer) As String
        Return reader.GetName(index)
    End Function

    Public Sub Close()
        reader.Close()
    End Sub
End Class
