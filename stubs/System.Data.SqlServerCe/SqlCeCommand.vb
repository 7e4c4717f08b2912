' Stand-in for System.Data.SqlServerCe.SqlCeCommand (SQL Server CE). Runs the command on SQLite with its named
' parameters, after translating the SQL Server CE forms that SQLite writes otherwise: identity(1,1) keys, getdate()
' and dateadd(n|d, ...).
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class SqlCeCommand
    Public Property Connection As SqlCeConnection
    Public Property CommandText As String
    Public ReadOnly Property Parameters As New SqlCeParameterCollection

    Public Function ExecuteNonQuery() As Integer
        ' SQLite takes given values for its rowid keys at all times, so SET IDENTITY_INSERT has nothing to switch.
        If Regex.IsMatch(CommandText, "^\s*set\s+identity_insert\s", RegexOptions.IgnoreCase) Then Return -1
        Using cmd As SqliteCommand = Prepare()
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function ExecuteScalar() As Object
        Using cmd As SqliteCommand = Prepare()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function ExecuteReader() As SqlCeDataReader
        Return ExecuteReader(CommandBehavior.Default)
    End Function

    Public Function ExecuteReader(ByVal behavior As CommandBehavior) As SqlCeDataReader
        Return New SqlCeDataReader(Prepare().ExecuteReader(behavior))
    End Function

    Private Function Prepare() As SqliteCommand
        Dim cmd As New SqliteCommand(Translate(CommandText), Connection.Sqlite)
        For Each p As KeyValuePair(Of String, Object) In Parameters.Items
            cmd.Parameters.AddWithValue(p.Key, p.Value)
        Next
        Return cmd
    End Function

    ' Translates outside the quoted literals only, which Split keeps at the odd places.
    Private Shared Function Translate(ByVal sql As String) As String
        Dim parts() As String = Regex.Split(sql, "('(?:[^']|'')*')")
        For i As Integer = 0 To parts.Length - 1 Step 2
            Dim s As String = parts(i)
            ' An identity key numbers new rows: in SQLite that is the rowid key.
            s = Regex.Replace(s, "\bint\s+identity\s*\(\s*1\s*,\s*1\s*\)\s+primary\s+key\b", "integer primary key autoincrement", RegexOptions.IgnoreCase)
            ' Local time now, in parentheses so that it also serves as a column default.
            s = Regex.Replace(s, "\bgetdate\s*\(\s*\)", "(datetime('now','localtime'))", RegexOptions.IgnoreCase)
            ' The date part becomes a string for the dateadd function below.
            s = Regex.Replace(s, "\bdateadd\s*\(\s*(n|d)\s*,", "dateadd('$1',", RegexOptions.IgnoreCase)
            parts(i) = s
        Next
        Return String.Join("", parts)
    End Function
End Class

' dateadd(part, number, date) of SQL Server CE for the parts n (minutes) and d (days).
<SqliteFunction(Name:="dateadd", Arguments:=3, FuncType:=FunctionType.Scalar)>
Friend Class DateAddFunction
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If IsDBNull(args(1)) OrElse IsDBNull(args(2)) Then Return DBNull.Value
        Dim d As DateTime = Convert.ToDateTime(args(2), Globalization.CultureInfo.InvariantCulture)
        Dim n As Double = Convert.ToDouble(args(1))
        If String.Equals(CStr(args(0)), "n", StringComparison.OrdinalIgnoreCase) Then
            d = d.AddMinutes(n)
        Else
            d = d.AddDays(n)
        End If
        Return d.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
