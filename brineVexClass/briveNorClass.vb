''' <summary>
''' Keeps a time-tracking store in a local SQL Server Compact file: clients own projects, projects
''' own tasks, and tasks own jobs, which are timed work entries, alongside a name/value settings
''' table. All instances share one static connection and one static command, so each call overwrites
''' the command text and clears any parameters it added. CreateDatabaseStructure must run first,
''' because it binds the command to the connection and opens it; closeDB closes it again. The list
''' and report methods hand back readers that are still open on the shared command, and closing them
''' is left to the caller. ExportDatabase writes every table as insert statements, and
''' ImportDatabase replays them into a freshly created file.
''' </summary>
Public Class briveNorClass
    ''' <summary>
    ''' The file path is taken from this string by removing "Data Source=", both for the existence
    ''' check at startup and for the delete during an import.
    ''' </summary>
    Const dbSource As String = "Data Source=\My Documents\briveNor.sdf"
    Private Shared sqlCon As New SqlServerCe.SqlCeConnection(dbSource)
    Private Shared sqlCmd As New SqlServerCe.SqlCeCommand
    ''' <summary>
    ''' Set in the constructor and written into the header line of every export.
    ''' </summary>
    Public DLLVersion As Object
    ''' <summary>
    ''' Filled by GetJobDetails from a job row joined to its task, project and client.
    ''' </summary>
    Public Structure JobDetails
        Public JobID As Int32
        Public ClientName As String
        Public ClientID As Int32
        Public ProjectName As String
        Public ProjectID As Int32
        Public TaskName As String
        Public TaskID As Int32
        ''' <summary>
        ''' Held as a whole number although the projects column is money, so reading it in
        ''' GetJobDetails converts the value.
        ''' </summary>
        Public Rate As Int32
        Public Comment As String
        Public StartTime As DateTime
        Public EndTime As DateTime
        ''' <summary>
        ''' Minutes, the same unit that AddDurationJob passes to dateadd(n, ...).
        ''' </summary>
        Public Duration As Int32
    End Structure
    Public Sub New()
        DLLVersion = "0.94"
    End Sub

    ''' <summary>
    ''' Opens the shared connection and, only when the file did not exist yet, creates it with all
    ''' five tables; an existing file is opened as it stands.
    ''' </summary>
    Public Function CreateDatabaseStructure(Optional ByVal CreateDefaultSettings As Boolean = True) As Boolean
        Dim bSuccess As Boolean = False
        ' From here on a failing statement is passed over and the next one runs, so reaching the
        ' end returns True even if an individual step failed.
        On Error Resume Next
        Dim bNew As Boolean
        Dim sqlceng As New SqlServerCe.SqlCeEngine(dbSource)
        ' If the engine cannot be constructed, the function leaves with its default result of
        ' False before touching the file.
        If Err.Number <> 0 Then Exit Function
        bSuccess = False
        bNew = False
        ' Every other method runs on this command, so it has no connection until this line has
        ' run.
        sqlCmd.Connection = sqlCon
        If Not (System.IO.File.Exists(Replace(dbSource, "Data Source=", ""))) Then
            sqlceng.CreateDatabase()
            bNew = True
        End If

        sqlCon.Open()
        If bNew = True Then
            'create clients table
            sqlCmd.CommandText = "create table clients (clientid int identity(1,1) primary key, clientname nvarchar(50), archived bit default(0))"
            sqlCmd.ExecuteNonQuery()

            'create projects table
            sqlCmd.CommandText = "create table projects (projid int identity(1,1) primary key, clientid int,projname nvarchar(50), rate money, archived bit default(0))"
            sqlCmd.ExecuteNonQuery()

            'create tasks table
            sqlCmd.CommandText = "create table tasks (taskid int identity(1,1) primary key, projid int,taskname nvarchar(50))"
            sqlCmd.ExecuteNonQuery()

            'create jobs table
            sqlCmd.CommandText = "create table jobs (jobid int identity(1,1) primary key, taskid int, comment nvarchar(50), starttime datetime default getdate(),endtime datetime, duration int default 0, jobstatus int default 0, resttime int default 0)"
            ' A job whose endtime is null counts as running; GetRunningJobID looks for exactly
            ' these rows.
            sqlCmd.ExecuteNonQuery()

            'create settings table
            sqlCmd.CommandText = "create table settings (szName nvarchar(15) primary key, szValue nvarchar(50))"
            ' szName is the primary key, and SaveSetting relies on this: a second insert for the
            ' same name fails and is turned into an update.
            sqlCmd.ExecuteNonQuery()

            ' ImportDatabase passes False so that the Settings rows in the export can be inserted
            ' without clashing with the default rows.
            If CreateDefaultSettings = True Then
                'settings.
                'Days To Display
                SaveSetting("DaysToDisplay", 7)
                'default job ordering
                SaveSetting("OrderBy", 0)
                'Duration format
                SaveSetting("DurationFormat", "Time (e.g. 1:30)")
            End If

        End If
        bSuccess = True
        CreateDatabaseStructure = bSuccess
    End Function
    ''' <summary>
    ''' Closes the shared connection; nothing is returned.
    ''' </summary>
    Public Function closeDB()
        sqlCon.Close()
    End Function
    ''' <summary>
    ''' Works as an upsert: the insert is tried first, and if it fails, for example on the duplicate
    ''' key, the value is updated instead. SaveSetting("DaysToDisplay", 14) on an existing row fails
    ''' the insert and then sets szValue to '14'. Every value is stored as text.
    ''' </summary>
    Public Sub SaveSetting(ByVal szSettingName As String, ByVal szSettingValue As Object)
        sqlCmd.CommandText = "insert into settings (szName,szValue) values ('" & EscapeSql(szSettingName) & "','" & EscapeSql(szSettingValue) & "')"

        Try
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            sqlCmd.CommandText = "update settings set szValue='" & EscapeSql(szSettingValue) & "' where szname='" & EscapeSql(szSettingName) & "'"
            sqlCmd.ExecuteNonQuery()
        End Try
    End Sub
    ''' <summary>
    ''' Matches with like, so % or _ in the name act as wildcards, and the first matching row's
    ''' value is returned. The setting must exist, because reading Item after a Read that found no
    ''' row raises an exception.
    ''' </summary>
    Public Function GetSetting(ByVal szSettingName As String)
        'look up setting value by setting name

        sqlCmd.CommandText = "select szValue from settings where szName like '" & EscapeSql(szSettingName) & "'"
        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        Dim Value As Object

        sqlRdr = sqlCmd.ExecuteReader
        sqlRdr.Read()
        Value = sqlRdr.Item(0)
        sqlRdr.Close()
        GetSetting = Value

    End Function
    ''' <summary>
    ''' Returns 0 and shows a message when the name is already taken. Otherwise it inserts the
    ''' client and reads the new id back by name, which works because the duplicate check keeps
    ''' client names unique.
    ''' </summary>
    Public Function AddClient(ByVal ClientName As String) As Integer
        'insert a new client record to the database and return its client id
        sqlCmd.CommandText = "select count(*) as total from clients where clientname='" & EscapeSql(ClientName) & "'"
        Dim ClientCount As Integer
        ClientCount = sqlCmd.ExecuteScalar
        Dim ClientID As Integer
        Dim sqlRdr As SqlServerCe.SqlCeDataReader

        ' A nonzero count is treated as True.
        If ClientCount Then
            MsgBox("A client with this name already exists, please enter a new name", MsgBoxStyle.Critical, "Duplicate Record")
        Else

            sqlCmd.CommandText = "insert into clients(clientname) values ('" & EscapeSql(ClientName) & "')"
            sqlCmd.ExecuteNonQuery()

            sqlCmd.CommandText = "select clientid from clients where clientname='" & EscapeSql(ClientName) & "'"

            sqlRdr = sqlCmd.ExecuteReader
            While sqlRdr.Read
                ClientID = sqlRdr.Item(0)
            End While
            sqlRdr.Close()
        End If
        AddClient = ClientID

    End Function

    ''' <summary>
    ''' Names only have to be unique within one client. On a duplicate the result is the unset
    ''' Object, Nothing, rather than 0.
    ''' </summary>
    Public Function AddProject(ByVal ProjectName As String, ByVal ClientParentID As Integer, ByVal ProjectChargeRate As Integer)
        'insert a new project into the database related to a specific client record and return its project id
        sqlCmd.CommandText = "select count(*) as total from projects where projname='" & EscapeSql(ProjectName) & "' and clientid=" & ClientParentID

        Dim ProjectCount As Integer
        ProjectCount = sqlCmd.ExecuteScalar
        Dim ProjectID As Object

        If ProjectCount Then
            MsgBox("A project with this name already exists for this client. Please enter a new name", MsgBoxStyle.Critical, "Duplicate Record")
        Else
            Dim sqlRdr As SqlServerCe.SqlCeDataReader

            ' The integer rate goes into the money column unquoted.
            sqlCmd.CommandText = "insert into projects (clientid,projname,rate) values (" & ClientParentID & ",'" & EscapeSql(ProjectName) & "'," & ProjectChargeRate & ")"
            sqlCmd.ExecuteNonQuery()

            sqlCmd.CommandText = "select projid from projects where projname='" & EscapeSql(ProjectName) & "' and clientid=" & ClientParentID
            sqlRdr = sqlCmd.ExecuteReader
            While sqlRdr.Read
                ProjectID = sqlRdr.Item(0)
            End While
            sqlRdr.Close()
        End If
        AddProject = ProjectID
    End Function

    ''' <summary>
    ''' Task names only have to be unique within one project. On a duplicate the result is Nothing,
    ''' and otherwise the new id is looked up by name and project.
    ''' </summary>
    Public Function AddTask(ByVal ProjectID As Integer, ByVal TaskName As String)
        'insert a new task into the database related to a specific project record and return its task id

        sqlCmd.CommandText = "select count(*) as total from tasks where taskname='" & EscapeSql(TaskName) & "' and projid=" & ProjectID
        Dim TaskCount As Integer
        Dim TaskID As Object
        TaskCount = sqlCmd.ExecuteScalar

        If TaskCount Then
            MsgBox("A task with this name already exists for this project. Please enter a new name", MsgBoxStyle.Critical, "Duplicate Record")
        Else
            Dim sqlRdr As SqlServerCe.SqlCeDataReader
            sqlCmd.CommandText = "insert into tasks (projid,taskname) values (" & ProjectID & ",'" & EscapeSql(TaskName) & "')"
            sqlCmd.ExecuteNonQuery()

            sqlCmd.CommandText = "select taskid from tasks where taskname='" & EscapeSql(TaskName) & "' and projid=" & ProjectID
            sqlRdr = sqlCmd.ExecuteReader
            While sqlRdr.Read
                TaskID = sqlRdr.Item(0)
            End While
            sqlRdr.Close()
        End If
        AddTask = TaskID
    End Function

    'returns a list of client records
    Public Function GetClientList() As SqlServerCe.SqlCeDataReader

        ' Archived clients are left out. The reader stays open on the shared command.
        sqlCmd.CommandText = "select * from clients where archived = 0"
        GetClientList = sqlCmd.ExecuteReader(CommandBehavior.SingleResult)

    End Function

    'returns a list of project records for a specified client id
    Public Function GetProjectList(ByVal ClientID As Integer) As SqlServerCe.SqlCeDataReader
        ' Only this client's active projects are returned.
        sqlCmd.CommandText = "select * from projects where clientid=" & ClientID & " and archived =0"
        GetProjectList = sqlCmd.ExecuteReader(CommandBehavior.SingleResult)

    End Function

    'returns a list of task records for the specified project id
    Public Function GetTaskList(ByVal ProjectID As Integer) As SqlServerCe.SqlCeDataReader
        sqlCmd.CommandText = "select * from tasks where projid=" & ProjectID
        GetTaskList = sqlCmd.ExecuteReader(CommandBehavior.SingleResult)

    End Function

    'get the numeric ID of the client's name (0 if non-existant)
    Public Function GetClientID(ByVal ClientName As String) As Integer
        ' The Integer starts at 0 and stays 0 when no row matches.
        Dim ClientID As Integer
        sqlCmd.CommandText = "select clientid from clients where clientname='" & EscapeSql(ClientName) & "'"
        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        sqlRdr = sqlCmd.ExecuteReader(CommandBehavior.SingleRow)
        While sqlRdr.Read
            ClientID = sqlRdr.Item(0)
        End While
        sqlRdr.Close()
        GetClientID = ClientID
    End Function
    'gets the numeric ID of the project's name (0 if nonexistant for that client)
    Public Function GetProjectID(ByVal ClientID As Integer, ByVal ProjectName As String) As Integer
        Dim ProjectID As Integer
        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        sqlCmd.CommandText = "select projid from projects where clientid=" & ClientID & " and projname='" & EscapeSql(ProjectName) & "'"
        sqlRdr = sqlCmd.ExecuteReader(CommandBehavior.SingleRow)
        While sqlRdr.Read
            ProjectID = sqlRdr.Item(0)
        End While
        sqlRdr.Close()
        GetProjectID = ProjectID
    End Function
    'same as above, for tasks
    Public Function GetTaskID(ByVal ClientName As String, ByVal ProjectName As String, ByVal TaskName As String) As Integer
        Dim ClientID, ProjectID As Integer
        Dim TaskID As Integer
        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        ClientID = GetClientID(ClientName)
        ProjectID = GetProjectID(ClientID, ProjectName)
        sqlCmd.CommandText = "select taskid from tasks where projid=" & ProjectID & " and taskname='" & EscapeSql(TaskName) & "'"
        sqlRdr = sqlCmd.ExecuteReader
        While (sqlRdr.Read)
            TaskID = sqlRdr.Item(0)
        End While
        sqlRdr.Close()
        GetTaskID = TaskID
    End Function

    'creates a running job record for the database using the TaskID passed from the recording form, task ID can be used to find the project record by which a rate can be determined
    Public Sub AddJob(ByVal TaskID As Integer, ByVal comment As String, ByVal StartTime As DateTime)
        sqlCmd.CommandText = "insert into jobs (taskid,comment,starttime) values (" & TaskID & ",@comment,'" & toSQLDate(StartTime) & "')"
        sqlCmd.Parameters.AddWithValue("@comment", comment)
        sqlCmd.ExecuteNonQuery()
        ' The parameter is cleared so that @comment is not carried into the next query on the
        ' shared command.
        sqlCmd.Parameters.Clear()

    End Sub

    ''' <summary>
    ''' Records a job that is already finished. The end time is worked out in SQL as start plus
    ''' duration minutes, so a 09:15 start with a duration of 90 gets 10:45. The returned id is the
    ''' highest jobid in the table after the insert.
    ''' </summary>
    Public Function AddDurationJob(ByVal TaskID As Integer, ByVal comment As String, ByVal starttime As DateTime, ByVal duration As Integer) As Integer
        'create a closed job for a specific period of time (based on a start time plus minutes)
        sqlCmd.CommandText = "Insert into jobs (taskid, comment, starttime,endtime,duration) " & _
            "values (" & TaskID & ",@comment,'" & toSQLDate(starttime) & "',dateadd(n," & duration & ",'" & toSQLDate(starttime) & "')," & duration & ")"
        sqlCmd.Parameters.AddWithValue("@comment", comment)
        sqlCmd.ExecuteNonQuery()
        sqlCmd.Parameters.Clear()
        sqlCmd.CommandText = "select max(jobid) jobid from jobs"
        Dim NewJobID As Integer
        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        sqlRdr = sqlCmd.ExecuteReader
        While sqlRdr.Read
            NewJobID = sqlRdr.Item(0)
        End While
        sqlRdr.Close()
        AddDurationJob = NewJobID

    End Function

    'closes a job record - matching the passed jobid
    Public Sub FinishJob(ByVal Jobid As Integer, ByVal EndTime As DateTime, ByVal minDuration As Integer, ByVal szComments As String)
        ' Closes the job by setting its end time, duration and comment. Here the comment is
        ' escaped inline instead of being passed as a parameter.
        sqlCmd.CommandText = "update jobs set endtime = '" & toSQLDate(EndTime) & "', duration=" & minDuration & ", comment='" & EscapeSql(szComments) & "' where jobid=" & Jobid
        sqlCmd.ExecuteNonQuery()
    End Sub

    'edits an existing job to allow modification of a previously started job
    Public Sub UpdateJob(ByVal Jobid As Integer, ByVal StartTime As DateTime, ByVal EndTime As DateTime, ByVal szComment As String, ByVal minDuration As Integer)
        ' Rewrites both times, the duration and the comment of the job; the comment is passed as a
        ' parameter and cleared afterwards.
        sqlCmd.CommandText = "update jobs set starttime='" & toSQLDate(StartTime) & "', endtime='" & toSQLDate(EndTime) & "', comment=@comment, duration=" & minDuration & " where jobid=" & Jobid
        sqlCmd.Parameters.AddWithValue("@comment", szComment)
        sqlCmd.ExecuteNonQuery()
        sqlCmd.Parameters.Clear()
    End Sub

    'gets the most recent unfinished job's jobid (used to halt timers on load)
    Public Function GetRunningJobID() As Integer
        ' Aggregating with max always yields a single row. That row holds NULL when no job is
        ' running, IsNumeric then fails, and the result is 0.
        Dim RunningJobID As Integer = 0
        sqlCmd.CommandText = "select max(jobid) from jobs where endtime is null"
        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        sqlRdr = sqlCmd.ExecuteReader(CommandBehavior.SingleRow)
        While (sqlRdr.Read)
            If IsNumeric(sqlRdr.Item(0)) Then
                RunningJobID = sqlRdr.Item(0)
            Else
                RunningJobID = 0
            End If
        End While
        sqlRdr.Close()
        GetRunningJobID = RunningJobID
    End Function

    'get a list of jobs between the relative dates provided (to -daysdiff from current date)
    Public Function GetJobList(ByVal TaskID As Integer, ByVal DaysDiff As Integer) As SqlServerCe.SqlCeDataReader
        ' A DaysDiff of 7 becomes dateadd(d,-7,getdate()), so the list holds this task's jobs that
        ' started in the last seven days, oldest first.
        sqlCmd.CommandText = "select * from jobs where taskid=" & TaskID & " and Starttime>=dateadd(d," & -(DaysDiff) & ",getdate()) order by starttime"

        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        ' On failure the error is shown in a message box and the returned reader is Nothing.
        Try
            sqlRdr = sqlCmd.ExecuteReader()
        Catch Ex As Exception
            MsgBox("The following error occurred: " & vbNewLine & Ex.Message, MsgBoxStyle.Critical, "Error getting JobList")
        End Try

        GetJobList = sqlRdr
    End Function

    'Get a list of jobs between two specified dates with rates and client/task/project information
    Public Function GetJobReport(ByVal DateStart As Date, ByVal DateEnd As Date, ByVal ClientFilter As String, ByVal ProjectFilter As String, Optional ByVal groupJobs As Boolean = False) As SqlServerCe.SqlCeDataReader
        ' An empty filter becomes "%", so the like test below matches every name.
        If ProjectFilter = "" Then ProjectFilter = "%"
        If ClientFilter = "" Then ClientFilter = "%"
        ' Jobs under archived projects or clients are left out. Both bounds are formatted to the
        ' minute and are inclusive, and the filters go through like, so they may hold wildcards.
        sqlCmd.CommandText = "select jobs.comment,jobs.starttime, jobs.duration, jobs.endtime," & _
            "tasks.projid,tasks.taskname,projects.projid,projects.projname, projects.rate, clients.clientid,clients.clientname" & _
            " from jobs" & _
            " inner join tasks on jobs.taskid=tasks.taskid" & _
            " inner join projects on tasks.projid=projects.projid" & _
            " inner join clients on clients.clientid=projects.clientid" & _
            " where projects.archived=0 and clients.archived=0 and starttime>='" & toSQLDate(DateStart) & "'" & _
            " and starttime<='" & toSQLDate(DateEnd) & "' and clientname like '" & EscapeSql(ClientFilter) & "' and projname like '" & EscapeSql(ProjectFilter) & "' order by starttime"

        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        Try
            sqlRdr = sqlCmd.ExecuteReader()
        Catch Ex As Exception
            MsgBox("The following error occurred: " & vbNewLine & Ex.Message, MsgBoxStyle.Critical, "Error getting JobList")
        End Try
        GetJobReport = sqlRdr
    End Function

    'get a single job's details - used for editing (job id obtained from jobs report listview tag property)
    Public Function GetJobDetails(ByVal JobID As Integer) As JobDetails
        sqlCmd.CommandText = "select jobs.*,tasks.projid,tasks.taskname,projects.projid,projects.projname, projects.rate, clients.clientid,clients.clientname" & _
            " from jobs inner join tasks on jobs.taskid=tasks.taskid inner join projects on tasks.projid=projects.projid" & _
            " inner join clients on clients.clientid=projects.clientid where jobid=" & JobID

        ' When no row matches, the structure keeps its defaults, including JobID 0.
        Dim jd As JobDetails

        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        sqlRdr = sqlCmd.ExecuteReader(CommandBehavior.SingleRow)
        While sqlRdr.Read
            jd.JobID = JobID
            jd.TaskID = sqlRdr.Item("TaskID")
            jd.TaskName = sqlRdr.Item("TaskName")
            jd.ProjectID = sqlRdr.Item("ProjID")
            jd.ProjectName = sqlRdr.Item("projName")
            jd.Rate = sqlRdr.Item("rate")
            jd.ClientID = sqlRdr.Item("clientid")
            jd.ClientName = sqlRdr.Item("ClientName")
            jd.Comment = sqlRdr.Item("Comment")
            jd.StartTime = sqlRdr.Item("StartTime")
            ' A running job has no end yet, so the current time is filled in to give an edit form
            ' a value.
            If IsDBNull(sqlRdr.Item("endtime")) Then
                jd.EndTime = Now
            Else
                jd.EndTime = sqlRdr.Item("EndTime")
            End If
            jd.Duration = sqlRdr.Item("Duration")

        End While

        sqlRdr.Close()
        GetJobDetails = jd

    End Function
    'delete a task record from the database, related to the passed taskid
    Public Sub DeleteTask(ByVal taskid As Integer)
        ' Removes the task's jobs one by one through DeleteJob, then the task itself.
        sqlCmd.CommandText = "select jobid from jobs where taskid=" & taskid
        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        sqlRdr = sqlCmd.ExecuteReader()
        'the keys are read first, so the deletes below have the command to themselves
        Dim ids As New ArrayList
        While sqlRdr.Read
            ids.Add(sqlRdr.Item(0))
        End While
        sqlRdr.Close()
        For Each id As Object In ids
            DeleteJob(id)
        Next
        sqlCmd.CommandText = "delete from tasks where taskid=" & taskid
        sqlCmd.ExecuteNonQuery()
    End Sub
    'delete a job record from the database
    Public Sub DeleteJob(ByVal jobid As Integer)
        sqlCmd.CommandText = "delete from jobs where jobid=" & jobid
        sqlCmd.ExecuteNonQuery()
    End Sub
    'delete a project record from the database, related to the passed projectid
    Public Sub DeleteProject(ByVal ProjectID As Integer)
        ' Cascades downwards: each task is removed through DeleteTask, which first removes its
        ' jobs, and then the project row.
        sqlCmd.CommandText = "select taskid from tasks where projid=" & ProjectID
        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        sqlRdr = sqlCmd.ExecuteReader()
        ' The ids are collected before the reader closes, because DeleteTask replaces the shared
        ' command's text.
        Dim ids As New ArrayList
        While sqlRdr.Read
            ids.Add(sqlRdr.Item(0))
        End While
        sqlRdr.Close()
        For Each id As Object In ids
            DeleteTask(id)
        Next
        sqlCmd.CommandText = "delete from projects where projid=" & ProjectID
        sqlCmd.ExecuteNonQuery()
    End Sub
    'delete a client record from the database, related to the passed clientid
    Public Sub DeleteClient(ByVal ClientID As Integer)
        ' The top of the cascade: every project goes through DeleteProject, which removes their
        ' tasks and jobs, and then the client row is deleted.
        sqlCmd.CommandText = "select projid from projects where clientid=" & ClientID
        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        sqlRdr = sqlCmd.ExecuteReader()
        Dim ids As New ArrayList
        While sqlRdr.Read
            ids.Add(sqlRdr.Item(0))
        End While
        sqlRdr.Close()
        For Each id As Object In ids
            DeleteProject(id)
        Next
        sqlCmd.CommandText = "delete from clients where clientid=" & ClientID
        sqlCmd.ExecuteNonQuery()
    End Sub
    'converts a date to a SQL usable string
    Public Function toSQLDate(ByVal dateString As Date) As String
        Dim intYear, intMonth, intDay, intHour, intmin As Integer
        intYear = DatePart(DateInterval.Year, dateString)
        intMonth = DatePart(DateInterval.Month, dateString)
        If intMonth < 10 Then
            toSQLDate = intYear & "-0" & intMonth
        Else
            toSQLDate = intYear & "-" & intMonth
        End If

        intDay = DatePart(DateInterval.Day, dateString)
        If intDay < 10 Then
            toSQLDate = toSQLDate & "-0" & intDay
        Else
            toSQLDate = toSQLDate & "-" & intDay
        End If
        intHour = DatePart(DateInterval.Hour, dateString)
        If intHour < 10 Then
            toSQLDate = toSQLDate & " 0" & intHour
        Else
            toSQLDate = toSQLDate & " " & intHour
        End If
        intmin = DatePart(DateInterval.Minute, dateString)
        If intmin < 10 Then
            toSQLDate = toSQLDate & ":0" & intmin
        Else
            toSQLDate = toSQLDate & ":" & intmin
        End If
    End Function
    'converts a dateString from MM/dd/yyyy 24hhmm type to a datetime object
    Public Function fromSQLDate(ByVal dateValue As Object) As DateTime
        ' A Date passed in comes back unchanged, while a string is parsed by Convert using the
        ' current culture.
        Return (Convert.ToDateTime(dateValue))

    End Function

    'doubles single quotes so a value can be used inside a SQL string literal
    Private Function EscapeSql(ByVal Value As Object) As String
        ' Nothing and DBNull both become an empty string. Any other value is turned into text with
        ' each ' doubled, so it's becomes it''s.
        If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
        Return Replace(CStr(Value), "'", "''")
    End Function

    'Archive a project or client, removing them from the default list.  Retains historical data.
    Public Function ArchiveItem(ByVal Itemtype As String, ByVal Itemname As String, Optional ByVal ClientName As String = "") As Object
        Dim ItemField As String
        If Itemtype = "Clients" Then
            ItemField = "clientname"
        Else
            ItemField = "projname"
        End If
        sqlCmd.CommandText = "update " & Itemtype & " set archived=1 where " & ItemField & "='" & EscapeSql(Itemname) & "'"
        'a project name is unique only within its client
        If ClientName <> "" Then
            ' The client is looked up by name in a subquery, so only that client's project with
            ' this name is changed.
            sqlCmd.CommandText = sqlCmd.CommandText & " and clientid=(select clientid from clients where clientname=@ClientName)"
            sqlCmd.Parameters.AddWithValue("@ClientName", ClientName)
        End If
        sqlCmd.ExecuteNonQuery()
        sqlCmd.Parameters.Clear()

    End Function

    ''' <summary>
    ''' Mirrors ArchiveItem but sets archived back to 0, which makes the item show up in the lists
    ''' and reports again.
    ''' </summary>
    Public Function UnArchiveItem(ByVal Itemtype As String, ByVal Itemname As String, Optional ByVal ClientName As String = "") As Object
        'here for completeness - not used often
        Dim ItemField As String
        If Itemtype = "Clients" Then
            ItemField = "clientname"
        Else
            ItemField = "projname"
        End If
        sqlCmd.CommandText = "update " & Itemtype & " set archived=0 where " & ItemField & "='" & EscapeSql(Itemname) & "'"
        'a project name is unique only within its client
        If ClientName <> "" Then
            sqlCmd.CommandText = sqlCmd.CommandText & " and clientid=(select clientid from clients where clientname=@ClientName)"
            sqlCmd.Parameters.AddWithValue("@ClientName", ClientName)
        End If
        sqlCmd.ExecuteNonQuery()
        sqlCmd.Parameters.Clear()
    End Function
    'get a list of archived projects and clients
    Public Function ListArchivedItems() As SqlServerCe.SqlCeDataReader
        ' Returns archived projects of active clients, plus each archived client with an empty
        ' projname. The projects of an archived client therefore show up only through their
        ' client's row.
        sqlCmd.CommandText = "select clientname, projname from projects inner join clients on projects.clientid=clients.clientid where projects.archived=1 " & _
            "and clients.archived=0 " & _
            "     union select clientname,'' as projname from clients where archived=1"
        ListArchivedItems = sqlCmd.ExecuteReader()

    End Function
    'exports the current database into a string (sent as a text file)
    Public Function ExportDatabase() As String
        Dim szSQL, szExport As String
        Dim i, j, StartField As Integer
        Dim sqlRdr As SqlServerCe.SqlCeDataReader
        'Return the version number, create sql insert statements for all tables, join fields and values.

        Dim Tables() As Object = {"Clients", "Projects", "Tasks", "Jobs", "Settings"}

        szExport = "briveNorDataExport " & DLLVersion & vbCrLf

        For i = 0 To UBound(Tables)
            sqlCmd.CommandText = "select * from " & Tables(i)
            sqlRdr = sqlCmd.ExecuteReader
            'The ID fields are returned too, so that the IDs the other tables hold still match after an import.
            StartField = 0
            ' Settings has no identity column, so only the other tables get identity_insert
            ' switched on around their rows.
            If Tables(i) <> "Settings" Then szExport = szExport & "set identity_insert " & Tables(i) & " on" & vbCrLf
            While sqlRdr.Read
                szSQL = "insert into " & Tables(i) & " ("
                For j = StartField To sqlRdr.FieldCount - 1
                    szSQL = szSQL & sqlRdr.GetName(j) & ","
                Next
                ' Removes the trailing comma from the column list.
                szSQL = Left(szSQL, Len(szSQL) - 1) & ") values ("
                For j = StartField To sqlRdr.FieldCount - 1
                    If IsDBNull(sqlRdr.Item(j)) Then
                        szSQL = szSQL & "null,"
                    ElseIf IsNumeric(sqlRdr.Item(j)) AndAlso Not TypeOf sqlRdr.Item(j) Is String Then
                        szSQL = szSQL & Convert.ToDecimal(sqlRdr.Item(j)).ToString(Globalization.CultureInfo.InvariantCulture) & ","
                    ElseIf TypeOf sqlRdr.Item(j) Is Date Then
                        ' Dates go through toSQLDate, so the exported times are accurate to the
                        ' minute only.
                        szSQL = szSQL & "'" & toSQLDate(sqlRdr.Item(j)) & "',"
                    Else
                        ' Everything else is quoted with its apostrophes doubled, the settings
                        ' values among them.
                        szSQL = szSQL & "'" & EscapeSql(sqlRdr.Item(j)) & "',"
                    End If

                Next
                szSQL = Left(szSQL, Len(szSQL) - 1) & ")"
                ' Each statement ends with CrLf because the import reads and runs the file one
                ' line at a time.
                szExport = szExport & szSQL & vbCrLf
            End While
            sqlRdr.Close()
            If Tables(i) <> "Settings" Then szExport = szExport & "set identity_insert " & Tables(i) & " off" & vbCrLf
        Next
        ExportDatabase = szExport
    End Function

    'import a database export(text format) into the database - wipe existing database information
    Public Sub ImportDatabase(ByVal FileName As String, ByVal ReplaceData As Boolean)

        Dim szLine As String
        Dim linecount As Integer = 0
        Dim objStreamReader As New System.IO.StreamReader(FileName)
        Do
            szLine = objStreamReader.ReadLine()
            ' An empty line ends the import. ReadLine returns Nothing at the end of the file, and
            ' Nothing also compares equal to "" here, so the end of the file ends the import too.
            If szLine = "" Then
                Exit Do
            End If
            If linecount = 0 Then
                ' Without a space the header cannot be split into its marker word and version.
                If InStr(szLine, " ") <= 0 Then
                    MsgBox("The specified file does not appear to be a valid export", MsgBoxStyle.Exclamation, "Invalid File")
                    objStreamReader.Close()
                    Exit Sub
                End If
                ' Only the word before the first space is compared; the version after it is not
                ' checked.
                If Left(szLine, InStr(szLine, " ") - 1) = "briveNorDataExport" Then
                    'close existing db connection and delete the old file
                    sqlCon.Close()
                    ' The connection is closed before this point so that the file can be deleted;
                    ' CreateDatabaseStructure, called with False so no default settings are added,
                    ' then recreates the file and reopens the connection.
                    If (System.IO.File.Exists(Replace(dbSource, "Data Source=", ""))) Then
                        System.IO.File.Delete(Replace(dbSource, "Data Source=", ""))
                    End If

                    'CHeck File structure function
                    CreateDatabaseStructure(False)

                Else
                    MsgBox("The specified file does not appear to be a valid export", MsgBoxStyle.Exclamation, "Invalid File")
                    objStreamReader.Close()
                    Exit Sub
                End If
            Else
                ' The identity_insert lines run here as well, so the imported rows keep their
                ' original ids and the links between the tables stay valid.
                sqlCmd.CommandText = szLine
                Try
                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception
                    objStreamReader.Close()
                    ' The statements already run stay in the new file, and the error is raised
                    ' with number 60001.
                    Err.Raise(60001, "ImportDatabase", "Error in data import line.  Import not completed")
                    Exit Do
                End Try
            End If
            linecount = linecount + 1
        Loop Until szLine Is Nothing

        ' Closes the reader once the loop has ended at an empty line or at the end of the file.
        objStreamReader.Close()
    End Sub

End Class
