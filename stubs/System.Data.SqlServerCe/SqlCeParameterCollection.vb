' Stand-in for System.Data.SqlServerCe.SqlCeParameterCollection (SQL Server CE): the named values of a command,
' which SqlCeCommand hands on to SQLite.
Public Class SqlCeParameterCollection
    Friend ReadOnly Items As New List(Of KeyValuePair(Of String, Object))

    Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
        Items.Add(New KeyValuePair(Of String, Object)(parameterName, value))
    End Sub

    Public Sub Clear()
        Items.Clear()
    End Sub
End Class
