Imports System
Imports System.Data
Imports System.IO
Imports System.XML
Imports System.Math
Imports System.Text
''' <summary>
''' The primary data storage class created to reduced code in main module and create easier access to all file-related functions.

''' </summary>
''' <remarks></remarks>
Public Class BriveNorData
#Region "Class Declarations"

#Region "Public Structures and Definations"
    ''' <summary>
    ''' These are the custom types that are specific to brivenordata
    ''' There SHOULD be no reason that any other class has aneed to re-declared a type
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure TimeFormat
        ''' <summary>
        ''' Holds the text built by FormatDuration. FormatString holds its unit, "hrs" or "mins".
        ''' </summary>
        Dim FormatedDuration As Object
        Dim FormatString As String
    End Structure
    Public Structure ProfileDetails
        Dim ProfileName As String
        Dim CompanyName As String
        Dim TaxName As String
        Dim TaxNumber As String
        Dim TaxMultipliter As Double
        Dim UserName As String
        Dim Address As String
        Dim City As String
        Dim State As String
        Dim Country As String
    End Structure
    Public Structure ValidTimes
        Dim StartTime As Date
        Dim EndTime As Date
        ''' <summary>
        ''' Duration and RestTime are minutes, as set by ValidateTimes.
        ''' </summary>
        Dim Duration As Integer
        Dim RestTime As Integer
        Dim isCompleteStartStop As Boolean
    End Structure
    Public Structure ReportFormat
        Dim Name As String
        Dim Profile As ProfileDetails
        Dim TemplateFile As String
        ''' <summary>
        ''' The TemplateColumns text of a ReportTemplates row.
        ''' </summary>
        Dim Columns As String
    End Structure
    Public Enum ReportType
        ThisWeek = 1
        SelectedClient = 2
        SelectedProject = 3
        SelectedTask = 4
        LastWeek = 5
    End Enum

    Public Enum RoundingDirection
        Backwards = 0
        Forwards = 1
    End Enum
#End Region

#Region "Public Enumerations"
    ''' <summary>
    ''' used to specify a valid file path opened by brivenor
    ''' Validation is done when file loads, and additional validations can be done
    ''' purely on validating the data - for example, anything > 300 kb may not load
    ''' correctly.
    ''' </summary>
    ''' <remarks>
    ''' used to determine if we have a valid datafile, a new file needs to be created,
    ''' or, the path/file name is invalid (in some way)
    ''' </remarks>
    Public Enum DataFileLoadValidation
        InvalidFile = 0     'cannot find a file at the specified location
        ValidFile = 1       'found the file
        Oversize = 2        'Too big to load
        CreateNew = 3       'A new file will be created with this name
    End Enum
    ''' <summary>
    ''' defines the validation methods used for assigning a parent object to a job item.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ParentType
        ''' <summary>
        ''' These numbers match ObjectType.Task, Project and Client.
        ''' </summary>
        Task = 0     'Parent of job is of a task type
        Project = 1  'parent of the job is of a project type
        Client = 2   'parent of the job is of a client type
    End Enum
    ''' <summary>
    ''' Bundles together the various different type selection objects into a single enum type
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ObjectType
        Job = -1
        Task = 0
        Project = 1
        Client = 2
        NotSelected = 7
    End Enum
    ''' <summary>
    ''' sets the status of a job in the database
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum JobStatus
        ''' <summary>
        ''' Stored as Int32 in the JobStatus column. GetRunningJob treats any value above 0 as
        ''' running.
        ''' </summary>
        Completed = 0   'Job is finished
        InProgress = 1  'Job is still running
        Paused = 2      'Job has been suspended for this day and will be self-closed
        Archived = 3    'Never stored: archived jobs move to month files
    End Enum
    ''' <summary>
    ''' The chargability status of an object
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ChargableType
        ''' <summary>
        ''' Stored as Int32 in NonChargable columns. ImportFrom maps older values to 0 or 1 only.
        ''' </summary>
        Chargable = 0
        NonChargable = 1
        PreSales = 2
        Operational = 3
    End Enum

    ''' <summary>
    ''' Establishes a list of rounding options
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum RoundingMethod
        None = 0
        Nearest = 1 'Round to the nearest incriment
        Expand = 2 'expand to the nex incriment always
    End Enum
#End Region

#Region "Public Collections"
    ''' <summary>
    ''' Collection of running timers - a full collection is maintained in the form
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared RunningNodes As New Collection
    ''' <summary>
    ''' Collection of running jobs - a full collection is maintained in the form
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared RunningJobs As New Collection
    ''' <summary>
    ''' Collection of paused jobs - a full collection is maintained in the form
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared PausedJobs As New Collection
#End Region

#Region "Public Classes"
    ''' <summary>
    ''' Loads and writes the settings, project and job XML files. The datasets and Settings are
    ''' Shared, so every instance works on the same data.
    ''' </summary>
    Public Class DataManager
        Inherits BriveNorData
#Region "Class Declarations"
        ''' <summary>
        ''' These project and job paths are only the defaults written into a new settings file. The
        ''' files actually in use come from Settings.ProjectFile and Settings.JobFile, while the
        ''' settings path is fixed.
        ''' </summary>
        Private Const szSettingsPath As String = "\My Documents\BriveNorSettings.xml" 'Path to the user settings file
        Private Const szProjectPath As String = "\My Documents\BriveNor.bpf" 'path to the client, project, task file
        Private Const szJobPath As String = "\My Documents\BriveNor.bjf" 'path to the job/hour data file
        Private SettingsValidationResult As DataFileLoadValidation 'verifies if the settings file is ok.  This data goes stale quickly
        Private ProjectValidationResult As DataFileLoadValidation 'verifies the project file validity.  This is reasonable stable data
        Private JobValidationResult As DataFileLoadValidation 'verifies the jobinformation file validity.  This is volatile data
#End Region

#Region "Public Events"
        Public Event SettingsFileLoaded() 'Called when the settings dataset is loaded and ready to be consumed
        Public Event ProjectFileLoaded() 'called when the project dataset is loaded and ready to be consumed
        Public Event JobFileLoaded() 'Called when the job data is loaded
        Public Event ArchivejobsLoaded() 'called when the archive job files are loaded and ready to be consumed

#End Region


#Region "Public Internal Dataset Containers"
        ''' <summary>
        ''' The loaders assign a new DataSet before filling it. Code on another thread can therefore
        ''' see an empty set until the matching Loaded event is raised.
        ''' </summary>
        Public Shared dsProjects As New DataSet()  'The dataset containing clients, projects & tasks
        Public Shared dsJobData As New DataSet() 'Datasets containing jobs
        Public Shared dsSettings As New DataSet() 'Datasets containing settings and report templates
#End Region
#Region "Private Initialization Variables - stored in database"
        ''' <summary>
        ''' When True, openJobFile skips RunArchive after loading. It is set through DontArchive.
        ''' </summary>
        Private SkipArchive As Boolean = False

#End Region

#Region "Private Initialization variables"
        ''' <summary>
        ''' While True, UserPreferences.ClassSave does not write the settings file. Nothing in this
        ''' class sets it to False.
        ''' </summary>
        Public Shared StartInProgress As Boolean = True
        Private Shared privSettings As UserPreferences
        'These are settings for version 2.0 - keep to allow upgrade routine
        Private ver3_0Settings() As Object = New Object() {"GeneratorVersion", "DurationFormat", "EntryMode", "AssumeDurHours", "DontShowSummary", "DaysToDisplay", "JobDisplay", "FirstDayOfWeek", "DefaultTimeBlockSize", "CurrencySymbol", "DescriptionUseCombo", "TimerInterval", "MaxConcurrentTimedJobs", "MainFontSize", "DayHours", "WeekHours", "HideInactiveInTree", "RoundingMethod", "DefaultProjectFile", "DefaultJobFile", "MonthsFilesToOpen", "SummarizeBy"}
        ''' <summary>
        ''' Must stay index-aligned with ver3_0Settings. Entry 0 (3.0) is GeneratorVersion, 1 is
        ''' DurationFormat (TimeDisplay), 1 is EntryMode (FullTimer), 6 is JobDisplay (date and
        ''' duration bits), 1 is FirstDayOfWeek (Monday), 15 is DefaultTimeBlockSize, 2 is
        ''' MaxConcurrentTimedJobs, 0 is RoundingMethod (None) and 0 is MonthsFilesToOpen. A new
        ''' setting needs an entry in both arrays and a Case in LoadUserSettings and
        ''' SaveSettingsToFile.
        ''' </summary>
        Private ver3_0Defaults() As Object = New Object() {3.0, 1, 1, 1, 0, 7, 6, 1, 15, "$", 0, 15, 2, 8, 8, 40, 1, 0, szProjectPath, szJobPath, 0, "Categories"}

        ''' <summary>
        ''' The user preferences currently loaded
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property Settings() As UserPreferences
            Get
                Return privSettings
            End Get
            Set(ByVal Value As UserPreferences)
                privSettings = Value
            End Set
        End Property

#End Region
#End Region

#Region "Public Methods"

#Region "Settings File Creation and maintenance"

        ''' <summary>
        ''' Check if settings are loaded - if they ar enot attempt to load them
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub InitializeSettings()
            Dim tmpValue As Object 'holds the value of the setting created by the x% settings
            Dim i As Integer 'index to new settings entries
            'If so, we may or may not load the file
            dsSettings = New DataSet

            ' ValidateFilePath throws for a file over 550 KB. That call is outside the Try, so the
            ' exception reaches the caller.
            If ValidateFilePath(szSettingsPath) = DataFileLoadValidation.ValidFile Then
                'we have a settings file, bt IS it a version 2.0?  If so, we will bail - we need room to grow!
                Try
                    'Create a textreader and read the schemas along with all the data in our declared settings & collections
                    Dim stream As New FileStream(szSettingsPath, FileMode.Open)
                    Dim reader As New XmlTextReader(stream) 'Could make this into schema validating reader
                    ' With no resolver, the reader does not fetch external DTDs or entities named
                    ' in the file.
                    reader.XmlResolver = Nothing
                    Try
                        dsSettings.ReadXml(reader, XmlReadMode.ReadSchema)
                    Catch ex As Exception
                        MsgBox("An XML error occured opening the BriveNorSettings.xml file.  Default settings will be used", MsgBoxStyle.Critical, "Unable to load settings")
                        dsSettings = New DataSet
                    End Try
                    ' Closing the reader also closes the FileStream, which the File.Delete calls
                    ' below need.
                    reader.Close()
                    'we should now have a settings file - but we still have to validate
                    'if there is no generator version, there is either an empty file or something else new
                    'it has to happen - we will erase the old settings and start new.
                    'note - we haven't written anything to file, so we can forego the save
                    Dim tRows() As DataRow = dsSettings.Tables("Settings").Select("SettingName='GeneratorVersion'")
                    ' If ReadXml failed above, dsSettings has no Settings table and the Select
                    ' throws. The outer Catch then deletes the file and defaults are built.
                    Dim generatorVersion As Double
                    ' With no GeneratorVersion row, or more than one, the file stays on disk and
                    ' the defaults below replace it in memory only.
                    If tRows.Length = 1 Then
                        ' SettingValue is text, so the 3.0 saved by SaveSettingsToFile comes back
                        ' as "3" and converts to 3.0. Version 3 goes on to LoadUserSettings. Any
                        ' other version deletes the file.
                        generatorVersion = tRows(0)("SettingValue") 'pull the version source
                        'test for version 3 -  if we have something other than 3 - destroy the settings and start over
                        If (generatorVersion = 3.0) Then
                            'we're good!
                            'We also trap various files that may be stored in other versions but not 3.
                            Try
                                ' A value that cannot be converted makes LoadUserSettings throw
                                ' before it clears SuspendWrite. The defaults below then replace
                                ' the partly loaded settings and SettingsFileLoaded is raised there.
                                LoadUserSettings() 'we must load the user settings separate before we validate the data!
                                RaiseEvent SettingsFileLoaded()
                            Catch ex As Exception
                            End Try
                            If Not Settings.SuspendWrite Then Exit Sub
                        Else
                            'not version 3 - start anew
                            File.Delete(szSettingsPath)
                            dsSettings = New DataSet
                        End If
                    End If
                Catch
                    ' Any failure in this block deletes the settings file, so the next start
                    ' builds defaults.
                    File.Delete(szSettingsPath)
                End Try
                'we are going to throw away the settings file and start anew!
            End If
            'see if we can load - on version 2.0 we would throw away the settings and start new, otherwise we need to add new entries with default settings
            dsSettings = New DataSet
            ' Defaults come from two parallel arrays: name i of ver3_0Settings takes value i of
            ' ver3_0Defaults.
            dsSettings.Tables.Add("Settings")
            dsSettings.Tables("Settings").Columns.Add("SettingName")
            dsSettings.Tables("Settings").Columns.Add("SettingValue")
            For i = 0 To UBound(ver3_0Settings, 1)
                'load up all the defaults for a new settings file
                Select Case ver3_0Settings(i)
                    ' SettingValue has no DataType, so every value, these two included, is stored
                    ' as text.
                    Case "EntryMode", "DurationFormat"
                        tmpValue = CInt(ver3_0Defaults(i))
                    Case Else
                        tmpValue = ver3_0Defaults(i)
                End Select
                dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), tmpValue)
            Next

            'We also need to do the strings formats here
            dsSettings.Tables.Add("Strings")
            dsSettings.Tables("Strings").Columns.Add("StringType")
            dsSettings.Tables("Strings").Columns("StringType").DataType = System.Type.GetType("System.Int32")
            dsSettings.Tables("Strings").Columns("StringType").DefaultValue = 1 'reserve this for an enum....
            dsSettings.Tables("Strings").Columns.Add("StringText")
            dsSettings.Tables("Strings").Columns("StringText").AllowDBNull = False
            ' Nothing is written to disk here. The file is created by the next SaveSettings, which
            ' is blocked while StartInProgress is True.
            dsSettings.AcceptChanges()
            LoadUserSettings()
            'We just put in data to write the file - this would be a problem for the user!
            'we should write all settings out to file
            RaiseEvent SettingsFileLoaded()
        End Sub
        ''' <summary>
        ''' Get the values for the user settings and place them into the form class
        ''' </summary>
        ''' <remarks></remarks>
        Private Function LoadUserSettings()
            'after we have the settings, we will fill our userpreference class with the loaded settings
            privSettings = New UserPreferences
            ' SuspendWrite stops each setter below from calling ClassSave and rewriting the
            ' settings file once per row. Settings returns the privSettings object just created.
            privSettings.SuspendWrite = True
            Dim row As DataRow 'row iterator
            Dim value As Object  'value of current ro being modified
            Dim nameFiels As Object 'name of the current row being modified

            For Each row In dsSettings.Tables("Settings").Rows
                nameFiels = row.Item("settingname")
                Select Case nameFiels
                    Case "DurationFormat"
                        ' A non-numeric DurationFormat is legacy text. "Decimal (e.g. 1.5)" and
                        ' "Minutes (e.g. 90)" map to their options, and any other text becomes
                        ' TimeDisplay.
                        If Not IsNumeric(row.Item("SettingValue")) Then
                            'if we are here - we are upgrading.  Let's pull for enum
                            value = row.Item("SettingValue")
                            If value = "Decimal (e.g. 1.5)" Then
                                Settings.DurationFormat = TimeDisplayOptions.DecimalDisplay
                            ElseIf value = "Minutes (e.g. 90)" Then
                                Settings.DurationFormat = TimeDisplayOptions.MinutesDisplay
                            Else
                                Settings.DurationFormat = TimeDisplayOptions.TimeDisplay
                            End If
                        Else

                            Settings.DurationFormat = CType(row.Item("settingValue"), TimeDisplayOptions)
                        End If
                    Case "EntryMode"
                        Settings.EntryMethod = CType(row.Item("settingValue"), TimeEntryMode)
                    Case "AssumeDurHours"
                        Settings.AssumeDurationHours = CType(row.Item("settingValue"), Boolean)
                    Case "DontShowSummary"
                        Settings.DontShowSummary = CType(row.Item("settingValue"), Boolean)
                    Case "DaysToDisplay"
                        Settings.DaysToDisplay = CType(row.Item("settingValue"), Integer)
                    Case "JobDisplay"
                        Settings.JobDisplay = CType(row.Item("settingValue"), Integer)
                    Case "GeneratorVersion"
                        Settings.GeneratorVersion = CType(row.Item("settingValue"), Double)
                    Case "FirstDayOfWeek"
                        Settings.FirstDayOfWeek = CType(row.Item("SettingValue"), System.DayOfWeek)
                    Case "DefaultTimeBlockSize"
                        Settings.DefaultTimeBlockSize = CType(row.Item("SettingValue"), Integer)
                    Case "CurrencySymbol"
                        ' Converting a string to Char keeps only its first character, so "US$"
                        ' would become "U".
                        Settings.CurrencySymbol = CType(row.Item("SettingValue"), Char)
                    Case "DescriptionUseCombo"
                        Settings.DescriptionUseCombo = CType(row.Item("Settingvalue"), Boolean)
                    Case "TimerInterval"
                        Settings.TimerInterval = CType(row.Item("SettingValue"), Integer)
                    Case "MaxConcurrentTimedJobs"
                        Settings.MaxConcurrentTimedJobs = CType(row.Item("SettingValue"), Integer)
                    Case "MainFontSize"
                        Settings.MainFontSize = CType(row.Item("SettingValue"), Integer)
                    Case "DayHours"
                        Settings.DayHours = CType(row.Item("SettingValue"), String)
                    Case "WeekHours"
                        Settings.WeekHours = CType(row.Item("SettingValue"), String)
                    Case "HideInactiveInTree"
                        ' This setter takes an Object and converts it with CType to Boolean, so
                        ' "True" and "False" text is accepted.
                        Settings.HideInactiveInTree = row.Item("SettingValue")
                    Case "RoundingMethod"
                        Settings.RoundingMethod = CType(row.Item("SettingValue"), RoundingMethod)
                    Case "DefaultProjectFile"
                        Settings.ProjectFile = CType(row.Item("SettingValue"), String)
                    Case "DefaultJobFile"
                        Settings.JobFile = CType(row.Item("SettingValue"), String)
                    Case "MonthsFilesToOpen"
                        Settings.MonthsFilesToOpen = CType(row.Item("SettingValue"), Integer)
                    Case "SummarizeBy"
                        Settings.SummarizeBy = CType(row.Item("SettingValue"), String)
                    Case Else
                        ' An unknown name only shows a message, and the loop goes on to the next
                        ' row.
                        MsgBox("Invalid setting specified (" & row.Item("settingname") & ")")
                End Select
            Next
            privSettings.SuspendWrite = False

        End Function
        ''' <summary>
        ''' Public shared handle to eliminate the need for all forms and classes to instantiate this class
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Shared Sub SaveSettings()
            ' SaveSettingsToFile is an instance method, so a new DataManager is created just to
            ' reach it. The data it writes is Shared.
            Dim dmClass As New DataManager
            dmClass.SaveSettingsToFile()
        End Sub
        ''' <summary>
        ''' Safely takes data in teh internal collection and writes it to xml file
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SaveSettingsToFile()
            ' The Settings table is emptied and refilled in the order of ver3_0Settings. Every
            ' name in that array needs a Case below; a name without one shows the Build Error
            ' message and writes no row.
            Dim i As Integer
            'clear the dataset and rewrite all the settings table
            dsSettings.Tables("Settings").Rows.Clear()
            dsSettings.Tables("Settings").AcceptChanges()
            For i = 0 To UBound(ver3_0Settings, 1)
                'load up all the defaults for a new settings file
                Select Case ver3_0Settings(i)
                    Case "DurationFormat"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), CType(Settings.DurationFormat, Integer))
                    Case "EntryMode"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), CType(Settings.EntryMethod, Integer))
                    Case "AssumeDurHours"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.AssumeDurationHours)
                    Case "DontShowSummary"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.DontShowSummary)
                    Case "DaysToDisplay"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.DaysToDisplay)
                    Case "JobDisplay"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.JobDisplay)
                    Case "GeneratorVersion"
                        ' Always 3.0, the only version InitializeSettings accepts on the next
                        ' start.
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), CurrentVersion)
                    Case "FirstDayOfWeek"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), CType(Settings.FirstDayOfWeek, Integer))
                    Case "DefaultTimeBlockSize"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.DefaultTimeBlockSize)
                    Case "CurrencySymbol"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.CurrencySymbol)
                    Case "DescriptionUseCombo"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.DescriptionUseCombo)
                    Case "TimerInterval"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.TimerInterval)
                    Case "MaxConcurrentTimedJobs"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.MaxConcurrentTimedJobs)
                    Case "MainFontSize"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.MainFontSize)
                    Case "DayHours"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.DayHours)
                    Case "WeekHours"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.WeekHours)
                    Case "HideInactiveInTree"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.HideInactiveInTree)
                    Case "RoundingMethod"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), CType(Settings.RoundingMethod, Integer))
                    Case "DefaultProjectFile"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.ProjectFile)
                    Case "DefaultJobFile"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.JobFile)
                    Case "MonthsFilesToOpen"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.MonthsFilesToOpen)
                    Case "SummarizeBy"
                        dsSettings.Tables("Settings").Rows.Add(ver3_0Settings(i), Settings.SummarizeBy)

                    Case Else
                        MsgBox("No settings assignment specified for " & ver3_0Settings(i), MsgBoxStyle.Exclamation, "Build Error")
                End Select
            Next
            'we also need to handle the strings once we build them!

            'now save the file
            Dim stream As FileStream
            Dim writer As XmlWriter
            ' A failed write shows a message; the settings stay in memory.
            Try
                'Write the settings out to file - I may add resilliant handlers here
                If File.Exists(szSettingsPath) Then
                    ' The old file is deleted first because CreateNew throws if the file exists.
                    ' Every table in dsSettings is written, not only Settings.
                    File.Delete(szSettingsPath)
                End If
                stream = New FileStream(szSettingsPath, IO.FileMode.CreateNew)
                writer = New XmlTextWriter(stream, System.Text.Encoding.Unicode)
                dsSettings.WriteXml(writer, XmlWriteMode.WriteSchema)
                stream.Close()
            Catch ex As System.Exception
                If Not IsNothing(stream) Then stream.Close()
                MsgBox("Could not write settings to file " & szSettingsPath & ".  " & ex.Message, MsgBoxStyle.Critical, "Data access error")
            End Try
        End Sub
#End Region
        ''' <summary>
        ''' Returns the complete path of a datapath file
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property GetProjectFilePath()
            Get
                'should return a Value such as C:\My Documents\BriveNor.bpf
                Return Settings.ProjectFile
            End Get
        End Property

#Region "datafile loading public objects"


        Public Property ProjectFile() As String
            Get
                Return Settings.ProjectFile
            End Get
            Set(ByVal Value As String)
                ' The ProjectFile setter of UserPreferences does not save the settings. The
                ' JobFile assignment below does, through ClassSave, unless saving is held back.
                Settings.ProjectFile = Value
                ' The job file name follows the project file, for an opened and a new one alike, and
                ' before either loader starts: "\My Documents\BriveNor.bpf" gives
                ' "\My Documents\BriveNor.bjf". This setter does not open the job file.
                Settings.JobFile = Replace(Value, ".bpf", ".bjf")

                ' ValidateFilePath throws for files over 550 KB, so this setter throws before any
                ' thread starts.
                Dim lvalidation As DataFileLoadValidation = ValidateFilePath(Value)
                'validate the path - if ok we open it - if not we write a new file
                Dim thread As System.Threading.Thread
                'validate the project path
                If lvalidation = DataFileLoadValidation.ValidFile Then
                    ' Loading runs on a new thread and the setter returns at once.
                    ' ProjectFileLoaded is raised on that worker thread, so handlers that touch
                    ' controls must switch to the UI thread.
                    thread = New Threading.Thread(AddressOf openProjectFile)
                    thread.Start()

                Else
                    'Create a project data file
                    thread = New Threading.Thread(AddressOf CreateProjectFile)
                    ' When the file does not exist, an empty project dataset is built and written
                    ' to Settings.ProjectFile.
                    thread.Start()
                End If

            End Set
        End Property
        ''' <summary>
        ''' Loads the brivenor project file from disk and raises the projectfileloaded() event when complete
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub openProjectFile()
            Dim stream As FileStream
            Dim reader As XmlTextReader
            dsProjects = New DataSet

            Try
                stream = New FileStream(Settings.ProjectFile, IO.FileMode.Open)
                reader = New XmlTextReader(stream)
                reader.XmlResolver = Nothing
                'Maybe put in validating reader here
                dsProjects.ReadXml(reader, XmlReadMode.ReadSchema)
                reader.Close()
            Catch ex As Exception
                ' On any read error dsProjects becomes Nothing and ProjectFileLoaded is still
                ' raised, so handlers must check for Nothing.
                dsProjects = Nothing
            End Try
            RaiseEvent ProjectFileLoaded() 'raise our project file loaded event
        End Sub
        ''' <summary>
        ''' Writes the project data out to disk
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub WriteProjectFile()
            Dim stream As FileStream
            Dim writer As XmlWriter
            ' The path is captured once, so the delete, both write attempts and the final
            ' assignment all use the same file.
            Dim tmpProjectFile As String = Settings.ProjectFile()
            Try
                If File.Exists(tmpProjectFile) Then
                    ' CreateNew throws if the file exists, hence the delete first.
                    File.Delete(tmpProjectFile)
                End If

                stream = New FileStream(tmpProjectFile, IO.FileMode.CreateNew)
                writer = New XmlTextWriter(stream, System.Text.Encoding.Unicode)
                ' WriteSchema stores column types, keys and relations so that openProjectFile can
                ' rebuild them with ReadSchema.
                dsProjects.WriteXml(writer, XmlWriteMode.WriteSchema)
                stream.Close()
                Exit Sub
            Catch ex As Exception
                ' The first failure is retried once after half a second, on a closed stream and
                ' with the part-written file deleted. A second failure shows a message and returns
                ' without assigning Settings.ProjectFile.
                If Not IsNothing(stream) Then stream.Close()
                Threading.Thread.Sleep(500)
                Try
                    If File.Exists(tmpProjectFile) Then File.Delete(tmpProjectFile)
                    stream = New FileStream(tmpProjectFile, IO.FileMode.CreateNew)
                    writer = New XmlTextWriter(stream, System.Text.Encoding.Unicode)
                    dsProjects.WriteXml(writer, XmlWriteMode.WriteSchema)
                    stream.Close()
                Catch exB As Exception
                    MsgBox("Could not write data to file " & tmpProjectFile & ".  " & exB.Message & vbCrLf & "This write has been aborted!", MsgBoxStyle.Critical, "Data access error")
                    Exit Sub
                End Try
            End Try
            ' The ProjectFile setter does not call ClassSave, so this does not write the settings
            ' file.
            Settings.ProjectFile = tmpProjectFile


        End Sub
        ''' <summary>
        ''' Creates a empty projectfile with the appropriate tables formed and diretives.
        ''' Calls the project file created event.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub CreateProjectFile()
            'Create the project data file
            Dim tmpProject As New DataSet("BriveNorProject")
            ' Clients, Projects and Tasks are keyed by GUID text. ID columns have no DataType and
            ' hold the GUID as a string.
            tmpProject.Tables.Add("Clients")
            tmpProject.Tables("Clients").Columns.Add("ClientID")
            tmpProject.Tables("Clients").Columns("ClientID").AllowDBNull = False 'We just assume this is false anytime we have an ID.  Treat it as such
            ' Attribute mapping writes ClientID as an XML attribute of each Clients element. It
            ' does not generate a value.
            tmpProject.Tables("Clients").Columns("ClientID").ColumnMapping = MappingType.Attribute 'this creates a guid client Value
            tmpProject.Tables("Clients").Columns.Add("ClientName")
            tmpProject.Tables("Clients").Columns("ClientName").AllowDBNull = False
            tmpProject.Tables("Clients").Columns.Add("ShortName")
            tmpProject.Tables("Clients").Columns.Add("Address")
            tmpProject.Tables("Clients").Columns.Add("Country")
            tmpProject.Tables("Clients").Columns.Add("Archived")
            tmpProject.Tables("Clients").Columns("Archived").DataType = System.Type.GetType("System.Boolean")
            tmpProject.Tables("Clients").Columns("Archived").DefaultValue = False
            tmpProject.Tables("Clients").Columns.Add("Sync")
            tmpProject.Tables("Clients").Columns("Sync").DataType = System.Type.GetType("System.Int32")
            tmpProject.Tables("Clients").Columns("Sync").DefaultValue = 0
            'Set the client table key
            tmpProject.Tables("Clients").PrimaryKey = New DataColumn() {tmpProject.Tables("Clients").Columns("ClientID")}


            'define the project file
            tmpProject.Tables.Add("Projects")
            tmpProject.Tables("Projects").Columns.Add("ProjectID")
            tmpProject.Tables("Projects").Columns("ProjectID").ColumnMapping = MappingType.Attribute
            tmpProject.Tables("Projects").Columns("ProjectID").AllowDBNull = False
            tmpProject.Tables("Projects").Columns.Add("ClientID")
            tmpProject.Tables("Projects").Columns("ClientID").AllowDBNull = False

            tmpProject.Tables("Projects").Columns.Add("ProjectName")
            ' Column lookup by name falls back to a case-insensitive match, so "Projectname" finds
            ' ProjectName and "projectID" finds ProjectID.
            tmpProject.Tables("Projects").Columns("Projectname").AllowDBNull = False
            tmpProject.Tables("Projects").Columns.Add("ProjectManager")
            tmpProject.Tables("Projects").Columns.Add("RateType")
            tmpProject.Tables("Projects").Columns("RateType").DataType = System.Type.GetType("System.Int32")
            tmpProject.Tables("Projects").Columns.Add("ProjectRate")
            tmpProject.Tables("Projects").Columns("ProjectRate").DataType = System.Type.GetType("System.Double")
            tmpProject.Tables("Projects").Columns.Add("BudgetHours")
            tmpProject.Tables("Projects").Columns("BudgetHours").DataType = System.Type.GetType("System.Double")
            tmpProject.Tables("Projects").Columns("BudgetHours").DefaultValue = 0
            tmpProject.Tables("Projects").Columns("BudgetHours").AllowDBNull = False

            tmpProject.Tables("Projects").Columns.Add("ProjectNumber")
            tmpProject.Tables("Projects").Columns.Add("NonChargable")
            tmpProject.Tables("Projects").Columns("NonChargable").DataType = System.Type.GetType("System.Int32")
            ' NonChargable holds a ChargableType value as Int32, with 0 meaning Chargable.
            tmpProject.Tables("Projects").Columns("NonChargable").DefaultValue = 0
            tmpProject.Tables("Projects").Columns("NonChargable").AllowDBNull = False
            tmpProject.Tables("Projects").Columns.Add("Archived")
            tmpProject.Tables("Projects").Columns("Archived").DataType = System.Type.GetType("System.Boolean")
            tmpProject.Tables("Projects").Columns("Archived").DefaultValue = False
            tmpProject.Tables("Projects").Columns.Add("Sync")
            tmpProject.Tables("Projects").Columns("Sync").DataType = System.Type.GetType("System.Int32")
            tmpProject.Tables("Projects").Columns("Sync").DefaultValue = 0
            tmpProject.Tables("Projects").PrimaryKey = New DataColumn() {tmpProject.Tables("Projects").Columns("projectID")}

            'Related defination
            tmpProject.Relations.Add(tmpProject.Tables("Clients").Columns("ClientID"), tmpProject.Tables("Projects").Columns("ClientID"))

            'define the tasks table
            tmpProject.Tables.Add("Tasks")
            tmpProject.Tables("Tasks").Columns.Add("TaskID")
            tmpProject.Tables("Tasks").Columns("TaskID").ColumnMapping = MappingType.Attribute
            tmpProject.Tables("Tasks").Columns("TaskID").AllowDBNull = False
            tmpProject.Tables("Tasks").Columns.Add("ProjectID")
            tmpProject.Tables("Tasks").Columns("ProjectID").AllowDBNull = False
            tmpProject.Tables("Tasks").Columns.Add("TaskName")
            tmpProject.Tables("Tasks").Columns("TaskName").AllowDBNull = False
            tmpProject.Tables("Tasks").Columns.Add("NonChargable")
            tmpProject.Tables("Tasks").Columns("NonChargable").DataType = System.Type.GetType("System.Int32")
            tmpProject.Tables("Tasks").Columns("NonChargable").DefaultValue = 0
            tmpProject.Tables("Tasks").Columns("NonChargable").AllowDBNull = False
            tmpProject.Tables("Tasks").Columns.Add("Sync")
            tmpProject.Tables("Tasks").Columns("Sync").DataType = System.Type.GetType("System.Int32")
            tmpProject.Tables("Tasks").Columns("Sync").DefaultValue = 0
            tmpProject.Tables("Tasks").PrimaryKey = New DataColumn() {tmpProject.Tables("Tasks").Columns("TaskID")}

            'set releationship between projects and tasks
            tmpProject.Relations.Add(tmpProject.Tables("Projects").Columns("ProjectID"), tmpProject.Tables("Tasks").Columns("ProjectID"))

            ' Both relations create foreign key constraints. A project row needs an existing
            ' ClientID and a task row an existing ProjectID, and deleting a parent row cascades to
            ' its child rows by default.
            dsProjects = tmpProject
            ' The file is written before ProjectFileLoaded is raised, so handlers find it on disk.
            WriteProjectFile()
            RaiseEvent ProjectFileLoaded()
        End Sub

#End Region
        Public WriteOnly Property DontArchive() As Boolean
            Set(ByVal value As Boolean)
                ' Must be set before JobFile is assigned, because openJobFile reads SkipArchive
                ' right after loading.
                SkipArchive = value
            End Set
        End Property
#Region " Public JobFileLoading access objects"
        Public Property JobFile() As String
            Get
                Return Settings.JobFile
            End Get
            Set(ByVal Value As String)
                ' Assigning Settings.JobFile saves the settings through ClassSave unless writes
                ' are held back.
                Settings.JobFile = Value
                Dim lvalidation As DataFileLoadValidation = ValidateFilePath(Value)
                'validate the path - if ok we open it - if not we write a new file
                Dim thread As System.Threading.Thread

                'validate the project path
                If lvalidation = DataFileLoadValidation.ValidFile Then
                    ' As with ProjectFile, the load runs on a worker thread and JobFileLoaded is
                    ' raised there.
                    thread = New Threading.Thread(AddressOf openJobFile)
                    thread.Start()
                Else
                    'Create a project data file
                    thread = New Threading.Thread(AddressOf CreateJobFile)
                    thread.Start()
                End If
            End Set
        End Property

        Private Sub openJobFile()
            Dim stream As FileStream
            Dim reader As XmlTextReader
            dsJobData = New DataSet

            Try
                stream = New FileStream(Settings.JobFile, IO.FileMode.Open)
                reader = New XmlTextReader(stream)
                reader.XmlResolver = Nothing
                'Maybe put in validating reader here
                dsJobData.ReadXml(reader, XmlReadMode.ReadSchema)
                reader.Close()
            Catch ex As Exception
                ' The file is closed first, so that CreateJobFile can replace it.
                If Not IsNothing(stream) Then stream.Close()
                MsgBox("Unable to open job file." & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Cannot open Jobs")
                ' On a read error an empty job dataset is built and written to Settings.JobFile,
                ' and JobFileLoaded is raised without archiving.
                CreateJobFile()
                RaiseEvent JobFileLoaded() 'raise our project file loaded event
                Exit Sub
            End Try

            'immediately after loading - check to see if the file needs to be archived!
            If SkipArchive = False Then
                ' Archiving runs before JobFileLoaded, so handlers only see jobs not yet moved to
                ' month files.
                RunArchive()
            End If

            RaiseEvent JobFileLoaded() 'raise our project file loaded event
        End Sub
#End Region

        ''' <summary>
        ''' Retreives the jobs from the archives to the system
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub GetArchivedJobs()
            Dim iMonth As Integer
            'Call the prev month function based on the current month to get the month Value
            'to start with
            Dim OpenFileMonth As Integer
            Dim FileYear As Integer
            Dim tmpArchiveCycle As MonthBounds
            'Populate our initial starting Year and Month
            Select Case Today.Month
                Case 1
                    OpenFileMonth = 12
                    FileYear = Today.Year - 1
                Case Else
                    OpenFileMonth = Today.Month - 1 ' as in RunArchive, the month AFTER the newest month file
                    FileYear = Today.Year
            End Select
            ' The walk starts at the newest month RunArchive writes, two months before today.
            tmpArchiveCycle = GetPreviousMonth(OpenFileMonth, FileYear)
            ' MonthsFilesToOpen is the most month files merged; the default 0 loads none. The walk
            ' goes backwards and stops at the first month with no loadable file.
            For iMonth = 1 To Settings.MonthsFilesToOpen
                If privLoadArchivedJobs(Settings.JobFile, tmpArchiveCycle.FirstDay.Month, tmpArchiveCycle.FirstDay.Year) = False Then
                    'if we ever find a match, we stop - it assumes there will be archivetimespans that go back uninterrupted.
                    Exit For
                End If
                tmpArchiveCycle = GetPreviousMonth(tmpArchiveCycle.FirstDay.Month, tmpArchiveCycle.FirstDay.Year)
            Next

            ' Raised even when no file was merged.
            RaiseEvent ArchivejobsLoaded()
            'Will also need to take the original jobdate - and load the data AFTER the load date

        End Sub
        ''' <summary>
        ''' Attempts to load a jobdata file - if loaded, merges the table with the current loaded jobfile
        ''' </summary>
        ''' <param name="ProdFile">The name of the Job file to open</param>
        ''' <param name="Month">MOnth Value to be opened - integer</param>
        ''' <param name="year">year in which the month excists</param>
        ''' <returns>True/false based on whether file was found and loaded successfully</returns>
        ''' <remarks></remarks>
        Private Shared Function privLoadArchivedJobs(ByVal ProdFile As String, ByVal Month As Integer, ByVal year As Integer) As Boolean
            Dim ljobFileName As String
            Dim lReturnValue As Boolean = False
            ' The name is JobFile without ".bjf", then the year, the two-digit month and ".bjf".
            ' Example: "\My Documents\BriveNor.bjf", 2005, 3 gives "\My
            ' Documents\BriveNor200503.bjf".
            If Month < 10 Then
                ljobFileName = Replace(ProdFile, ".bjf", "") & year & "0" & Month & ".bjf"
            Else
                ljobFileName = Replace(ProdFile, ".bjf", "") & year & Month & ".bjf"
            End If
            ' ValidateFilePath throws for files over 550 KB. The outer Catch turns that into
            ' False, which ends the caller's walk.
            Try
                'check to see if this file exists - if so process else exit
                If ValidateFilePath(ljobFileName) = DataFileLoadValidation.ValidFile Then
                    'Immediately upon validating the existence of any old datafiles, merge the table with the new dataset
                    Try
                        ' The file is read with IgnoreSchema into the tables dsJobData already
                        ' has, so its jobs are appended to Jobs. Data for tables or columns
                        ' dsJobData lacks is dropped.
                        Dim stream As New FileStream(ljobFileName, IO.FileMode.Open)
                        Dim reader As New XmlTextReader(stream)
                        reader.XmlResolver = Nothing
                        'Maybe put in validating reader here
                        dsJobData.ReadXml(reader, XmlReadMode.IgnoreSchema)
                        reader.Close()
                        lReturnValue = True
                    Catch ex As Exception
                        MsgBox("Unable to open job file " & ljobFileName & "." & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Cannot open Jobs")
                    End Try
                End If

            Catch ex As Exception

            End Try
            Return lReturnValue
        End Function
        ''' <summary>
        ''' Writes the jobfile disk, if the file is very large (> 5000 jobs) finds the latest jobs and writes the existing smaller file
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub WriteJobFile()
            'check to see if file >5000 items determine the first row date in the file - and
            'how many jobs are less than that date, and file them away.
            'we do this by taking the file name and sending it to the lodging application
            'if we find data older than the start of the month that is currently in memory.
            Dim lArchiveCycle As MonthBounds
            'assign the file name to a Value field in memory - this allows the DB to change without affecting the write
            Dim lfilename As String = Settings.JobFile()
            Dim dsArchiveTable As New Data.DataSet
            Dim tTable As New Data.DataTable
            Dim tempRow As Data.DataRow
            ' Only the Jobs schema is cloned. DataSettings is rebuilt below with a single
            ' GeneratorVersion row, whatever dsJobData holds.
            tTable = dsJobData.Tables("jobs").Clone
            dsArchiveTable.Tables.Add(tTable)
            Try
                ' If the bounds cannot be computed, FirstDay keeps the default Date value.
                lArchiveCycle = GetPreviousMonth(Today.Month, Today.Year)
            Catch ex As Exception
            End Try
            'See if there is anything - if not we WILL NOT write the file.
            Dim tStr As String = "starttime >= '" & BriveNorData.toSQLDate(lArchiveCycle.FirstDay) & "'"
            ' Only jobs that start on or after the first day of last month are written. Example:
            ' on 15 May 2005 the filter is starttime >= '2005-04-01 00:00'. Older rows still in
            ' dsJobData are left out of the file, including rows merged in by GetArchivedJobs.
            Dim tSelect() As Data.DataRow = dsJobData.Tables("Jobs").Select(tStr)
            For Each tempRow In tSelect
                tTable.ImportRow(tempRow)
            Next
            dsArchiveTable.Tables.Add("DataSettings")
            dsArchiveTable.Tables("DataSettings").Columns.Add("szName")
            Dim prikey(0) As DataColumn
            prikey(0) = dsArchiveTable.Tables("DataSettings").Columns("szName")
            dsArchiveTable.Tables("DataSettings").PrimaryKey = prikey
            dsArchiveTable.Tables("DataSettings").Columns.Add("szValue")
            dsArchiveTable.Tables("DataSettings").Rows.Add("GeneratorVersion", "3.0")


            Dim stream As FileStream
            Dim writer As XmlWriter
            'Could put in iO handlers hear to catch ocurrences with read only files....
            Try
                ' CreateNew throws if the file exists, hence the delete first.
                If File.Exists(lfilename) Then
                    File.Delete(lfilename)
                End If
                stream = New FileStream(lfilename, IO.FileMode.CreateNew)
                writer = New XmlTextWriter(stream, System.Text.Encoding.Unicode)
                dsArchiveTable.WriteXml(writer, XmlWriteMode.WriteSchema)
                stream.Close()
            Catch ex As Exception
                ' A failed first write is retried once after one second, on a closed stream and
                ' with the part-written file deleted. A second failure shows a message and returns
                ' before Settings.JobFile is assigned.
                If Not IsNothing(stream) Then stream.Close()
                System.Threading.Thread.Sleep(1000)
                Try
                    If File.Exists(lfilename) Then File.Delete(lfilename)
                    stream = New FileStream(lfilename, IO.FileMode.CreateNew)
                    writer = New XmlTextWriter(stream, System.Text.Encoding.Unicode)
                    dsArchiveTable.WriteXml(writer, XmlWriteMode.WriteSchema)
                    stream.Close()
                Catch exB As Exception
                    MsgBox("Could not write data to file " & lfilename & ".  " & exB.Message & vbCrLf & "This write has been aborted!", MsgBoxStyle.Critical, "Data access error")
                    Exit Sub
                End Try
            End Try
            ' Assigning Settings.JobFile runs ClassSave. A successful job write therefore also
            ' rewrites the settings file, unless writes are held back or StartInProgress is still
            ' True.
            Settings.JobFile = lfilename

        End Sub

        ''' <summary>
        ''' Inializes the dataset to hold the job data file - writes data to disk and returns to the calling function when the file has been created
        ''' </summary>
        ''' <remarks>
        ''' Jobs are considered to be data elements that are less-dimensious than tasks
        ''' (i.e. chew toothpaste, 4 hours) and are only unique within the task they are
        ''' associated.  They are assigned to Static tasks
        ''' </remarks>
        Private Sub CreateJobFile() 'Create the Job data file
            'Create the project data file
            dsJobData = New DataSet("BriveNorJobs")
            ' StartTime and EndTime are text in toSQLDate form, and Duration and Rest are minutes.
            ' ParentType holds an ObjectType value (0 task, 1 project, 2 client), NonChargable a
            ' ChargableType and JobStatus a JobStatus value.
            dsJobData.Tables.Add("Jobs")
            dsJobData.Tables("jobs").Columns.Add("JobID")
            dsJobData.Tables("jobs").Columns("JobID").ColumnMapping = MappingType.Attribute
            dsJobData.Tables("Jobs").Columns("JobID").AllowDBNull = False
            dsJobData.Tables("jobs").Columns.Add("ParentID")
            dsJobData.Tables("Jobs").Columns("ParentID").AllowDBNull = False
            dsJobData.Tables("jobs").Columns.Add("ParentType")
            dsJobData.Tables("Jobs").Columns("ParentType").DataType = System.Type.GetType("System.Int32")
            dsJobData.Tables("Jobs").Columns("ParentType").DefaultValue = 0
            dsJobData.Tables("jobs").Columns.Add("Description")
            dsJobData.Tables("jobs").Columns.Add("StartTime") 'beginning Value of the job - used to indicate date as well
            dsJobData.Tables("jobs").Columns.Add("EndTime") 'end of the job - also used for hours
            dsJobData.Tables("jobs").Columns.Add("Duration") 'Minutes worked
            dsJobData.Tables("Jobs").Columns("Duration").DataType = System.Type.GetType("System.Int32")
            dsJobData.Tables("Jobs").Columns("Duration").DefaultValue = 0
            dsJobData.Tables("Jobs").Columns("Duration").AllowDBNull = False
            dsJobData.Tables("jobs").Columns.Add("Rest") 'Breat taken durting this block
            dsJobData.Tables("Jobs").Columns("Rest").DataType = System.Type.GetType("System.Int32")
            dsJobData.Tables("Jobs").Columns("Rest").DefaultValue = 0
            dsJobData.Tables("Jobs").Columns.Add("NonChargable")
            dsJobData.Tables("Jobs").Columns("NonChargable").DataType = System.Type.GetType("System.Int32")
            dsJobData.Tables("Jobs").Columns("NonChargable").DefaultValue = 0
            dsJobData.Tables("Jobs").Columns("NonChargable").AllowDBNull = False
            dsJobData.Tables("jobs").Columns.Add("JobStatus")
            dsJobData.Tables("Jobs").Columns("JobStatus").DataType = System.Type.GetType("System.Int32")
            dsJobData.Tables("Jobs").Columns("JobStatus").DefaultValue = 0
            dsJobData.Tables("Jobs").Columns.Add("Sync")
            dsJobData.Tables("Jobs").Columns("Sync").DataType = System.Type.GetType("System.Int32")
            dsJobData.Tables("Jobs").Columns("Sync").DefaultValue = 0
            dsJobData.Tables.Add("DataSettings")
            dsJobData.Tables("DataSettings").Columns.Add("szName")
            Dim prikey(0) As DataColumn
            prikey(0) = dsJobData.Tables("DataSettings").Columns("szName")
            ' DataSettings is keyed by szName, so a second GeneratorVersion row would break the
            ' key.
            dsJobData.Tables("DataSettings").PrimaryKey = prikey
            dsJobData.Tables("DataSettings").Columns.Add("szValue")
            dsJobData.Tables("DataSettings").Rows.Add("GeneratorVersion", "3.0")


            ' A new set has no jobs, so the file holds only the schema and the version row.
            WriteJobFile()
            RaiseEvent JobFileLoaded() 'raise our project file loaded event

        End Sub
        ''' <summary>
        ''' validates if any old job data needs to be archived and calls the archive function as needed.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub RunArchive()
            ' Moves whole months older than last month out of dsJobData, writing one file per
            ' month.
            dsJobData.Tables("Jobs").DefaultView.Sort = "starttime"
            'see if we have job data - if not - bail
            If dsJobData.Tables("Jobs").Rows.Count = 0 Then Exit Sub

            ' StartTimeDate is the earliest start in the sorted view and sets how far back the loop
            ' below goes.
            Dim StartTimeDate As Date = fromSQLDate(dsJobData.Tables("Jobs").DefaultView(0)("starttime"))
            Dim EndTimeDate As Date = fromSQLDate(dsJobData.Tables("Jobs").Rows(dsJobData.Tables("Jobs").Rows.Count - 1)("starttime"))
            'get the previous month to today
            'if today is a month before the first month - process - otherwise - exit
            Dim tFileMonth As Integer
            Dim tFileYear As Integer
            Dim tArchiveCycle As MonthBounds

            ' The first month archived is two months before today. Example: on 15 May 2005,
            ' tFileMonth is 4 and GetPreviousMonth gives 1 Mar to 1 Apr. April and May stay in the
            ' main file, which matches what WriteJobFile keeps.
            If Today.Month = 1 Then
                tFileMonth = 12
                tFileYear = Today.Year - 1
            Else
                tFileMonth = Today.Month - 1
                tFileYear = Today.Year
            End If
            'We can never archive the CURRENT month - only the PREVIOUS months
            tArchiveCycle = GetPreviousMonth(tFileMonth, tFileYear)
            'First - we need to select a minimum download range
            While tArchiveCycle.FirstDay > DateAdd(DateInterval.Month, -1, StartTimeDate)
                'open and load - and combine
                Dim tFilter As String = "starttime >= '" & BriveNorData.toSQLDate(tArchiveCycle.FirstDay) & "' and starttime < '" & BriveNorData.toSQLDate(tArchiveCycle.LastDay) & "'"
                ' The StartTime column has no DataType, so it is text, and this filter compares
                ' strings. Because toSQLDate pads its fields, text order matches time order. The
                ' range is FirstDay inclusive and LastDay exclusive, e.g. '2005-03-01 00:00' <=
                ' starttime < '2005-04-01 00:00'.
                Dim tSelectRows() As Data.DataRow = dsJobData.Tables("Jobs").Select(tFilter)
                'Now, copy only the jobDataRows to the new dataset.
                'then write the new dataset to file
                If CreateArchiveJobFile(tSelectRows, tArchiveCycle) Then
                    'if successful - delete the entries from the local table
                    Dim tDataRow As DataRow
                    ' Rows are marked Deleted only after their month file has been written. If the
                    ' write fails, the rows stay and are tried again on the next load. Select and
                    ' WriteJobFile both skip Deleted rows.
                    For Each tDataRow In tSelectRows
                        tDataRow.Delete()
                    Next
                End If

                ' The loop steps back one month at a time while FirstDay is later than one month
                ' before StartTimeDate. Example: with a first row on 10 Jan 2005 the limit is 10
                ' Dec 2004, so March, February and January are archived and the loop stops at
                ' December.
                tArchiveCycle = GetPreviousMonth(tArchiveCycle.FirstDay.Month, tArchiveCycle.FirstDay.Year)
            End While


        End Sub

        ''' <summary>
        ''' Creates datafiles that contain only data from the month
        ''' </summary>
        ''' <param name="JobRows">jobdata rows that we will copy to the new datafile</param>
        ''' <param name="DateBounding">Structure that holds the start and end dates</param>
        ''' <returns>True if the file has been created (or it already exists).  False if not.</returns>
        ''' <remarks></remarks>
        Private Shared Function CreateArchiveJobFile(ByVal JobRows() As DataRow, ByVal DateBounding As MonthBounds) As Boolean
            'Save this file as a bFile along with the current's package version number
            'We will need to implement a version checking scheme and a
            'Loading scheme that loads each version.
            Dim lReturnValue As Boolean = False
            Dim ljobdatatable As DataSet
            'First thing - make sure we don't already HAVE a file for each month/year
            'If so - load that file, and merge
            ljobdatatable = dsJobData.Clone
            ' Clone copies tables, columns, keys and relations but no rows.
            If ljobdatatable.Tables("Jobs").Rows.Count > 0 Then
                'this should never be true.
                MsgBox("The MS clone intellisense is a liar - this thing has data!", MsgBoxStyle.Critical, "Liar alert")
            End If
            Dim tOldRow As DataRow
            Dim tNewRow As DataRow
            ' ItemArray copies values by position. The clone keeps the column order, so the
            ' positions match.
            For Each tOldRow In JobRows
                tNewRow = ljobdatatable.Tables("Jobs").NewRow
                tNewRow.ItemArray = tOldRow.ItemArray
                ljobdatatable.Tables("Jobs").Rows.Add(tNewRow)
            Next
            'save the month worth of data here

            'This does NOT do any filtering
            'Also - this version saves the current filename - change this to reflect
            Dim lfilename As String = Replace(Settings.ProjectFile, "\My Documents\", "")
            ' Example: Settings.ProjectFile "\My Documents\BriveNor.bpf" with March 2005 gives "\My
            ' Documents\BriveNor200503.bjf", the same name privLoadArchivedJobs builds from the
            ' default job file.
            lfilename = Replace(lfilename, ".bpf", "")
            If DateBounding.FirstDay.Month < 10 Then
                lfilename = "\My Documents\" & lfilename & DateBounding.FirstDay.Year & "0" & DateBounding.FirstDay.Month & ".bjf"
            Else
                lfilename = "\My Documents\" & lfilename & DateBounding.FirstDay.Year & DateBounding.FirstDay.Month & ".bjf"
            End If

            Dim stream As FileStream
            Dim writer As XmlWriter
            Try
                If File.Exists(lfilename) Then
                    ' The month's file is merged: its jobs join the new rows, and a job in both
                    ' keeps its new row.
                    Dim lOldJobs As DataSet = dsJobData.Clone
                    stream = New FileStream(lfilename, IO.FileMode.Open)
                    Dim reader As New XmlTextReader(stream)
                    reader.XmlResolver = Nothing
                    lOldJobs.ReadXml(reader, XmlReadMode.IgnoreSchema)
                    reader.Close()
                    For Each tOldRow In lOldJobs.Tables("Jobs").Rows
                        If ljobdatatable.Tables("Jobs").Select("jobid='" & tOldRow("JobID") & "'").Length = 0 Then
                            ljobdatatable.Tables("Jobs").ImportRow(tOldRow)
                        End If
                    Next
                    File.Delete(lfilename)
                End If
                stream = New FileStream(lfilename, IO.FileMode.CreateNew)
                writer = New XmlTextWriter(stream, System.Text.Encoding.Unicode)
                ljobdatatable.WriteXml(writer, XmlWriteMode.WriteSchema)
                stream.Close()
                ' True only after the whole file is written. Any exception returns False, and
                ' RunArchive then keeps the rows.
                lReturnValue = True
            Catch ex As Exception
                If Not IsNothing(stream) Then stream.Close()
            End Try
            Return lReturnValue
        End Function

        ''' <summary>
        ''' Appends new data to the database
        ''' </summary>
        ''' <param name="Value">the name of the file  we want to import data from</param>
        ''' <remarks>
        ''' * Files MUST be of the bpf/bjf type already loaded by the program
        ''' * files are imported into the current datafiles, procedded to be merged based
        '''   on GUID.  iMported files with GUIDs that match, and are older than the files in the
        '''   database will not be imported into the database.
        ''' * Projects and clients will be auto-matched based on name.  Clients with
        '''   matching GUIDs but different names will be saved.
        ''' * Projects being imported will be pulled into currently client
        '''   - if they do not exist in the new DB.  If the client is new (i.e does not already exist in the DB
        '''   it will be pulled in, WITH any projects.
        ''' </remarks>
        Public Sub ImportFrom(ByVal Value As String)
            'copies the values in the file into the existing database.
            'Import does NOT bring in jobs from the old db, with the exception that it merges
            'the clients and projects from the file into the currently
            'loaded database.  This make it easy to com multiple databasesd into one.
            Dim NewRow As DataRow ' temp Value to hold values while we merge tables
            ' The file is read twice: first for clients, projects and tasks with its Jobs table
            ' removed, then again for its jobs.
            Dim tmpDataSet As New DataSet
            Dim stream As FileStream
            Dim reader As XmlTextReader
            Dim lChargability As ChargableType 'for data conversion
            'Try to load the file we selected as a temp dataset - if not - Abort
            dsProjects.AcceptChanges()
            Try
                stream = New FileStream(Value, FileMode.Open)
                reader = New XmlTextReader(stream)
                reader.XmlResolver = Nothing
                'simply load the data into memory - Validate it - and if validated merge
                tmpDataSet.ReadXml(reader, XmlReadMode.ReadSchema)
                reader.Close()
                ' Tables.Remove throws when the file has no Jobs table, which aborts the import at
                ' the Catch below.
                tmpDataSet.Tables.Remove("Jobs")
                tmpDataSet.AcceptChanges()
                'Need to handles all cases and see if we need to create a new job file to drop the data into
                'Create new job file if it does not exist
                For Each NewRow In tmpDataSet.Tables("clients").Rows
                    ' ImportRow keeps the row's values. A ClientID already present breaks the
                    ' primary key and throws, which rolls back this first pass.
                    dsProjects.Tables("Clients").ImportRow(NewRow)
                Next
                For Each NewRow In tmpDataSet.Tables("Projects").Rows
                    'save the projects and set them to be non-chargable - if the file we
                    'are importing has perviously ben upgraded - there MAY be a value at project
                    'Value that is no longer supported.
                    If CType(NewRow("NonChargable"), Boolean) = True Then
                        ' Any non-zero value counts as True, so PreSales (2) and Operational (3)
                        ' both arrive as NonChargable (1). Zero stays Chargable.
                        lChargability = ChargableType.NonChargable
                    Else
                        lChargability = ChargableType.Chargable
                    End If
                    ' Only the columns listed are copied; ProjectNumber and Sync are not. A
                    ' duplicate ProjectID, or a ClientID with no client row, throws.
                    Dim mvRow As DataRow = dsProjects.Tables("Projects").NewRow()
                    mvRow("ProjectID") = NewRow("ProjectID")
                    mvRow("ClientID") = NewRow("ClientID")
                    mvRow("ProjectName") = NewRow("ProjectName")
                    mvRow("ProjectManager") = NewRow("ProjectManager")
                    mvRow("RateType") = NewRow("RateType")
                    mvRow("ProjectRate") = NewRow("ProjectRate")
                    mvRow("NonChargable") = lChargability
                    mvRow("BudgetHours") = NewRow("BudgetHours")
                    mvRow("Archived") = NewRow("Archived")
                    dsProjects.Tables("Projects").Rows.Add(mvRow)
                Next
                For Each NewRow In tmpDataSet.Tables("Tasks").Rows
                    'save the projects and set them to be non-chargable - if the file we
                    'are importing has perviously ben upgraded - there MAY be a value at project
                    'Value that is no longer supported.
                    If CType(NewRow("NonChargable"), Boolean) = True Then
                        lChargability = ChargableType.NonChargable
                    Else
                        lChargability = ChargableType.Chargable
                    End If
                    Dim mvRow As DataRow = dsProjects.Tables("Tasks").NewRow()
                    mvRow("TaskID") = NewRow("TaskID")
                    mvRow("ProjectID") = NewRow("ProjectID")
                    mvRow("TaskName") = NewRow("TaskName")
                    mvRow("NonChargable") = lChargability
                    dsProjects.Tables("Tasks").Rows.Add(mvRow)

                Next
            Catch ex As Exception
                'If something goes down here - then exit
                MsgBox("Unable to import clients & projects from " & Value & "." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Cannot Import")
                ' RejectChanges undoes every change in dsProjects since the AcceptChanges above,
                ' that is, only the rows from this import.
                dsProjects.RejectChanges()
                Exit Sub
            End Try
            dsProjects.AcceptChanges()

            'Premliminary activities complete - If the job file does not exist - create it
            'If it exists without settings - creater the settings - if it exists with settings - load it
            'import the jobs from the tables above into the new job data file.
            If IsNothing(dsJobData) = True Or dsJobData.Tables.Count = 0 Then
                ' With no job tables loaded, an empty job file is created and written first.
                CreateJobFile()
            End If
            'if the tmpdataset we opened doe not have settingsinclude it in our data file -
            If IsNothing(dsJobData.Tables("DataSettings")) Then
                'create the settings file
                Dim tTable As DataTable = dsJobData.Tables("jobs")
                MsgBox(tTable.Columns.Count & " columns...")
            ElseIf dsJobData.Tables("DataSettings").Rows.Count = 1 Then
                ' The single version row is deleted here, and a fresh GeneratorVersion row is
                ' added after the jobs are imported.
                dsJobData.Tables("DataSettings").Rows(0).Delete()

            End If


            ' A fresh dataset is needed because the first copy had its Jobs table removed.
            tmpDataSet = New DataSet
            Try
                stream = New FileStream(Value, FileMode.Open)
                reader = New XmlTextReader(stream)
                reader.XmlResolver = Nothing
                'simply load the data into memory - Validate it - and if validated merge
                tmpDataSet.ReadXml(reader, XmlReadMode.ReadSchema)
                reader.Close()
                'Created a temp dataset to store tmpdata - we will proceed to import the 
                'starting month data to the table
                For Each NewRow In tmpDataSet.Tables("Jobs").Rows
                    'save the projects and set them to be non-chargable - if the file we
                    'are importing has perviously ben upgraded - there MAY be a value at project
                    'Value that is no longer supported.
                    If CType(NewRow("NonChargable"), Boolean) = True Then
                        lChargability = ChargableType.NonChargable
                    Else
                        lChargability = ChargableType.Chargable
                    End If
                    Dim mvRow As DataRow = dsJobData.Tables("Jobs").NewRow()
                    mvRow("JobID") = NewRow("JobID")
                    mvRow("ParentID") = NewRow("ParentID")
                    mvRow("ParentType") = NewRow("ParentType")
                    mvRow("Description") = NewRow("Description")
                    mvRow("StartTime") = NewRow("StartTime")
                    mvRow("EndTime") = NewRow("EndTime")
                    mvRow("Duration") = NewRow("Duration")
                    mvRow("Rest") = NewRow("Rest")
                    mvRow("NonChargable") = lChargability
                    mvRow("JobStatus") = NewRow("JobStatus")

                    dsJobData.Tables("Jobs").Rows.Add(mvRow)
                Next
                dsJobData.Tables("DataSettings").Rows.Add("GeneratorVersion", "3.0")
            Catch ex As Exception
                ' A failure here exits before either file is written. The clients and projects
                ' merged above stay in memory.
                MsgBox("Unable to import jobs from " & Value & "." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Cannot Import")
                Exit Sub
            End Try
            'write both the data file and the project file
            WriteProjectFile()
            'also run an archve to see if it needs to be run
            RunArchive()
            ' RunArchive runs before WriteJobFile so that imported jobs from older months go to
            ' month files. WriteJobFile then keeps only jobs from the first day of last month.
            WriteJobFile()

            ' Only ProjectFileLoaded is raised here, not JobFileLoaded.
            RaiseEvent ProjectFileLoaded() 'raise our project file loaded event
        End Sub

        ''' <summary>
        ''' Determine the bounds of the month previous to the month passed asparameters
        ''' </summary>
        ''' <param name="Month">integer index of month we would like to process</param>
        ''' <param name="Year">Year of the month we wouls like to process</param>
        ''' <returns>Day value start and end dates of the previous monthm or, if previous to the current month - it will reurn the current month bounds</returns>
        ''' <remarks>Intended ot be used to process data for te PREVIOUS month of a specified date,
        ''' or, if neededin the future we could send today's date and receive the previous
        ''' months start/end days
        ''' </remarks>
        Private Shared Function GetPreviousMonth(ByVal Month As Integer, ByVal Year As Integer) As MonthBounds
            'Find the last month of data and the first month of data
            'w need to find the previous month FROM now (or the specified time
            'see if we have a file for that month, if not, try again (loop).
            Dim tFileMonth As Integer
            Dim tFileYear As Integer
            'Also - need to make the current month available to this function.
            'This function should take a value Value and
            If Month = 1 Then
                tFileMonth = 12
            Else
                tFileMonth = Month - 1
            End If
            If Month = 1 Then
                tFileYear = Year - 1
            Else
                tFileYear = Year
            End If
            Dim MonthBounding As MonthBounds

            'This is working fine - need to do a year -1 bounding first.

            Try

                ' Builds the half-open range for the month before (Month, Year). FirstDay is the
                ' first day of that earlier month and LastDay is the first day of Month itself.
                ' Example: Month 3 and Year 2005 give 1 Feb 2005 to 1 Mar 2005. Month 1 and Year
                ' 2005 give 1 Dec 2004 to 1 Jan 2005.
                MonthBounding.FirstDay = Date.Parse("01" & "/" & tFileMonth & "/" & tFileYear)
                ' Date.Parse follows the current culture. "01/2/2005" is 1 Feb under a day-first
                ' culture but 2 Jan under a month-first one. When the parsed month is wrong, the
                ' text is reparsed month-first as "2/01/2005", which gives 1 Feb in both cases.
                If MonthBounding.FirstDay.Month <> tFileMonth Then
                    MonthBounding.FirstDay = Date.Parse(tFileMonth & "/" & "01" & "/" & tFileYear)
                End If

                MonthBounding.LastDay = Date.Parse("01" & "/" & Month & "/" & Year)
                If MonthBounding.LastDay.Month <> Month Then
                    MonthBounding.LastDay = Date.Parse(Month & "/" & "01" & "/" & Year)
                End If

            Catch ex As Exception
                ' Month must be 1 to 12. Outside that range, tFileMonth is out of range as well,
                ' and this fallback constructor throws.
                MonthBounding.FirstDay = New Date(tFileYear, tFileMonth, 1)
                MonthBounding.LastDay = New Date(Year, Month, 1)
            End Try
            'Return the day BEFORE the time span, and the day of the time span - both will NEVER be inclusive
            'we call this like the following:
            '   dim timebounds as monthbounds
            '   timebounds = getlastmonth(msCycle.month, msCycle.year)
            '   BETWEEN TO_DATE(timebounds.firstday) and to_date(timebounds.lastDay)
            Return MonthBounding

        End Function
        ''' <summary>
        ''' Determine the bounds of the month after the month passed as parameters
        ''' </summary>
        ''' <param name="Month">integer index of month we would like to process</param>
        ''' <param name="Year">Year of the month we wouls like to process</param>
        ''' <returns>Day Value of the start and end dates of the nex month</returns>
        ''' <remarks>Intended ot be used to process data for the NEXT month of a specified date,
        ''' This function is not yet implemented or called in BriveNor.
        ''' </remarks>
        Private Shared Function GetNextMonth(ByVal Month As Integer, ByVal Year As Integer) As MonthBounds
            'Find the last month of data and the first month of data
            'w need to find the previous month FROM now (or the specified time
            'see if we have a file for that month, if not, try again (loop).
            Dim tMonthDayMax As Integer
            Dim tFileMonth As Integer
            Dim tFileYear As Integer
            'Also - need to make the current month available to this function.
            'This function should take a value Value and
            If Month = 12 Then
                tFileMonth = 1
            Else
                tFileMonth = Month + 1
            End If
            If Month = 12 Then
                tFileYear = Year + 1
            Else
                tFileYear = Year
            End If
            ' Day count of the next month. February uses a plain divisible-by-4 test.
            Select Case tFileMonth
                Case 1, 3, 5, 7, 8, 10, 12
                    tMonthDayMax = 31
                Case 4, 6, 9, 11
                    tMonthDayMax = 30
                Case Else
                    If tFileYear Mod 4 = 0 Then
                        tMonthDayMax = 29
                    Else
                        tMonthDayMax = 28
                    End If
            End Select
            Dim MonthBounding As MonthBounds
            ' Example: Month 1 and Year 2005 give FirstDay 1 Feb 2005 and LastDay 28 Feb 2005.
            ' Unlike GetPreviousMonth, LastDay is the month's own last day. Each parse tries
            ' day-first, then month-first.
            MonthBounding.FirstDay = Date.Parse("01" & "/" & tFileMonth & "/" & tFileYear)
            If MonthBounding.FirstDay.Month <> tFileMonth Then
                MonthBounding.FirstDay = Date.Parse(tFileMonth & "/" & "01" & "/" & tFileYear)
            End If
            MonthBounding.LastDay = Date.Parse(tMonthDayMax & "/" & tFileMonth & "/" & tFileYear)
            If MonthBounding.LastDay.Month <> tFileMonth Then
                MonthBounding.LastDay = Date.Parse(tFileMonth & "/" & tMonthDayMax & "/" & tFileYear)
            End If
            'Return the day BEFORE the time span, and the day of the time span - both will NEVER be inclusive
            'we call this like the following:
            '   dim timebounds as monthbounds
            '   timebounds = getnextmonth(msCycle.month, msCycle.year)
            '   dataview.between(timebounds.firstday, timebounds.lastDay)
            Return MonthBounding

        End Function
        ''' <summary>
        ''' Ensures that the data file is writeable
        ''' </summary>
        ''' <param name="PathString">the path of the datafile to validate</param>
        ''' <param name="ShowErrors">If any erros should be displayed to the user</param>
        ''' <returns>validation status of the forwarded path</returns>
        ''' <remarks>
        ''' Runs a quick validation check on the file being opened.
        ''' Files must be in existence and cannot be > 550kb EXCESSIVELY large file warning is > 500kb)
        ''' This alleviates the need for resilliency in the reading class.
        ''' 
        ''' </remarks>
        Private Shared Function ValidateFilePath(ByVal PathString As String, Optional ByVal ShowErrors As Boolean = False) As DataFileLoadValidation
            Dim lReturnValue As DataFileLoadValidation
            If IO.File.Exists(PathString) Then
                lReturnValue = DataFileLoadValidation.ValidFile 'return valid file, then validate
                Dim lFile As New IO.FileInfo(PathString)
                ' 563200 is 550 × 1024 bytes. Over that the method throws, so callers get an
                ' exception and never receive Oversize.
                If lFile.Length > 563200 Then
                    lReturnValue = DataFileLoadValidation.Oversize
                    Throw New Exception("The data file being opened is over 550kb.  BriveNor cannot open files larger than 550kb in size.    This file will not be loaded")
                ElseIf lFile.Length > 512000 Then
                    ' 512000 is 500 × 1024 bytes. Over that a warning is shown and the file still
                    ' counts as valid.
                    MsgBox("The data file being opened is over 500kb.  To improve performance, please consider starting a new file", MsgBoxStyle.Exclamation, "Large File Detected")
                End If
            Else
                ' ShowErrors only adds a message for a missing file. The result is InvalidFile
                ' either way.
                If ShowErrors = True Then
                    MsgBox("The file " & PathString & " does not exist", MsgBoxStyle.Exclamation, "Invalid Path")
                End If
                lReturnValue = DataFileLoadValidation.InvalidFile
            End If

            Return lReturnValue
        End Function
#End Region

    End Class

    Public Class Reporting

    End Class

    ''' <summary>
    ''' In-memory copy of the settings. Every setter except ProjectFile calls ClassSave, which
    ''' rewrites the whole settings file. Set SuspendWrite around a batch of changes to avoid one
    ''' write per property.
    ''' </summary>
    Public Class UserPreferences
        Private pDurationFormat As TimeDisplayOptions
        Private pEntryMethod As TimeEntryMode
        Private pAssumeDurationHours As Boolean
        Private pExpandedTree As Boolean
        Private pDontShowSummary As Boolean
        Private pDaysToDisplay As Integer
        Private pJobDisplay As Integer
        Private pFirstDayOfWeek As System.DayOfWeek
        Private pDefaultTimeBlockSize As Integer
        Private pCurrencySymbol As Char
        Private pDescriptionUseCombo As Boolean
        Private pTimerInterval As Integer
        Private pMaxConcurrentTimedJobs As Integer
        Private pMainFontSize As Integer
        Private pDayHours As String
        Private pWeekHours As String
        Private pHideInactiveInTree As Boolean
        Private pRoundingMethod As RoundingMethod
        Private pProjectFile As String
        Private pJobFile As String
        Private pSummarizeBy As String
        Private pMonthsFilesToOpen As Integer
        ''' <summary>
        ''' A public field, so changing it never triggers a save.
        ''' </summary>
        Public GeneratorVersion As Double
        Public SuspendWrite As Boolean = False

        Public Property DurationFormat() As TimeDisplayOptions
            Get
                Return pDurationFormat
            End Get
            Set(ByVal Value As TimeDisplayOptions)
                pDurationFormat = Value
                ClassSave()
            End Set
        End Property
        Public Property EntryMethod() As TimeEntryMode
            Get
                Return pEntryMethod
            End Get
            Set(ByVal Value As TimeEntryMode)
                pEntryMethod = Value
                ClassSave()
            End Set
        End Property
        Public Property AssumeDurationHours() As Boolean
            Get
                Return pAssumeDurationHours
            End Get
            Set(ByVal Value As Boolean)
                pAssumeDurationHours = Value
                ClassSave()
            End Set
        End Property
        Public Property DontShowSummary() As Boolean
            Get
                Return pDontShowSummary
            End Get
            Set(ByVal Value As Boolean)
                pDontShowSummary = Value
                ClassSave()
            End Set
        End Property
        Public Property DaysToDisplay() As Integer
            Get
                Return pDaysToDisplay
            End Get
            Set(ByVal Value As Integer)
                pDaysToDisplay = Value
                ClassSave()
            End Set
        End Property
        Public Property JobDisplay() As Integer
            Get
                Return pJobDisplay
            End Get
            Set(ByVal Value As Integer)
                pJobDisplay = Value
                ClassSave()
            End Set
        End Property
        Public Property FirstDayOfWeek() As System.DayOfWeek
            Get
                Return pFirstDayOfWeek
            End Get
            Set(ByVal Value As System.DayOfWeek)
                pFirstDayOfWeek = Value
                ClassSave()
            End Set
        End Property
        Public Property DefaultTimeBlockSize() As Integer
            Get
                Return pDefaultTimeBlockSize
            End Get
            Set(ByVal Value As Integer)
                pDefaultTimeBlockSize = Value
                ClassSave()
            End Set
        End Property
        Public Property CurrencySymbol() As Char
            Get
                Return pCurrencySymbol
            End Get
            Set(ByVal Value As Char)
                pCurrencySymbol = Value
                ClassSave()
            End Set
        End Property
        Public Property DescriptionUseCombo() As Boolean
            Get
                Return pDescriptionUseCombo
            End Get
            Set(ByVal Value As Boolean)
                pDescriptionUseCombo = Value
                ClassSave()
            End Set
        End Property
        Public Property TimerInterval() As Integer
            Get
                Return pTimerInterval
            End Get
            Set(ByVal Value As Integer)
                pTimerInterval = Value
                ClassSave()
            End Set
        End Property
        Public Property MaxConcurrentTimedJobs() As Integer
            Get
                Return pMaxConcurrentTimedJobs
            End Get
            Set(ByVal Value As Integer)
                pMaxConcurrentTimedJobs = Value
                ClassSave()
            End Set
        End Property
        Public Property MainFontSize() As Integer
            Get
                Return pMainFontSize
            End Get
            Set(ByVal Value As Integer)
                pMainFontSize = Value
                ClassSave()
            End Set
        End Property
        Public Property DayHours() As String
            Get
                Return pDayHours
            End Get
            Set(ByVal Value As String)
                ' Value.ToString() throws when Value is Nothing.
                pDayHours = Value.ToString()
                ClassSave()
            End Set
        End Property
        Public Property WeekHours() As String
            Get
                Return pWeekHours
            End Get
            Set(ByVal Value As String)
                pWeekHours = Value.ToString()
                ClassSave()
            End Set
        End Property
        Public Property HideInactiveInTree()
            Get
                Return pHideInactiveInTree
            End Get
            Set(ByVal Value)
                pHideInactiveInTree = CType(Value, Boolean)
                ClassSave()
            End Set
        End Property
        Public Property RoundingMethod() As RoundingMethod
            Get
                Return pRoundingMethod
            End Get
            Set(ByVal Value As RoundingMethod)
                pRoundingMethod = Value
                ClassSave()
            End Set
        End Property
        Public Property ProjectFile() As String
            Get
                Return pProjectFile
            End Get
            Set(ByVal Value As String)
                pProjectFile = Value
                'no need to perform class save - the project file is saved directly from the preferences file now
            End Set
        End Property
        Public Property JobFile() As String
            Get
                Return pJobFile
            End Get
            Set(ByVal Value As String)
                pJobFile = Value
                ClassSave()
            End Set
        End Property

        Public Property MonthsFilesToOpen() As Integer
            Get
                Return pMonthsFilesToOpen
            End Get
            Set(ByVal Value As Integer)
                pMonthsFilesToOpen = Value
                ClassSave()
            End Set
        End Property
        Public Property SummarizeBy() As String
            Get
                Return pSummarizeBy
            End Get
            Set(ByVal Value As String)
                pSummarizeBy = Value
                ClassSave()
            End Set
        End Property
        Private Function ClassSave()
            ' Writes only when SuspendWrite is False and DataManager.StartInProgress is False.
            ' StartInProgress starts True, so nothing is saved until it is cleared.
            If SuspendWrite = False And DataManager.StartInProgress = False Then
                DataManager.SaveSettings()
            End If
        End Function
    End Class

    Public Class ClientDetails

#Region "Class Declarations"

        Public Const ItemType As ObjectType = ObjectType.Client
        Public ClientID As Guid
        Public ClientName As String
        Public ClientAddress As String
        Public ClientCountry As String
        Public Archived As Boolean

#End Region

#Region "Public Client Methods"
        Public Function Exists() As Boolean
            Dim rData As DataRow()
            ' Matches by name across all clients, whatever the ClientID. Single quotes are doubled
            ' for the filter syntax, so O'Neil becomes 'O''Neil'. The comparison ignores case
            ' unless the dataset's CaseSensitive is set.
            rData = DataManager.dsProjects.Tables("Clients").Select("clientname='" & Replace(ClientName, "'", "''") & "'")
            If rData.Length > 0 Then
                Exists = True
            Else
                Exists = False
            End If
        End Function
#End Region

    End Class

    Public Class ProjectDetails

#Region "Class Declarations"
        Public Const ItemType As ObjectType = ObjectType.Project
        Public ProjectID As Guid
        Public ClientID As Guid
        Public ProjectName As String
        Public ProjectManager As String
        Public RateType As Integer
        Public ProjectRate As Double
        Public BudgetHours As Double
        Public nonChargable As ChargableType
        Public Archived As Boolean
#End Region

#Region "Public Project Methods"


        Public Function Exists() As Boolean
            ' A project name only has to be unique within its client.
            Dim rData As DataRow() = DataManager.dsProjects.Tables("Projects").Select("projectname='" & Replace(ProjectName, "'", "''") & "' and clientid='" & ClientID.ToString & "'")
            If rData.Length > 0 Then
                Exists = True
            Else
                Exists = False
            End If
        End Function

#End Region

    End Class

    Public Class TaskDetails

#Region "Class Declarations"
        Public Const ItemType As ObjectType = ObjectType.Task
        Public TaskID As Guid
        Public ProjectID As Guid
        Public TaskName As String
        Public NonChargable As ChargableType
#End Region

#Region "Public Task Methods"

        Public Function Exists() As Boolean
            ' A task name only has to be unique within its project.
            Dim rData As DataRow() = DataManager.dsProjects.Tables("Tasks").Select("taskname='" & Replace(TaskName, "'", "''") & "' and projectID='" & ProjectID.ToString & "'")
            If rData.Length > 0 Then
                Exists = True
            Else
                Exists = False
            End If
        End Function

#End Region
    End Class
#End Region

#Region "Global Variables"

    ''' <summary>
    ''' Result of RoundDateTime. DateAfterRounding carries only the date; the time of day is in
    ''' HourAfterRounding and MinsAfterRounding.
    ''' </summary>
    Public Structure RoundedDateTime
        Dim MinsAfterRounding As Integer
        Dim HourAfterRounding As Integer
        Dim DateAfterRounding As Date
    End Structure

    Private Const tmpFileName As String = "\tmpBriveNor.tmp"
    Public Const BaseSource As String = "\My Documents"
    Public Const CurrentVersion As Double = 3.0
    Public Const CopyrightString As String = "BriveNor © 2003-2005 LormeVan Limited, all rights reserved"

#Region "Public Constants"
    ''' <summary>
    ''' Error numbers passed to Err.Raise. ValidateTimes uses 5000 and DurationToMins 5001 directly.
    ''' </summary>
    Public Const _ERR_SETTINGNOTFOUND As Integer = 10001
    Public Const _ERR_NORUNNINGJOB As Integer = 10002
    Public Const _ERR_FILENOTFOUND As Integer = 10003
    Public Const _ERR_BriveNorDataType_INVALID As Integer = 10004
    Public Const _ERR_NODATA As Integer = 10005
    Public Const _ERR_WRITEQUEUED As Integer = 10006
    Public Const _ERR_MAXRUNNINGJOBSEXCEEDED As Integer = 10007
    Public Const _ERR_INVALID_PARENT As Integer = 10008
#End Region

#Region "Misc Enumerations"
    ''' <summary>
    ''' The default DurationFormat of 1 is TimeDisplay, shown as h:mm.
    ''' </summary>
    Public Enum TimeDisplayOptions
        TimeDisplay = 1
        DecimalDisplay = 2
        MinutesDisplay = 3
    End Enum
    ''' <summary>
    ''' The bits of Settings.JobDisplay that GenerateJobString reads.
    ''' </summary>
    Public Enum JobTimes
        Description = 1
        StartTime = 2
        Duration = 4
    End Enum
    ' This is how we tell the 
    ' time entry system we want 
    ' to actually run a full timer, 
    ' one simpel block, or just 
    ' full our/duration
    Public Enum TimeEntryMode
        FullTimer = 1
        Durations = 2
        OneTouchTimer = 3
        BlockPunch = 4
    End Enum

#End Region

#Region "Structures"


    ''' <summary>
    ''' GetPreviousMonth fills this as a half-open range, with LastDay the first day of the
    ''' following month. GetNextMonth sets LastDay to the month's last day.
    ''' </summary>
    Public Structure MonthBounds
        Dim FirstDay As Date
        Dim LastDay As Date
    End Structure
    ''' <summary>
    ''' A value type, so every assignment or Collection.Add stores a copy. Changing a job taken from
    ''' RunningJobs does not change the stored one.
    ''' </summary>
    Public Structure JobDetails
        Public Const ItemType As ObjectType = ObjectType.Job
        Dim JobID As Guid
        Dim ParentID As Guid
        ''' <summary>
        ''' Task, Project and Client share their numbers with ParentType. This is the value stored
        ''' in the ParentType column.
        ''' </summary>
        Dim ParentType As ObjectType
        Dim Description As String
        Dim StartTime As DateTime
        Dim EndTime As DateTime
        Dim Duration As Integer
        Dim Rest As Integer
        Dim nonChargable As ChargableType
        Dim JobStatus As JobStatus
    End Structure

#Region "Tree Structure and Tree Control Objects"
    ''' <summary>
    ''' Peforms an add/update operation for the specified structure.
    '''
    ''' </summary>
    ''' <param name="CopyDataType">An enum that describes the current type of data in the buffer</param>
    ''' <param name="CopyData">the copy buffer for the information in the</param>
    ''' <remarks></remarks>
    Public Structure CopyDataInfo
        Dim dataType As ObjectType
        Dim copyData As Object
        Dim copyAction As CopyActionEnum
        Dim copyStatus As CopyStatusEnum

    End Structure
    ''' <summary>
    ''' What kin dof copy action to perform in the clipboard
    ''' Eventually, later versions will include drag n drop capability!
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CopyActionEnum
        cut = 1 'take this as a cut operation - delete info from source
        copy = 2 'take this as a copy operation - create a new ojbect type in the destination
    End Enum
    Public Enum CopyStatusEnum
        Available = 1 'Data is in the copy buffer
        Unavailable = 0 'no data in buffer
    End Enum
    Public Structure TreeParentInfo
        Dim ItemID As Guid 'The unique identifier for this level 
        Dim Description As String 'a description of the item (i.e client name or project name.
        Dim ItemType As ObjectType 'What type of item the ID/description represents
    End Structure

    Public Shared Function ClientFromRow(ByVal ClientRow As DataRow, Optional ByVal ActiveOnly As Boolean = True) As ClientDetails

        If ActiveOnly = True And ClientRow("Archived") = True Then
            Return Nothing
        Else
            Dim tClient As New ClientDetails
            ' GuidFromString throws when the stored ID is not valid GUID text.
            tClient.ClientID = GuidFromString(ClientRow("Clientid"))
            tClient.ClientName = ClientRow("ClientName")
            tClient.ClientAddress = ClientRow("Address")
            tClient.ClientCountry = ClientRow("Country")
            tClient.Archived = ClientRow("Archived")
            Return tClient
        End If

    End Function
    Public Shared Function ProjectFromRow(ByVal ProjectRow As DataRow, Optional ByVal ActiveOnly As Boolean = True) As ProjectDetails

        If ActiveOnly = True And ProjectRow("Archived") = True Then
            Return Nothing
        Else
            Dim tProject As New ProjectDetails
            tProject.ProjectID = BriveNorData.GuidFromString(ProjectRow("ProjectID"))
            tProject.ClientID = BriveNorData.GuidFromString(ProjectRow("ClientID"))
            tProject.ProjectName = ProjectRow("ProjectName")
            tProject.ProjectManager = ProjectRow("ProjectManager")
            tProject.RateType = ProjectRow("RateType")
            tProject.ProjectRate = ProjectRow("ProjectRate")
            tProject.nonChargable = ProjectRow("Nonchargable")
            tProject.BudgetHours = ProjectRow("BudgetHours")
            tProject.Archived = ProjectRow("Archived")
            Return tProject

        End If

    End Function


#End Region
#End Region


#End Region

#Region "Classes and subroutines"

    Public Shared Function GuidFromString(ByVal GUIDString As String) As Guid
        ' New Guid throws FormatException for text that is not a GUID and ArgumentNullException
        ' for Nothing.
        Return New Guid(GUIDString)
    End Function

    ''' <summary>
    ''' Deletes the temporary file
    ''' </summary>
    ''' <remarks></remarks>
    Public Function closeDB()

        ' Check for existence of temp file
        If System.IO.File.Exists(tmpFileName) Then
            System.IO.File.Delete(tmpFileName)
        End If

    End Function

    ''' <summary>
    ''' Clears the running jobs list from the system
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ClearRunningJobList()
        'needss to close the adapter and connection
        'Remove the newRows command
        RunningJobs = New Collection()
        ' New collections are assigned rather than cleared, so anyone still holding the old
        ' Collection keeps its contents.
        RunningNodes = New Collection()
    End Sub
    ''' <summary>
    ''' Clears the collection of paused jobs.  Paused jobs are not running but have not been ended. (i.e. they can be resumed)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearPausedJobList()
        PausedJobs = New Collection()
    End Sub

    ''' <summary>
    ''' Adds the specified job information to the collection of paused jobs. 
    ''' Does not verify that the job is valid, nor does the function see if the job run time is valid.
    ''' </summary>
    ''' <remarks>This does not access the database to add the job.</remarks>
    Public Sub AddToPausedJobs(ByVal job As JobDetails)
        'the job object is completely populated
        'Add to db
        'refresh job data

        RemovePausedJob(job.JobID)
        ' Removing first lets a job be paused again without Collection.Add throwing on the
        ' duplicate key. The key is the JobID text.
        PausedJobs.Add(job, job.JobID.ToString)

    End Sub

    ''' <summary>
    ''' Adds job to the list of jobs running within the GUI - this collection is not to indefinite or long running - like "paused" jobs.
    ''' The collection is not maintained nor a tally of running job kept.
    ''' </summary>
    ''' <param name="Job">the job class that will be added to the collection of running jobs</param>
    ''' <remarks>there is no validation, outside for max running jobs, and we assume simple add/remove with a GUID key.</remarks>
    Public Sub AddToRunningJobList(ByVal Job As JobDetails)
        'Jobs are objects, that contain pointers to the entries in the tree.
        'Jobs only run off the list - old stuff is moved to file (many thousands of jobs) or they are still runing and
        'maintained in the table (just below)
        'we will also pass this data up to the tray (and the tray managment object will strip out all but the active jobs (can be more than one)
        'we will also provide an easy way to close out running jobs in the future quickly
        'we also need to generate values for the job object itself, which will be stored in the datatable
        'and the collection.  We also generate the tree nodes that we will
        'automatically add to the tray
        If RunningJobs.Count < BriveNorData.DataManager.Settings.MaxConcurrentTimedJobs Then
            'if we have an error - call the error handling routine
            Try
                ' Add throws on a duplicate key, and that exception is swallowed. Adding a job
                ' that is already running leaves the list unchanged.
                RunningJobs.Add(Job, Job.JobID.ToString)
            Catch ex As Exception

            End Try
        Else
            ' With the default MaxConcurrentTimedJobs of 2, a third job raises error 10007.
            Err.Raise(_ERR_MAXRUNNINGJOBSEXCEEDED, "AddToRunningJobList", "Max running jobs has been reached or exceeded", Nothing, Nothing)
        End If

    End Sub


    ''' <summary>
    ''' remove the specified job from the collection of paused jobs
    ''' </summary>
    ''' <param name="jobid">unique identifier of the job that should be removed from the list</param>
    ''' <remarks>No validity or automatic db saving of the job occurs based on this action.  
    ''' Note that if the job does NOT already exist in the collection - this command also returns</remarks>
    Public Sub RemovePausedJob(ByVal jobid As Guid)
        ' Removal is by the JobID text. An ID not in the collection leaves it unchanged.
        For Each PausedJob As BriveNorData.JobDetails In BriveNorData.PausedJobs
            'we are going to iterate through the paused job items, find the one matching the
            'specified key, and delete it from the paused jobs collection
            If PausedJob.JobID.ToString = jobid.ToString Then
                BriveNorData.PausedJobs.Remove(PausedJob.JobID.ToString)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Removes the requested running job from the collection of running jobs.
    ''' </summary>
    ''' <param name="JobID">The GUID in string form of the job to be removed from the collection.</param>
    ''' <remarks>Does not validate the status of the killed job or save the job modification to the database.
    ''' If no valid GUID is found - the function simply returns.</remarks>
    Public Sub RemoveRunningJob(ByVal JobID As Guid)
        'Troll through the running jobs in the gui, find the one specified, and remove it
        For Each RunningJob As BriveNorData.JobDetails In BriveNorData.RunningJobs
            If RunningJob.JobID.ToString = JobID.ToString Then
                BriveNorData.RunningJobs.Remove(RunningJob.JobID.ToString)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Return the job data object for the specified job.  Returns data for first job if no job is specified.
    ''' </summary>
    ''' <param name="JobIDGUIDString">GUID of the requested job or blank for first row (ie: the only running row)</param>
    ''' <returns>a validated running JobDetail object</returns>
    ''' <remarks>Will iterate through the collection of running jobs, return the job specified by the GUID, or return the job at index 0 if no GUID is specified</remarks>
    Public Function GetRunningJobDetails(Optional ByVal JobIDGUIDString As String = "") As JobDetails
        Dim RunningJob As BriveNorData.JobDetails
        For Each RunningJob In BriveNorData.RunningJobs
            ' An empty string returns the first running job. With no running jobs the result is a
            ' default JobDetails.
            If JobIDGUIDString = "" Then
                Return RunningJob
            Else 'we are looking for a specific job
                If RunningJob.JobID.ToString = JobIDGUIDString Then
                    Return RunningJob
                End If
            End If

        Next
        ' An ID that is not running gives a default JobDetails too.
        Return Nothing
    End Function

    ''' <summary>
    ''' Validates the start and end dates specified (as dates) and start/end time (as discrete hours and minutes in string form)
    ''' </summary>
    ''' <param name="ShortStartDate">the short start date we want to validate</param>
    ''' <param name="shortEndDate">the end data we want to validate</param>
    ''' <param name="szStartHour">the string-based start hours we want to validate</param>
    ''' <param name="szStartMins">the String-based starting minutes we want validated</param>
    ''' <param name="szEndHour">the string-based ending hours we want validated</param>
    ''' <param name="szEndMins">the string-based ending mins we want validated</param>
    ''' <param name="szRestTime">the string-based rest times we want validated</param>
    ''' <returns>Valueidtimes structure - with raw starting and ending times, a complete times validation boolean, and calculated
    ''' duration value</returns>
    ''' <remarks>
    ''' 
    ''' Start and endtimes can be either rounded to the nex 15 minute block, or flat-mapped to
    ''' the time specified by hour/minute
    ''' </remarks>
    Public Function ValidateTimes(ByVal ShortStartDate As Date, ByVal shortEndDate As Date, ByVal szStartHour As String, ByVal szStartMins As String, ByVal szEndHour As String, ByVal szEndMins As String, ByVal szRestTime As String) As ValidTimes
        ' The start is rounded back and the end forward, so the range can only grow. Example with
        ' RoundingMethod Expand and block 15: 9:07 to 10:08 becomes 9:00 to 10:15, a Duration of
        ' 75.
        Dim blockstart As RoundedDateTime
        Dim tValidTimes As ValidTimes
        tValidTimes.isCompleteStartStop = False
        tValidTimes.EndTime = Nothing 'set this eqal to nothing to Value if it is needed later on.
        ' A start of "00":"00" means start now. The time comes from Now, unrounded, on
        ' ShortStartDate's date.
        If szStartHour = "00" And szStartMins = "00" Then

            tValidTimes.StartTime = FormatDateTime(FormatDateTime(ShortStartDate, vbShortDate) & " " & FormatDateTime(Now, vbShortTime))
        Else
            ' A non-numeric hour or minute raises error 5000.
            If Not IsNumeric(szStartHour) Or Not IsNumeric(szStartMins) Then
                Err.Raise(5000, "ValidateTimes", "Invalid start time detected", Nothing, Nothing)
            End If
            blockstart = RoundDateTime(ShortStartDate, CInt(szStartHour), CInt(szStartMins), RoundingDirection.Backwards)
            ' The rounded date, hour and minutes are joined as text and parsed back with the
            ' current culture's short date and time formats.
            tValidTimes.StartTime = FormatDateTime(FormatDateTime(blockstart.DateAfterRounding, vbShortDate) & " " & FormatDateTime(CDate(blockstart.HourAfterRounding & ":" & blockstart.MinsAfterRounding), vbShortTime))
        End If
        ' An empty end hour or minute means there is no end time. EndTime stays the default Date,
        ' Duration stays 0 and isCompleteStartStop stays False.
        If szEndHour <> "" And szEndMins <> "" Then
            'there is an ending time specified
            'find the ending time - default to nowm if it is the current day

            If Not IsNumeric(szEndHour) Or Not IsNumeric(szEndMins) Then
                Err.Raise(5000, "ValidateTimes", "Invalid end time detected", Nothing, Nothing)
            End If
            'we only normalize the rounding settings if the full timer is enabled
            '  We do a normalized time to know how long the entry was running
            '  We then do a real time - meaning, normalize but then set to the exact minutes specified by the user.
            blockstart = RoundDateTime(shortEndDate, CInt(szEndHour), CInt(szEndMins), RoundingDirection.Forwards)
            tValidTimes.EndTime = FormatDateTime(FormatDateTime(blockstart.DateAfterRounding, vbShortDate) & " " & FormatDateTime(CDate(blockstart.HourAfterRounding & ":" & blockstart.MinsAfterRounding), vbShortTime))
            'This seems rather unnecessary here - why did I put it in here?
            If tValidTimes.EndTime < tValidTimes.StartTime And ShortStartDate = shortEndDate Then
                ' Only an end before the start on the same date is rejected. With a later end date
                ' the times are not compared.
                Err.Raise(5000, "ValidateTimes", "The end time is prior to the starttime", Nothing, Nothing)
            End If
            If tValidTimes.EndTime > tValidTimes.StartTime Or ShortStartDate < shortEndDate Then
                tValidTimes.isCompleteStartStop = True
            End If
            ' Whole minutes between the rounded times. RestTime is not subtracted.
            tValidTimes.Duration = DateDiff(DateInterval.Minute, tValidTimes.StartTime, tValidTimes.EndTime)

        Else
            '  There IS no endtime.  Adjust the above bit of code to manage this eventuality
            tValidTimes.isCompleteStartStop = False


            ' log out the job using the new start times.
        End If
        'if the time spec is fix out of it, give it ot the start timer cauing a crash
        'Also, if the startddate is before the enddate, the starttime before the current time - we have a problem
        Try
            ' Rest text goes through DurationToMins, and any failure there counts as 0 minutes.
            tValidTimes.RestTime = DurationToMins(szRestTime)
        Catch ex As Exception
            tValidTimes.RestTime = 0
        End Try
        Return tValidTimes
        'Return the start, end, and if both a start and end time are slected flags for this.
    End Function

    ''' <summary>
    ''' converts text duration info to minutes
    ''' </summary>
    ''' <param name="Duration">Duration to be converted to minutes</param>
    ''' <returns>The int value of the "minutes" equivalent of the duration passed to the user.</returns>
    ''' <remarks>
    ''' * removes all string formated characters
    ''' * Checks the dotnet format to see if strings like "1:30" are to be accepted
    ''' * returns 0 if an invalid time format is passed (for now)
    ''' * Hours and minutes are converted to pure minutes
    ''' * Numeric values are first tested as being in the HH:MM format.  If this test fails, it is assumed to be an integer array.
    ''' </remarks>
    Public Shared Function DurationToMins(ByVal Duration As String) As Integer
        'Takes the inputted duration, checks if it is in integersonly
        'format.  If so -> converts to minutes.  If is is non
        'numeric, the function passes to numeric processing whichs trips the string and makes the numerial array


        'NOTE THAT A VALUE OF 0 will be made into 0 minutes.  for a last line return of 0 minutes
        'Strip out the decimal point in the incoming value

        Dim iHours As Integer
        'Function does not yet handle valued 1:30 - only point

        Dim iMins As Integer

        If IsNumeric(Duration) Then

            'First, remove the decimal point from the inputted value
            If DataManager.Settings.AssumeDurationHours = True Then
                ' With AssumeDurationHours set, every number is hours: "2" gives 120 and "1.5"
                ' gives 90. Fractional minutes are rounded when assigned to the Integer.
                iMins = CDbl(Duration) * 60
            Else
                ' Without AssumeDurationHours, a decimal point still means hours ("1.5" gives 90).
                ' A whole number means minutes ("90" gives 90).
                If InStr(Duration, ".") > 0 Then
                    iMins = CDbl(Duration) * 60
                Else
                    iMins = CInt(Duration)
                End If
            End If
        ElseIf InStr(Duration, ":") > 0 Then
            ' "1:30" is not numeric, so it reaches this branch: 1 * 60 + 30 = 90. Text on either
            ' side of the colon that is not a number makes CInt throw.
            iHours = CInt(Mid(Duration, 1, InStr(Duration, ":") - 1))
            iMins = CInt(Mid(Duration, InStr(Duration, ":") + 1))
            iMins = (iHours * 60) + iMins
        ElseIf Duration = "" Then
            ' An empty string is 0 minutes. Any other text raises error 5001.
            iMins = 0
        Else
            Err.Raise(5001, "DurationToMins", "An invalid duration was specified, please fix the incorrect duration and try again")
        End If
        Return iMins
    End Function

    ''' <summary>
    ''' rounds time up to the next 15 minute block
    ''' </summary>
    ''' <param name="specifyTime">Takes the specified time and rounds up to the next 15 minute block</param>
    ''' <returns>a RoundedDateTime structure, which holds the DateTime, hours and minutes of the converted Value</returns>
    ''' <remarks>
    ''' Is an overloaded function - this version requests that time to be rounded is passed as a datetime structure.
    ''' 
    ''' </remarks>
    Public Function RoundDateTime(ByVal specifyTime As DateTime, Optional ByVal BackOrForward As RoundingDirection = RoundingDirection.Backwards) As RoundedDateTime
        Return RoundDateTime(specifyTime.Date, specifyTime.Hour, specifyTime.Minute, BackOrForward)
    End Function

    ''' <summary>
    ''' rounds time up to the next 15 minute block
    ''' </summary>
    ''' <param name="TimeHour">the time to be rounded</param>
    ''' <param name="TimeMin">the time to be rounded</param>
    ''' <returns>a RoundedDateTime structure, which holds hours and minutes of the converted time</returns>
    ''' <remarks>
    ''' Is an overloaded function - this version requests that time to be rounded is passed as in int.
    ''' 
    ''' </remarks>
    Public Function RoundDateTime(ByVal shortDate As Date, ByVal TimeHour As Integer, ByVal TimeMin As Integer, Optional ByVal BackOrForward As RoundingDirection = RoundingDirection.Backwards) As RoundedDateTime
        'Returns the next 15 minute block in time...
        Dim iRounding As Integer
        Dim varMin As Integer = TimeMin
        Dim varHour As Integer = TimeHour
        ' DefaultTimeBlockSize must not be 0, because Mod by zero throws. iRounding is how far the
        ' minutes are past the last block boundary, e.g. 9:07 with block 15 gives 7.
        iRounding = varMin Mod BriveNorData.DataManager.Settings.DefaultTimeBlockSize()
        ' Expand moves the time to a block boundary in the requested direction. With block 15,
        ' 9:07 Backwards gives 9:00 and 9:07 Forwards gives 9:15. Minutes already on a boundary
        ' are unchanged. None, and any other value, leaves the minutes as given.
        Select Case BriveNorData.DataManager.Settings.RoundingMethod
            Case RoundingMethod.Expand
                'Add the 15?20?60 or whatever in minutes less the remainder to the mins.
                'this is correct.
                If iRounding <> 0 Then
                    If BackOrForward = RoundingDirection.Backwards Then
                        'Round backwwards
                        varMin = varMin - iRounding
                    Else
                        'Default ot rounding forwards
                        varMin = varMin + (BriveNorData.DataManager.Settings.DefaultTimeBlockSize - iRounding)
                    End If
                End If

            ' Nearest rounds down when the remainder is at most half a block, ignoring
            ' BackOrForward. With block 20 the half is 10, so 9:10 gives 9:00 and 9:11 gives 9:20.
            Case RoundingMethod.Nearest
                'we are going to round to the direction oft he nearest block, (half-block) away as possible.
                If iRounding <> 0 Then
                    'we are not rounding to the top of the hour - if we are
                    If iRounding <= CInt(FormatNumber(BriveNorData.DataManager.Settings.DefaultTimeBlockSize / 2, 0)) Then
                        varMin = varMin - iRounding
                    Else
                        varMin = varMin + (BriveNorData.DataManager.Settings.DefaultTimeBlockSize - iRounding)
                    End If
                End If
        End Select
        ' When the block size divides 60, rounding up can only reach exactly 60 minutes, and that
        ' is carried into the hour. With block 15 Forwards, 23:55 reaches hour 24, which becomes
        ' hour 0 of the next day.
        If varMin = 60 Then
            varMin = 0
            varHour += 1
            If varHour = 24 Then
                varHour = 0
                'There has to be an override to the orginal date - as if we are rounding we can rounding both hour and date
                shortDate = DateAdd(DateInterval.Day, 1, shortDate)
            End If
        End If
        Dim roundedData As RoundedDateTime
        roundedData.HourAfterRounding = varHour
        roundedData.MinsAfterRounding = varMin
        ' Only the date part survives the round trip through the short date string.
        roundedData.DateAfterRounding = shortDate.ToShortDateString
        Return roundedData
    End Function
    ''' <summary>
    ''' Takes a date and converts it to a short form in MMM xx fromat
    ''' </summary>
    ''' <param name="OrigDate">date to be converted</param>
    ''' <returns>The converted date with the days of the month and first 3 letters of the month name</returns>
    ''' <remarks>Example date "25 Oct"</remarks>
    Private Function FormDate(ByVal OrigDate As Date) As String
        ' Month abbreviations are fixed English text, not taken from the current culture.
        Select Case DatePart(DateInterval.Month, OrigDate)
            Case 1
                FormDate = "Jan"
            Case 2
                FormDate = "Feb"
            Case 3
                FormDate = "Mar"
            Case 4
                FormDate = "Apr"
            Case 5
                FormDate = "May"
            Case 6
                FormDate = "Jun"
            Case 7
                FormDate = "Jul"
            Case 8
                FormDate = "Aug"
            Case 9
                FormDate = "Sep"
            Case 10
                FormDate = "Oct"
            Case 11
                FormDate = "Nov"
            Case 12
                FormDate = "Dec"
        End Select
        FormDate = CStr(DatePart(DateInterval.Day, OrigDate)) & " " & FormDate
    End Function
    ''' <summary>
    ''' Formats the duration according to specifications in the user preference settings
    ''' </summary>
    ''' <param name="Duration">Duration to convert to string form</param>
    ''' <returns>TimeFormat Structure conataining the formatted minutes and the conversion format string</returns>
    ''' <remarks>Duration in minutes, returned in string based on current user settings</remarks>
    Public Shared Function FormatDuration(ByVal Duration As Integer) As TimeFormat

        'this checks if the time should be displayed as decimal
        Dim tempDuration As Decimal
        Dim tmpTimeFormat As TimeFormat
        Dim tFormat As String
        Dim tDuration As String
        Select Case DataManager.Settings.DurationFormat
            Case TimeDisplayOptions.DecimalDisplay ' this is the display mode for 1.30 type format
                ' DecimalDisplay shows hours to two places: 90 gives "1.50" hrs and 100 gives
                ' "1.67" hrs.
                tempDuration = Duration / 60
                tDuration = FormatNumber(tempDuration, 2)
                tFormat = "hrs"
            Case TimeDisplayOptions.MinutesDisplay
                ' MinutesDisplay shows the raw count, e.g. 90 gives "90" mins.
                tDuration = Duration
                tFormat = "mins"
            Case Else
                'Used to cibvert the duration back to decimal
                tempDuration = System.Math.Abs(Duration) / 60
                'used to convert the duration minus decimals back to str5ing minutes
                Dim tHoursText As String = Replace(tempDuration, ",", ".")
                ' The hours are the text of Abs(Duration)/60 cut just after the decimal point. 90
                ' gives 1.5, which is cut to "1." and read as 1. A whole number of hours such as
                ' 120 has no point, so the cut gives "" and tempDuration keeps 2. The Replace lets
                ' the point search work where the decimal separator is a comma.
                tDuration = Mid(System.Math.Abs(Duration) / 60, 1, InStr(tHoursText, "."))
                If IsNumeric(tDuration) Then
                    tempDuration = CInt(tDuration)
                End If

                ' Minutes are padded to two digits, so 125 becomes "2:05" and 90 becomes "1:30".
                If (Duration Mod 60) < 10 Then
                    tDuration = CStr(tempDuration) & ":0" & CStr(Duration Mod 60)
                Else
                    tDuration = CStr(tempDuration) & ":" & CStr(Duration Mod 60)
                End If
                tFormat = "hrs"
        End Select
        'Return the string for the current Duration Value
        tmpTimeFormat.FormatedDuration = tDuration
        tmpTimeFormat.FormatString = tFormat
        FormatDuration = tmpTimeFormat
    End Function
    ''' <summary>
    ''' Returns the string representation of the job details after adding it to the running jobs collection
    ''' </summary>
    ''' <param name="JobDetails">jobdetails structure fully loaded to be added to the job information</param>
    ''' <param name="Duration">units procssed</param>
    ''' <param name="RestTime">units not procesed (does not incliude pauses - just resting</param>
    ''' <returns>String value of the job name, with date and hours</returns>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Public Function GenerateJobString(ByVal JobDetails As JobDetails, ByVal Duration As Integer, ByVal RestTime As Integer) As String

        Dim tmpStr As String
        Dim Formatteddata As TimeFormat
        ' we will alsways want the duration value from the full Duration
        ' - rest and must include the session pauses.
        If (Duration - RestTime) < 0 Then
            ' A negative net time, where rest exceeds duration, is shown as zero.
            Formatteddata = FormatDuration(0)
        Else
            Formatteddata = FormatDuration(Duration - RestTime)
        End If
        tmpStr = ""
        ' JobDisplay is a bit set: 1 is the description, 2 the date and 4 the duration. 0 gives
        ' date, duration and unit, e.g. "25 Oct 1:30 hrs". The default 6 gives "25 Oct (1:30 hrs)
        ' " and 7 gives "25 Oct - Coding (1:30 hrs) ".
        If DataManager.Settings.JobDisplay = 0 Then
            tmpStr = tmpStr & FormDate(JobDetails.StartTime.ToString) & " " & Formatteddata.FormatedDuration & " " & Formatteddata.FormatString
        Else
            If (DataManager.Settings.JobDisplay And JobTimes.StartTime) Then
                tmpStr = FormDate(JobDetails.StartTime.ToString)
                If DataManager.Settings.JobDisplay And JobTimes.Description Then
                    tmpStr = tmpStr & " -"
                End If
            End If
            If (DataManager.Settings.JobDisplay And JobTimes.Description) Then
                ' When description is the only bit set, the string is the bare description with no
                ' leading space.
                If DataManager.Settings.JobDisplay = JobTimes.Description Then
                    tmpStr = JobDetails.Description
                Else
                    tmpStr = tmpStr & " " & JobDetails.Description
                End If
            End If
            If (DataManager.Settings.JobDisplay And JobTimes.Duration) Then
                ' When duration is the only bit set, it is shown without brackets, e.g. "1:30
                ' hrs".
                If DataManager.Settings.JobDisplay = JobTimes.Duration Then
                    tmpStr = Formatteddata.FormatedDuration & " " & Formatteddata.FormatString
                Else
                    tmpStr = tmpStr & " (" & Formatteddata.FormatedDuration & " " & Formatteddata.FormatString & ") "
                End If
            End If

        End If
        GenerateJobString = tmpStr

    End Function

    ''' <summary>
    ''' Gets a list of current users available in the database
    ''' </summary>
    ''' <returns>
    ''' collectio nof profiles - a collection is used for easy access
    ''' </returns>
    ''' <remarks>
    ''' Each time we load this file, we query the master project list an put all
    ''' the data in a collection. We the search this collection for the
    ''' current user.  
    ''' </remarks>
    Public Function GetProfileList() As Collection

        'Need to pull this information from the report template portion of the file
        'Returns null if the table has yet to be creted or 
        'Returns null if the table exists, but no profile structures have been
        'created in the database.
        Dim tProfileList As New Collection
        'create an array for holding the data report templates
        Dim column() As DataRow
        Dim tProfile As ProfileDetails
        Dim i As Integer
        ' Needs a UserProfile table in dsSettings, which InitializeSettings does not create.
        column = DataManager.dsSettings.Tables("UserProfile").Select()
        For i = 0 To UBound(column)
            tProfile = Nothing
            tProfile.ProfileName = column(i).Item("profilename")
            tProfile.CompanyName = column(i).Item("profilecompanyname")
            tProfile.TaxName = column(i).Item("profiletaxname")
            tProfile.TaxNumber = column(i).Item("profileTaxnumber")
            If IsDBNull(column(i).Item("ProfileTaxMultiplier")) = True Or column(i).Item("ProfileTaxMultiplier") = "" Then
                tProfile.TaxMultipliter = 0
            Else
                tProfile.TaxMultipliter = CType(column(i).Item("ProfileTaxMultiplier"), Double)
            End If

            tProfile.UserName = column(i).Item("profileUserName")
            tProfile.Address = column(i).Item("ProfileAddress")
            tProfile.City = column(i).Item("ProfileCity")
            tProfile.State = column(i).Item("profileState")
            If IsDBNull(column(i).Item("ProfileCountry")) = True Then
                tProfile.Country = ""
            Else
                tProfile.Country = column(i).Item("ProfileCountry")
            End If
            tProfileList.Add(tProfile)
        Next
        If tProfileList.Count > 0 Then Return tProfileList
    End Function

    ''' <summary>
    ''' Returns the name of the client based on the Value provided
    ''' </summary>
    ''' <param name="ClientID">the clientID we would like to look up</param>
    ''' <remarks>
    ''' If a currect user is not found - a new user will be created and the current username selected
    ''' </remarks>
    Public Shared Function GetClientDetails(ByVal ClientID As Guid) As ClientDetails

        ' Exactly one match fills the details. None or several give blank strings, Archived False
        ' and an empty ClientID.
        Dim tempRow() As DataRow = DataManager.dsProjects.Tables("Clients").Select("clientid='" & ClientID.ToString & "'")
        Dim tClient As ClientDetails

        If tempRow.Length = 1 Then
            'If found - fill the object
            tClient = New ClientDetails
            'found the user in the db - populate the client object
            tClient.ClientName = tempRow(0)("ClientName")
            tClient.ClientAddress = tempRow(0)("Address")
            tClient.ClientCountry = tempRow(0)("Country")
            tClient.Archived = tempRow(0)("Archived")
            tClient.ClientID = ClientID
        Else
            tClient = New ClientDetails
            tClient.ClientName = ""
            tClient.ClientAddress = ""
            tClient.ClientCountry = ""
            tClient.Archived = False
            tClient.ClientID = Nothing
        End If


        Return tClient
    End Function
    ''' <summary>
    ''' Gets the current selected profile
    ''' </summary>
    ''' <returns>it will attempt to retreive and user profile
    ''' It will then look up the profile name and try to pull information regarding that 
    ''' profile.  If no profiel is found a new profile with the name of the current
    ''' username is created.
    ''' </returns>
    ''' <param name="ProfileName">profileName for which to get a profile</param>
    ''' <remarks>if no user profile table is found in the database, it will return
    ''' a profile name that is simple the current user.</remarks>
    Public Function GetProfile(ByVal ProfileName As String) As ProfileDetails
        Dim tempRow() As DataRow
        ' Needs a UserProfile table in dsSettings. Anything other than exactly one match returns a
        ' default ProfileDetails.
        tempRow = DataManager.dsSettings.Tables("UserProfile").Select("profilename='" & Replace(ProfileName, "'", "''") & "'")
        Dim tProfile As ProfileDetails
        If tempRow.Length = 1 Then
            tProfile.ProfileName = tempRow(0).Item("profilename")
            tProfile.CompanyName = tempRow(0).Item("profilecompanyname")
            tProfile.TaxName = tempRow(0).Item("profiletaxname")
            tProfile.TaxNumber = tempRow(0).Item("profileTaxnumber")
            'We need some exception handling here ot deal with a null valued profiletaxmultiplier field.
            If IsDBNull(tempRow(0).Item("ProfileTaxMultiplier")) = True Or tempRow(0).Item("ProfileTaxMultiplier") = "" Then
                tProfile.TaxMultipliter = 0
            Else
                tProfile.TaxMultipliter = CType(tempRow(0).Item("ProfileTaxMultiplier"), Double)
            End If

            ' For generator version 1.7 the values sit one column along. UserName is read from
            ' ProfileName, Address from ProfileUserName and City from ProfileAddress.
            If DataManager.Settings.GeneratorVersion = 1.7 Then
                'If we are working with 1.7 - the original version worked with the error
                tProfile.UserName = (tempRow(0).Item("ProfileName"))
                tProfile.Address = (tempRow(0).Item("ProfileUserName"))
                tProfile.City = CType(tempRow(0).Item("ProfileAddress"), String)
            Else
                'We are using version 2.0 onwards - make the address correct in the tProfile variable
                tProfile.UserName = (tempRow(0).Item("profileUserName"))
                tProfile.Address = (tempRow(0).Item("ProfileAddress"))
                tProfile.City = tempRow(0).Item("ProfileCity")
            End If

            tProfile.State = tempRow(0).Item("profileState")
            If IsDBNull(tempRow(0).Item("ProfileCountry")) = True Then
                tProfile.Country = ""
            Else
                tProfile.Country = tempRow(0).Item("ProfileCountry")
            End If
        Else
            Return Nothing

        End If
        Return tProfile
    End Function

    ''' <summary>
    ''' updates the client table with  the given client data
    ''' </summary>
    ''' <param name="clientdata">the clientDetails class to be added or modified in the client table</param>
    ''' <remarks>clientdata should contain a valid structured object.  The object will be added if it does not exist, modified if it exists (ie same name other values change) and the client data file WILL be written to disk.</remarks>
    Public Sub updateClient(ByVal clientdata As ClientDetails, Optional ByVal addNew As Boolean = False)
        'Search the client table - find a match based on the clientiD being the same.
        'update the row based on the Values given
        'tClientRowID is a temprow ID 
        'Option2 - if it exists in the db - overwrite it if not use the above Method
        If addNew Then
            ' Adding a ClientID already in the table throws on the primary key.
            Dim newRow As DataRow = DataManager.dsProjects.Tables("Clients").NewRow()
            newRow("ClientID") = clientdata.ClientID
            newRow("ClientName") = clientdata.ClientName
            newRow("Address") = clientdata.ClientAddress
            newRow("Country") = clientdata.ClientCountry
            newRow("Archived") = clientdata.Archived
            DataManager.dsProjects.Tables("clients").Rows.Add(newRow)
        Else
            ' The update matches by ClientID. With no match nothing changes, but the file is still
            ' written below.
            Dim tempRow() As DataRow = DataManager.dsProjects.Tables("Clients").Select("clientid='" & clientdata.ClientID.ToString & "'")
            If tempRow.Length = 1 Then
                tempRow(0)("ClientName") = clientdata.ClientName
                tempRow(0)("Address") = clientdata.ClientAddress
                tempRow(0)("Country") = clientdata.ClientCountry
                tempRow(0)("Archived") = clientdata.Archived
                ' AcceptChanges only marks the row unchanged; WriteXml writes the current values
                ' either way.
                tempRow(0).AcceptChanges()
            End If
        End If
        ' The whole project dataset is rewritten on every call.
        DataManager.WriteProjectFile()
    End Sub
    ''' <summary>
    ''' adds clientdata to the client table
    ''' </summary>
    ''' <param name="ClientData">the client data object to be inserted into the datatable</param>
    ''' <returns>No value is returned - the variable return exists solely to retain the legacy code</returns>
    ''' <remarks>The ClientData must be filled.  If the client is an existing client - (validated by the guid) - the client data will be overwritten by the presence of the new object.</remarks>
    Public Function AddClient(ByVal ClientData As BriveNorData.ClientDetails) As Integer
        ' Always returns 0.
        updateClient(ClientData, True)
        Exit Function
    End Function

    ''' <summary>
    ''' add project description to the project database
    ''' </summary>
    ''' <param name="ProjectData">
    ''' Takes the information contained in the passed record set and add it to the local dataset.
    ''' This is then committed to the database and saved regularly
    ''' </param>
    ''' <remarks></remarks>
    Public Sub AddProject(ByVal ProjectData As BriveNorData.ProjectDetails)
        UpdateProject(ProjectData, True)
    End Sub
    ''' <summary>
    ''' Updates the project table with the information supplied in the clientData structure.  Either adds new or modified if exists.
    ''' </summary>
    ''' <param name="ProjectData">the client object data to be addedt o the client table</param>
    ''' <param name="AddNew">Does not work right nowusing boolean.  This function simply updates the DB regardless of the present of the record or not.</param>
    ''' <remarks>Does NOT write to file </remarks>
    Public Sub UpdateProject(ByVal ProjectData As BriveNorData.ProjectDetails, Optional ByVal AddNew As Boolean = False)
        ' A new row needs a unique ProjectID and, where the Clients relation exists, a ClientID
        ' that is present in Clients.
        If AddNew Then
            Dim newRow As DataRow = DataManager.dsProjects.Tables("Projects").NewRow()
            newRow("ProjectID") = ProjectData.ProjectID
            newRow("clientID") = ProjectData.ClientID
            newRow("projectname") = ProjectData.ProjectName
            newRow("projectmanager") = ProjectData.ProjectManager
            newRow("ratetype") = ProjectData.RateType
            newRow("NonChargable") = ProjectData.nonChargable
            newRow("ProjectRate") = ProjectData.ProjectRate
            newRow("BudgetHours") = ProjectData.BudgetHours
            newRow("Archived") = ProjectData.Archived
            DataManager.dsProjects.Tables("Projects").Rows.Add(newRow)
        Else
            Dim tempRow() As DataRow = DataManager.dsProjects.Tables("Projects").Select("ProjectID='" & ProjectData.ProjectID.ToString & "'")
            If tempRow.Length = 1 Then
                tempRow(0)("clientID") = ProjectData.ClientID
                tempRow(0)("projectname") = ProjectData.ProjectName
                tempRow(0)("projectmanager") = ProjectData.ProjectManager
                tempRow(0)("ratetype") = ProjectData.RateType
                tempRow(0)("NonChargable") = ProjectData.nonChargable
                tempRow(0)("ProjectRate") = ProjectData.ProjectRate
                tempRow(0)("BudgetHours") = ProjectData.BudgetHours
                tempRow(0)("Archived") = ProjectData.Archived
                tempRow(0).AcceptChanges()
            End If
        End If
        ' Writes the project file whether or not a row was added or found.
        DataManager.WriteProjectFile()

    End Sub

    ''' <summary>
    ''' Updates the task database
    ''' </summary>
    ''' <param name="TaskDetails">The taskdetails structure that holds the task to be added/updated</param>
    ''' <param name="addNew">Does not work right now.</param>
    ''' <remarks>This sub optimaly determines if a value exists - if it does not it will add the new data, if it does exist it will update the DB
    ''' It will write to disk as well for future archiving technologies.</remarks>
    Public Sub UpdateTask(ByVal TaskDetails As TaskDetails, Optional ByVal addNew As Boolean = False)
        ' The update branch can move a task to another project, because projectid is overwritten.
        If addNew Then
            'make a new record and update it in the DB
            Dim newRow As DataRow = DataManager.dsProjects.Tables("tasks").NewRow()
            newRow("TaskID") = TaskDetails.TaskID
            newRow("taskname") = TaskDetails.TaskName
            newRow("projectid") = TaskDetails.ProjectID
            newRow("nonchargable") = TaskDetails.NonChargable
            DataManager.dsProjects.Tables("tasks").Rows.Add(newRow)
        Else
            Dim tempRow() As DataRow = DataManager.dsProjects.Tables("tasks").Select("taskid='" & TaskDetails.TaskID.ToString & "'")
            If tempRow.Length = 1 Then
                tempRow(0)("taskname") = TaskDetails.TaskName
                tempRow(0)("projectid") = TaskDetails.ProjectID
                tempRow(0)("nonchargable") = TaskDetails.NonChargable
                tempRow(0).AcceptChanges()
            End If
        End If
        DataManager.WriteProjectFile()
    End Sub
    ''' <summary>
    ''' Stub code to maintain compatibility with v1.7 remove code (later version can use UpdateTask command)
    ''' </summary>
    ''' <param name="tsD">the tskdetails object to be updated/added in the taskdetasets</param>
    ''' <remarks></remarks>
    Public Function AddTask(ByVal tsD As BriveNorData.TaskDetails)
        UpdateTask(tsD, True)
        Exit Function
    End Function

    ''' <summary>
    ''' Returns the ClientID of the selected client
    ''' </summary>
    ''' <param name="ClientName">Thename of the project for which to seek a match</param>
    ''' <returns>GUID of the found client</returns>
    ''' <remarks>Function returns the GUID of the project as a template</remarks>
    Public Function GetClientID(ByVal ClientName As String) As Guid
        ' A name that matches no client or several clients leaves the result at its default Guid.
        Dim rData() As DataRow = DataManager.dsProjects.Tables("Clients").Select("clientname='" & Replace(ClientName, "'", "''") & "'")
        If rData.Length = 1 Then
            Dim tempGUID As String = rData(0).Item("ClientID")
            GetClientID = New Guid(tempGUID)
        End If
        DataManager.dsProjects.Tables("Clients").Select("")
    End Function

    ''' <summary>
    ''' Gets the project ID based on the clientID and project name
    ''' </summary>
    ''' <param name="ClientID">unique Value of the client to be searched</param>
    ''' <param name="ProjectName">Name of the project to search for</param>
    ''' <returns>returns anyGUID projects that matchs the criteria.  Tests for uniquness, so hould only retrun one project</returns>
    ''' <remarks></remarks>
    Public Function GetProjectID(ByVal ClientID As Guid, ByVal ProjectName As String) As Guid
        Dim rData() As DataRow = DataManager.dsProjects.Tables("Projects").Select("projectname='" & Replace(ProjectName, "'", "''") & "' and clientid='" & ClientID.ToString & "'")
        If rData.Length = 1 Then
            Dim tempGUID As String = rData(0).Item("ProjectID")
            GetProjectID = New Guid(tempGUID)
        End If
        DataManager.dsProjects.Tables("Projects").Select("")
    End Function

    ''' <summary>
    ''' Returns the project ID if the project exists - retreives the values
    ''' </summary>
    ''' <param name="projectID">Value of the project where are looking</param>
    ''' <returns>A projectDetails structure with the project information</returns>
    ''' <remarks>Based on GUID</remarks>
    Public Shared Function GetProjectDetails(ByVal projectID As Guid) As ProjectDetails
        Dim rData() As DataRow
        'We could imnprove performance by added data table structure - but at the moment this will work (I think)
        Dim projRowID As String = projectID.ToString
        Dim tProject As New ProjectDetails

        rData = DataManager.dsProjects.Tables("Projects").Select("ProjectID='" & projRowID & "'")
        ' When not exactly one row matches, the function ends without Return and gives Nothing.
        If rData.Length = 1 Then
            tProject.ProjectID = projectID
            tProject.ProjectName = rData(0).Item("ProjectName")
            tProject.ProjectRate = rData(0).Item("ProjectRate")
            tProject.BudgetHours = rData(0).Item("BudgetHours")
            tProject.RateType = rData(0).Item("RateType")
            tProject.Archived = rData(0).Item("Archived")
            tProject.nonChargable = rData(0).Item("NonChargable")
            If IsDBNull(rData(0).Item("ProjectManager")) Then
                tProject.ProjectManager = ""
            Else
                tProject.ProjectManager = rData(0).Item("ProjectManager")
            End If

            'client ID calcs!
            Dim tmpGUID As String = rData(0).Item("ClientID")
            tProject.ClientID = New Guid(tmpGUID)
            Return tProject
        End If
    End Function

    ''' <summary>
    ''' Returns the ID of the selected task given the information provided as to client and project data
    ''' </summary>
    ''' <param name="ClientName">name of the client for which we are searching</param>
    ''' <param name="ProjectName">name of the project for which we are searching</param>
    ''' <param name="TaskName">name of the task for which we are searching</param>
    ''' <returns>the unique GUID based on the client name and project name, based on EXACt match</returns>
    ''' <remarks></remarks>
    Public Function GetTaskID(ByVal ClientName As String, ByVal ProjectName As String, ByVal TaskName As String) As Guid
        Dim tmpClientID As Guid = GetClientID(ClientName)
        Dim tmpProjectID As Guid = GetProjectID(tmpClientID, ProjectName)
        Dim rData() As DataRow = DataManager.dsProjects.Tables("Tasks").Select("Taskname='" & Replace(TaskName, "'", "''") & "' and projectid='" & tmpProjectID.ToString & "'")
        If rData.Length = 1 Then
            Dim tempGUID As String = rData(0).Item("TaskID")
            GetTaskID = New Guid(tempGUID)
        End If
        DataManager.dsProjects.Tables("Tasks").Select("")
    End Function

    ''' <summary>
    ''' Gets the object with the provided taskID
    ''' </summary>
    ''' <param name="TaskID">TaskID of the requested Task object</param>
    ''' <returns>The task object</returns>
    ''' <remarks></remarks>
    Public Function GetTaskDetails(ByVal TaskID As Guid) As TaskDetails
        Dim rData() As DataRow
        'We could imnprove performance by added data table structure - but at the moment this will work (I think)
        Dim szTaskID As String = TaskID.ToString
        Dim tTask As New TaskDetails
        rData = DataManager.dsProjects.Tables("Tasks").Select("taskid='" & szTaskID & "'")

        ' When not exactly one row matches, the function gives Nothing.
        If rData.Length = 1 Then
            tTask.TaskID = TaskID
            tTask.NonChargable = rData(0).Item("nonchargable")
            Dim tGuid As String = rData(0).Item("projectid")
            tTask.ProjectID = New Guid(tGuid)
            tTask.TaskName = rData(0).Item("taskname")
            Return tTask
        End If
    End Function

    ''' <summary>
    ''' Add a job to the collection of jobs
    ''' </summary>
    ''' <param name="JobData">The fully populated job to add to the jobs collection</param>
    ''' <remarks>
    ''' The jobcollection holds info for the current day, and sortofhaphazardly for recent days.  
    ''' </remarks>
    Public Sub AddJob(ByVal JobData As JobDetails)
        'If the job is a task or clientjobs, throw an error
        If JobData.ParentType = ObjectType.Client Or JobData.ParentType = ObjectType.Job Then
            ' Client and Job parents raise error 10008, so a job hangs off a task or a project.
            Err.Raise(_ERR_INVALID_PARENT, "AddJob", "The selected target is not valid for a job parent", Nothing, Nothing)
        End If
        'the jobs are already instantiated, complete with the jobid.  The job is also already added to the collection

        'Append jobData to the historic datatable

        Dim newRow As DataRow = DataManager.dsJobData.Tables("Jobs").NewRow()
        newRow("JobID") = JobData.JobID
        newRow("ParentType") = JobData.ParentType
        newRow("parentid") = JobData.ParentID
        newRow("description") = JobData.Description
        ' Times are stored as text through toSQLDate, to the minute.
        newRow("starttime") = toSQLDate(JobData.StartTime)
        newRow("endtime") = toSQLDate(JobData.EndTime)
        newRow("Duration") = JobData.Duration
        newRow("Rest") = JobData.Rest
        newRow("Nonchargable") = JobData.nonChargable
        newRow("jobstatus") = JobData.JobStatus
        DataManager.dsJobData.Tables("Jobs").Rows.Add(newRow)
        ' Each added job rewrites the job file, which keeps only jobs from the first day of last
        ' month onward.
        DataManager.WriteJobFile()
    End Sub

    ''' <summary>
    ''' Updates the job on the backend, given the parameters supplied
    ''' </summary>
    ''' <param name="Jobid">JobID of the selected running job</param>
    ''' <param name="EndTime">endtime of the running job</param>
    ''' <param name="minDuration">Duration of the job, in minutes since midnight</param>
    ''' <param name="szComments">running comments of the describeitem</param>
    ''' <param name="resttime">length of time resting</param>
    ''' <remarks>Oldest iteration of function to maintain compatibility.  Function searches the jobfile for the jobid specified and persists all job value</remarks>
    Public Sub FinishJob(ByVal Jobid As Guid, ByVal EndTime As DateTime, ByVal minDuration As Integer, ByVal szComments As String, ByVal resttime As Integer)

        'This is an old iteration of the FinishJob function and is sort of functionally conplete.
        'Just like the updateclient sub - everything is working in layers.  Next step is to call
        'the client write function at the beginning/end of each day and we will have a working
        'client DB!!


        Dim tempRow() As DataRow = DataManager.dsJobData.Tables("Jobs").Select("jobid='" & Jobid.ToString & "'")
        ' Exactly one row must match, otherwise nothing changes. The file is still written.
        If tempRow.Length = 1 Then
            tempRow(0)("EndTime") = toSQLDate(EndTime)
            tempRow(0)("duration") = minDuration
            tempRow(0)("description") = szComments
            tempRow(0)("rest") = resttime
            tempRow(0)("jobstatus") = JobStatus.Completed
            tempRow(0).AcceptChanges()
        End If

        'make changes to the TaskText field and check jobFinished to see if we need to remove it from the 
        'table.
        DataManager.WriteJobFile()
    End Sub

    ''' <summary>
    ''' Updates values in a job data record, given the specified key.
    ''' </summary>
    ''' <param name="Jobid">The guid of the job - selects the row to edit</param>
    ''' <param name="StartTime">start time of the specified jo</param>
    ''' <param name="EndTime">End time of the job specified</param>
    ''' <param name="szComment">description of the jobitem</param>
    ''' <param name="minDuration">Duration of the job, in minutes, since midnight of the start date</param>
    ''' <param name="RestTime">time spent in "rest" mode</param>
    ''' <param name="JobStatus">Defines the stat of the jo (running, paused complete) as a JobStatus enum value</param>
    ''' <remarks>Considered to be an old iteration, but this version still works</remarks>
    Public Sub UpdateJob(ByVal Jobid As Guid, ByVal StartTime As DateTime, ByVal EndTime As DateTime, ByVal szComment As String, ByVal minDuration As Integer, ByVal RestTime As Integer, ByVal JobStatus As Integer)

        'This is an old iteration of the FinishJob function and is sort of functionally conplete.
        'Just like the updateclient sub - everything is working in layers.  Next step is to call
        'the client write function at the beginning/end of each day and we will have a working
        'client DB!!

        ' ParentID, ParentType and NonChargable are left as they are.
        Dim tempRow() As DataRow = DataManager.dsJobData.Tables("Jobs").Select("jobid='" & Jobid.ToString & "'")
        If tempRow.Length = 1 Then
            tempRow(0)("StartTime") = toSQLDate(StartTime)
            tempRow(0)("EndTime") = toSQLDate(EndTime)
            tempRow(0)("duration") = minDuration
            tempRow(0)("description") = szComment
            tempRow(0)("rest") = RestTime
            tempRow(0)("jobstatus") = JobStatus
            tempRow(0).AcceptChanges()
        End If

        'make changes to the TaskText field and check jobFinished to see if we need to remove it from the 
        'table.
        DataManager.WriteJobFile()
    End Sub
    ''' <summary>
    ''' Updates values in a job data record, given the specified key.
    ''' </summary>
    ''' <remarks>Modern iteration of same function</remarks>
    Public Sub UpdateJob(ByVal JobDetails As JobDetails)

        'This is an old iteration of the FinishJob function and is sort of functionally conplete.
        'Just like the updateclient sub - everything is working in layers.  Next step is to call
        'the client write function at the beginning/end of each day and we will have a working
        'client DB!!

        Dim szJobID As String = JobDetails.JobID.ToString

        ' Unlike the overload above, NonChargable is written too. ParentID and ParentType are not.
        Dim tempRow() As DataRow = DataManager.dsJobData.Tables("Jobs").Select("jobid='" & szJobID & "'")
        If tempRow.Length = 1 Then
            tempRow(0)("StartTime") = toSQLDate(JobDetails.StartTime)
            tempRow(0)("EndTime") = toSQLDate(JobDetails.EndTime)
            tempRow(0)("duration") = JobDetails.Duration
            tempRow(0)("description") = JobDetails.Description
            tempRow(0)("rest") = JobDetails.Rest
            tempRow(0)("nonchargable") = JobDetails.nonChargable
            tempRow(0)("jobstatus") = JobDetails.JobStatus
            tempRow(0).AcceptChanges()
        End If

        'make changes to the TaskText field and check jobFinished to see if we need to remove it from the 
        'table.
        DataManager.WriteJobFile()
    End Sub

    ''' <summary>
    ''' For the specified jobid, change the parent table that it is associated with
    ''' </summary>
    ''' <param name="JobID">The job to be moved</param>
    ''' <param name="NewParentID">Parent to which to assign the job.  This parent MUST be available in teh tree structure or zebrabox tasks will appear</param>
    ''' <param name="NewParentType">type fo the parent to which the job is to be mmodified</param>
    ''' <remarks>THIS FUNCTION DOES NO TYPE CHECKING </remarks>
    Public Sub ChangeJobTask(ByVal JobID As Guid, ByVal NewParentID As Guid, ByVal NewParentType As BriveNorData.ObjectType)
        Dim tempRow() As DataRow
        tempRow = DataManager.dsJobData.Tables("Jobs").Select("Jobid='" & JobID.ToString & "'")
        ' The file is written only when the job is found. Nothing checks that NewParentID exists.
        If tempRow.Length = 1 Then
            tempRow(0)("parentID") = NewParentID
            tempRow(0)("Parenttype") = NewParentType
            tempRow(0).AcceptChanges()
            DataManager.WriteJobFile()
        End If

    End Sub

    ''' <summary>
    ''' gets jobs running based on the SQL DB (not maintained in the Global GUI controlled collection)
    ''' </summary>
    ''' <returns>A jobdetail structure for the single rnning job</returns>
    ''' <remarks>pulls job data from the DB with a jobstatus of 1 (paused = 2, complete = 0).  If the num records = 1, it populates the structure and return it to the calling function.  If the num-records <> 1, it throws a no-running-jobs exception and returns.</remarks>
    Public Function GetRunningJob() As JobDetails
        'Gets the current running job (as appropriate, be default <not implemented> is to get only one job.
        'right now, this can be used to seek both the running job and the paused jobs.  The function
        'first searches within jobstatus = 1.  If it finds one a).  If it does not find one ,it searches 
        'for all jobstatus = 2 such vlaues


        Dim tempRow() As DataRow = DataManager.dsJobData.Tables("Jobs").Select("jobstatus>0")
        ' jobstatus>0 matches both InProgress (1) and Paused (2). Exactly one such job must exist,
        ' otherwise error 10002 is raised.
        If tempRow.Length = 1 Then
            GetRunningJob = Nothing
            Dim tempGUID As String = tempRow(0).Item("JobID")
            GetRunningJob.JobID = New Guid(tempGUID)
            GetRunningJob.ParentType = tempRow(0).Item("parenttype")
            tempGUID = tempRow(0).Item("ParentID")
            GetRunningJob.ParentID = New Guid(tempGUID)
            GetRunningJob.Description = tempRow(0).Item("description")
            GetRunningJob.StartTime = fromSQLDate(tempRow(0).Item("starttime"))
            If IsDBNull(tempRow(0).Item("endtime")) Then
                GetRunningJob.EndTime = Nothing
            Else
                GetRunningJob.EndTime = fromSQLDate(tempRow(0).Item("endtime"))
            End If
            GetRunningJob.Duration = tempRow(0).Item("Duration")
            GetRunningJob.nonChargable = tempRow(0).Item("nonchargable")
            GetRunningJob.JobStatus = tempRow(0).Item("jobstatus")
            GetRunningJob.Rest = tempRow(0).Item("rest")
        Else
            GetRunningJob = Nothing
            Err.Raise(_ERR_NORUNNINGJOB, "getrunningjob", "No running job found", Nothing, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Retrieves the current jobs on file based on the filterString SQL string
    ''' </summary>
    ''' <param name="filterString">SQL format string (nonvalidating - only works for JOBS - not data settings) for job data to be pulled from the jobs data</param>
    ''' <returns>A collection of jobs that were found based on the input from the SQL command</returns>
    ''' <remarks>Returns all the jobs that meet the filter string SQL command and pass validations sub, from the BriveNorData job files</remarks>
    Public Function GetJobList(ByVal filterString As String) As Collection
        'Reads the specified file name - returns a collection objct with 0 = false or 1 = success
        'and a collection containing 
        'Name of the table should either be what ever the name of the file is or BriveNorJobs
        Dim lDataArray() As DataRow
        Dim convertString As String
        Dim MakeGuid As Guid
        Dim tmpJob As JobDetails
        Dim tmpCollection As New Collection
        Dim iRowManager As Integer
        ' filterString is a DataTable.Select expression on Jobs, e.g. "jobstatus=0". An empty
        ' string selects every row that is not deleted.
        lDataArray = DataManager.dsJobData.Tables("Jobs").Select(filterString)

        For iRowManager = 0 To UBound(lDataArray)
            tmpJob = Nothing
            'Need to make guids here then convert to strings

            convertString = lDataArray(iRowManager).Item("jobid")
            MakeGuid = New Guid(convertString)
            tmpJob.JobID = MakeGuid
            tmpJob.ParentType = lDataArray(iRowManager).Item("parenttype")
            convertString = lDataArray(iRowManager).Item("parentid")
            MakeGuid = New Guid(convertString)
            tmpJob.ParentID = MakeGuid
            tmpJob.Description = lDataArray(iRowManager).Item("description")
            ' The stored text is turned into a Date by the implicit conversion, which uses the
            ' current culture.
            tmpJob.StartTime = lDataArray(iRowManager).Item("StartTime")
            If IsDBNull(lDataArray(iRowManager).Item("endtime")) Then
                tmpJob.EndTime = Nothing
            Else
                tmpJob.EndTime = lDataArray(iRowManager).Item("EndTime")
            End If
            tmpJob.Duration = lDataArray(iRowManager).Item("Duration")
            tmpJob.nonChargable = lDataArray(iRowManager).Item("NonChargable")
            tmpJob.JobStatus = lDataArray(iRowManager).Item("jobstatus")
            tmpJob.Rest = lDataArray(iRowManager).Item("rest")
            tmpCollection.Add(tmpJob)
        Next
        GetJobList = tmpCollection
    End Function
    ''' <summary>
    ''' returns a collection of jobs for the time span specified by the object type, object ID, and time span specified by the start/end dates.
    ''' This includes all parent/child jobs based on the ObjectTypeID
    ''' </summary>
    ''' <param name="sObjectType">The selected parent type</param>
    ''' <param name="ObjectID">The parent ID to find related children</param>
    ''' <param name="startDate">Starting range for the date pull</param>
    ''' <param name="endDate">ending range for the date pull</param>
    ''' <param name="getDescendents">not used on the current iteration.  Allows exntension to encompass all children of the children.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetJobList(ByVal sObjectType As ObjectType, _
            ByVal ObjectID As Guid, _
            ByVal startDate As DateTime, _
            ByVal endDate As DateTime, _
            Optional ByVal getDescendents As Boolean = False, _
            Optional ByVal IncludeArchived As Boolean = False) As Collection
        ' This collection will be a collection of jobs defined in memory with the parameters given in the parameters.  
        ' This was created for report generation.  Report generation requires either a +/- exact match
        ' So, summaries by week, by day, by project, by client and all descendents are serviced by this function.
        Dim lChildTable As String 'Get all the records from the table passed to this routine - but based on the objectid
        Dim lChildFieldName As String ' the name of the unique field in the child table
        Dim ChildType As ObjectType 'The type of object in the child table
        Dim szQuery As String 'Query to execut against the child table
        Dim tmpCollection As New Collection ' declare the collection that will eventually hold the data
        Dim ChildCollection As New Collection
        Dim tmpJobDetail As JobDetails
        Dim ChildRows As DataRow()
        Dim i As Integer
        ' Each level looks up its children and recurses. Client goes to its projects, project to
        ' its tasks, and task goes straight to jobs. Jobs from the children are collected first,
        ' then the jobs parented on this object.
        Select Case sObjectType
            Case ObjectType.Client
                lChildTable = "Projects"
                lChildFieldName = "ProjectID"
                ChildType = ObjectType.Project
                'This will get all the clients
                'get a list of all the children for the current client AND all generations of children

                'return a list of ready clients
                'next - get a list of all the projects
                If IncludeArchived Then
                    ' IncludeArchived only decides which projects a client query visits. It is not
                    ' passed to the recursive calls.
                    szQuery = "clientid='" & ObjectID.ToString & "'"
                Else
                    szQuery = "archived=0 and  clientid='" & ObjectID.ToString & "'"
                End If

            Case ObjectType.Project
                '''This If/else loop is started because we were dealing with a vairable scope issue
                lChildTable = "tasks"
                lChildFieldName = "taskID"
                ChildType = ObjectType.Task
                szQuery = "projectid='" & ObjectID.ToString & "'"

            Case ObjectType.Task
                lChildTable = "jobs"
                lChildFieldName = "parentid"
                ChildType = ObjectType.Job
                szQuery = "parentid='" & ObjectID.ToString & "'"
        End Select
        If sObjectType <> ObjectType.Task Then ' exit the loop if it is a job
            'pull the array of descendent tasks into the array
            ChildRows = DataManager.dsProjects.Tables(lChildTable).Select(szQuery)
            Dim jObjectID As String
            'if this is anything other than a singular task - we get all the sub-objects and add
            'the specified job to the tmpCollection
            For i = 0 To UBound(ChildRows)
                ' A child ID that is not valid GUID text makes New Guid throw and ends the whole
                ' query.
                jObjectID = ChildRows(i)(lChildFieldName)
                'We are now passing the original query's datespan to all the children
                ChildCollection = GetJobList(ChildType, New Guid(jObjectID), startDate, endDate, getDescendents)
                'add everything in the local cloection to the return cloection
                For Each tmpJobDetail In ChildCollection
                    tmpCollection.Add(tmpJobDetail)
                Next

            Next
        End If
        ' Selects jobs attached directly to this object with the same ParentType, in a half-open
        ' date range. Example: startDate 2 May 00:00 and endDate 9 May 00:00 return jobs started
        ' from 2 May up to 8 May 23:59. The comparison is on toSQLDate text.
        szQuery = "parentid='" & ObjectID.ToString & "' and parenttype=" & sObjectType & " and starttime <'" & toSQLDate(endDate) & "' and starttime >='" & toSQLDate(startDate) & "'"
        ' add our programmatically specified SQL command to the job
        Dim openRow() As DataRow = DataManager.dsJobData.Tables("Jobs").Select(szQuery)
        For i = 0 To UBound(openRow)
            tmpJobDetail = MakeJobFromRow(openRow(i))
            'we dont check to see if the record the project already exists
            tmpCollection.Add(tmpJobDetail)
        Next
        Return tmpCollection
    End Function

    ''' <summary>
    ''' Creates an instance of jobdetail from a JobRow datatable containing valid jobdata info
    ''' </summary>
    ''' <param name="JobRow">Job object containing appropriate job data fields</param>
    ''' <returns>Jobdetail structure!</returns>
    ''' <remarks></remarks>
    Public Function MakeJobFromRow(ByVal JobRow As DataRow) As JobDetails
        ' A Nothing row returns a default JobDetails.
        MakeJobFromRow = Nothing
        If Not IsNothing(JobRow) Then
            Dim tmpJob As New JobDetails
            Dim tmpGuid As String
            Dim TmpJobID As Guid
            tmpGuid = JobRow("jobid")
            TmpJobID = New Guid(tmpGuid)
            tmpJob.JobID = TmpJobID
            tmpJob.ParentType = JobRow("parenttype")
            tmpGuid = JobRow("parentid")
            TmpJobID = New Guid(tmpGuid)
            tmpJob.ParentID = TmpJobID
            tmpJob.Description = JobRow("description")
            tmpJob.StartTime = JobRow("StartTime")
            If IsDBNull(JobRow("endtime")) Then
                tmpJob.EndTime = Nothing
            Else
                tmpJob.EndTime = JobRow("EndTime")
            End If
            tmpJob.Duration = JobRow("Duration")
            tmpJob.nonChargable = JobRow("NonChargable")
            tmpJob.JobStatus = JobRow("jobstatus")
            tmpJob.Rest = JobRow("rest")
            MakeJobFromRow = tmpJob
        End If
    End Function

    ''' <summary>
    ''' Get the historical job details for the given job
    ''' </summary>
    ''' <param name="JobID">JobID of the selected job for which we need the data</param>
    ''' <returns>A collection of jobs - should always be length 1 is success or length 0 if failure</returns>
    ''' <remarks>Runs a query on the internal jobtable and returns the job information specified by the JobID value</remarks>
    Public Function GetJobDetails(ByVal JobID As Guid) As JobDetails
        'BOnit simply populates the daily table with jobdata - if we could 
        'get a Value thatdetermined wi
        Dim DataInfoDetails() As DataRow = DataManager.dsJobData.Tables("Jobs").Select("jobid='" & JobID.ToString & "'")
        Dim i As Integer
        Dim tmpJob As JobDetails
        ' When several rows match the last one wins. When none match, a default JobDetails is
        ' returned.
        For i = 0 To UBound(DataInfoDetails) Step 1
            tmpJob = Nothing
            Dim tmpGUID As String = DataInfoDetails(i).Item("jobid")
            Dim tmpJobGUID As Guid
            tmpJobGUID = New Guid(tmpGUID)

            tmpJob.JobID = tmpJobGUID
            tmpJob.ParentType = DataInfoDetails(i).Item("parenttype")
            tmpGUID = DataInfoDetails(i).Item("parentid")
            tmpJobGUID = New Guid(tmpGUID)
            tmpJob.ParentID = tmpJobGUID
            tmpJob.Description = DataInfoDetails(i).Item("description")
            tmpJob.StartTime = DataInfoDetails(i).Item("starttime")
            If IsDBNull(DataInfoDetails(i).Item("endtime")) Then
                tmpJob.EndTime = Nothing
            Else
                tmpJob.EndTime = DataInfoDetails(i).Item("endtime")
            End If
            tmpJob.Duration = DataInfoDetails(i).Item("Duration")
            tmpJob.nonChargable = DataInfoDetails(i).Item("Nonchargable")
            tmpJob.JobStatus = DataInfoDetails(i).Item("jobstatus")
            tmpJob.Rest = DataInfoDetails(i).Item("rest")
        Next
        Return tmpJob
    End Function

    ''' <summary>
    ''' Deletes the specified task from the database (called from the GUI)
    ''' </summary>
    ''' <param name="taskid">The unique GUID of the task to delete</param>
    ''' <remarks>The GUID is searched on the task table, and if found is de-populated.  
    ''' NO attempt is made to check job data - associated data IS deleted here.  
    ''' This puts a dependancy on the calling function to require wait status before calling this function</remarks>
    Public Sub DeleteTask(ByVal taskid As Guid)
        'Jobs associated with the current Task will also be deleted, as will any requests to assign 
        'jobs to tasks.
        'First, look up the client
        'get the clientname or id for this client and look up associated tasks
        'Foreach task in tasks, look up jobs - and delete jobs
        'then, delete tasks
        Dim i As Integer
        Dim tmpRow() As DataRow
        ' Jobs are matched by parentid alone, whatever their ParentType.
        tmpRow = DataManager.dsJobData.Tables("Jobs").Select("parentid='" & taskid.ToString & "'")
        For i = 0 To UBound(tmpRow)
            tmpRow(i).Delete()
        Next
        ' AcceptChanges drops the deleted rows from memory and also commits any other pending
        ' change in Jobs. Neither file is written here, so callers must call WriteJobFile and
        ' WriteProjectFile.
        DataManager.dsJobData.Tables("Jobs").AcceptChanges()
        tmpRow = DataManager.dsProjects.Tables("tasks").Select("Taskid='" & taskid.ToString & "'")
        For i = 0 To UBound(tmpRow)
            tmpRow(i).Delete()
        Next
        DataManager.dsProjects.Tables("tasks").AcceptChanges()
    End Sub

    ''' <summary>
    ''' Deletes the job record pointed to by GUID ONLY from the database
    ''' </summary>
    ''' <param name="jobid">GUID of the job to be deleted.  No error checking or exception handling exists.  Nothing at all occurs if the GUID is not row rizogneizeable on teh data</param>
    ''' <remarks></remarks>
    Public Sub DeleteJob(ByVal jobid As Guid)
        Dim i As Integer
        Dim tmpRow() As DataRow
        tmpRow = DataManager.dsJobData.Tables("Jobs").Select("jobid='" & jobid.ToString & "'")
        For i = 0 To UBound(tmpRow)
            tmpRow(i).Delete()
        Next
        ' Only the in-memory table changes; the job file is not written.
        DataManager.dsJobData.Tables("Jobs").AcceptChanges()
    End Sub

    ''' <summary>
    ''' Deletes the selected project given the GUID
    ''' </summary>
    ''' <param name="ProjectID">the GUID of the selected project</param>
    ''' <remarks>Deletes the project from the project file, and deletes all associated tasks and job data based on the project ID</remarks>
    Public Sub DeleteProject(ByVal ProjectID As Guid)
        'deletes tasks and related jobs
        Dim i As Integer
        Dim tmpRow As DataRow()
        Dim rStr As String
        Dim guIDConversion As Guid
        ' Tasks go first so that DeleteTask removes each task's jobs before the project row is
        ' deleted.
        tmpRow = DataManager.dsProjects.Tables("Tasks").Select("projectid='" & ProjectID.ToString & "'")
        For i = 0 To UBound(tmpRow)
            'For each task - delete the job data associated to form the task kill
            rStr = tmpRow(i)("taskID")
            guIDConversion = New Guid(rStr)
            DeleteTask(guIDConversion)
        Next
        DataManager.dsProjects.Tables("Tasks").AcceptChanges()
        ' Jobs booked to the project itself go too.
        tmpRow = DataManager.dsJobData.Tables("Jobs").Select("parentid='" & ProjectID.ToString & "'")
        For i = 0 To UBound(tmpRow)
            tmpRow(i).Delete()
        Next
        DataManager.dsJobData.Tables("Jobs").AcceptChanges()
        tmpRow = DataManager.dsProjects.Tables("Projects").Select("Projectid='" & ProjectID.ToString & "'")
        For i = 0 To UBound(tmpRow)
            tmpRow(i).Delete()
        Next
        DataManager.dsProjects.Tables("Projects").AcceptChanges()
    End Sub

    ''' <summary>
    ''' Deletes the selected client given the unique GUID
    ''' </summary>
    ''' <param name="ClientID">GUID of the client to delete</param>
    ''' <remarks>Deletes the client - calling deleteproject for each project - which calls deletetask which then deletes jobdata</remarks>
    Public Sub DeleteClient(ByVal ClientID As Guid)
        'we need to pull the projects and task that are connected to the client
        'and delete those first
        Dim i As Integer
        Dim tmpRow As DataRow()
        Dim rStr As String
        Dim guIDConversion As Guid
        ' Projects go first, and each one removes its tasks and those tasks' jobs.
        tmpRow = DataManager.dsProjects.Tables("projects").Select("clientid='" & ClientID.ToString & "'")
        For i = 0 To UBound(tmpRow)
            rStr = tmpRow(i)("projectid")
            guIDConversion = New Guid(rStr)
            DeleteProject(guIDConversion)
        Next
        DataManager.dsProjects.Tables("Projects").AcceptChanges()

        tmpRow = DataManager.dsProjects.Tables("clients").Select("Clientid='" & ClientID.ToString & "'")

        For i = 0 To UBound(tmpRow)
            tmpRow(i).Delete()
        Next
        DataManager.dsProjects.Tables("clients").AcceptChanges()
    End Sub

    ''' <summary>
    ''' removes/deletes all instances of the blanks in a date string
    ''' converts the datestring to a string in the ODBC yyyy-mm-dd hh:mm:ss format
    ''' </summary>
    ''' <param name="dateString">a date to be converted to a string in ODBC yyyy-mm-dd hh:mm:ss format</param>
    ''' <returns>the odbc string representation of the date string.  No error handling required here.</returns>
    ''' <remarks>dateString any date parse-able by the underlying time library</remarks>
    Public Overloads Shared Function toSQLDate(ByVal dateString As Date) As String

        'Corrects the formation of the odbc string time format to allow SQL compatibility
        'Takes the odbc format of yyyy/m/d h:m:s and convert it to 
        Dim yyyy, mm, dd, hh, mi As Integer
        Dim sqlformatteddate As String
        ' Builds "yyyy-mm-dd hh:mm" with month, day, hour and minute padded to two digits.
        ' Example: 5 Mar 2005 9:07:42 gives "2005-03-05 09:07". Seconds are dropped.
        yyyy = DatePart(DateInterval.Year, dateString)
        mm = DatePart(DateInterval.Month, dateString)
        If mm < 10 Then
            sqlformatteddate = CStr(yyyy) & "-0" & CStr(mm)
        Else
            sqlformatteddate = CStr(yyyy) & "-" & CStr(mm)
        End If
        dd = DatePart(DateInterval.Day, dateString)
        If dd < 10 Then
            sqlformatteddate = sqlformatteddate & "-0" & CStr(dd)
        Else
            sqlformatteddate = sqlformatteddate & "-" & CStr(dd)
        End If

        hh = DatePart(DateInterval.Hour, dateString)
        If hh < 10 Then
            sqlformatteddate = sqlformatteddate & " 0" & CStr(hh)
        Else
            sqlformatteddate = sqlformatteddate & " " & CStr(hh)
        End If

        ' The year is not padded, so a default Date (year 1) becomes "1-01-01 00:00".
        mi = DatePart(DateInterval.Minute, dateString)

        If mi < 10 Then
            sqlformatteddate = sqlformatteddate & ":0" & mi
        Else
            sqlformatteddate = sqlformatteddate & ":" & mi
        End If

        Return sqlformatteddate

    End Function

    ''' <summary>
    ''' Takes the SQL formated datastad, pulls it from the database as a string, and converts it to the VB datetime format (ready for formatting)
    ''' </summary>
    ''' <param name="dateValue">date string to be converted</param>
    ''' <returns>datetime value of the passed date string</returns>
    ''' <remarks>datestring must be in the format yyyy-mm-dd hh:mm:ss for proper formatting.</remarks>
    Public Shared Function fromSQLDate(ByVal dateValue As Object) As DateTime
        '  The incoming string s a string in the format of 2005-02-28 m:s:ss
        'convert the string to a vb dote ad pass it to the calling function
        'Really, all VB does is a simple replacement of the "-" with "/" in this function.

        fromSQLDate = System.Convert.ToDateTime(dateValue) 'this simple fucntion takes as-is strings fromt eh DB and converts them to VB udpates

    End Function

    ''' <summary>
    ''' when a customer selects archive
    ''' this functions runs and cycles the valuestring to the archived format
    ''' </summary>
    ''' <param name="Itemtype">string value of the item to be archived, either client or project format</param>
    ''' <param name="Itemname">name of the item to be archived (update requires client nmae or project name</param>
    ''' <remarks>The itemtype should be either clients or proejcts.
    ''' Itemname must either be clientname or projectname respectively.
    ''' no error checking or exception handling specified.  Silently fails if no item exists.
    ''' </remarks>
    Public Function ArchiveItem(ByVal Itemtype As String, ByVal Itemname As String)

        ' Needs to update the itemtype file and 
        Dim tmpRow() As DataRow
        ' Itemtype must be exactly "Clients" for clients; any other text searches projects.
        ' Project names are matched across all clients, so a name used under two clients matches
        ' two rows and nothing changes.
        If Itemtype = "Clients" Then
            tmpRow = DataManager.dsProjects.Tables("Clients").Select("clientname='" & Replace(Itemname, "'", "''") & "'")
        Else
            tmpRow = DataManager.dsProjects.Tables("projects").Select("projectname='" & Replace(Itemname, "'", "''") & "'")
        End If
        If tmpRow.Length = 1 Then
            tmpRow(0)("Archived") = 1
            tmpRow(0).AcceptChanges()
        End If
        ' The file is written even when nothing matched.
        DataManager.WriteProjectFile()
    End Function

    ''' <summary>
    ''' Takes the value of an archived object and makes it current
    ''' </summary>
    ''' <param name="Itemtype">Item type to unarchive (object type)</param>
    ''' <param name="Itemname">Item name to unarchive (project/client name specifically)</param>
    ''' <remarks></remarks>
    Public Function UnArchiveItem(ByVal Itemtype As ObjectType, ByVal Itemname As String)

        ' Needs to update the itemtype file and 
        Dim tmpRow() As DataRow
        Select Case Itemtype
            Case ObjectType.Client
                tmpRow = DataManager.dsProjects.Tables("Clients").Select("clientname='" & Replace(Itemname, "'", "''") & "'")
            Case ObjectType.Project
                tmpRow = DataManager.dsProjects.Tables("projects").Select("projectname='" & Replace(Itemname, "'", "''") & "'")
            Case Else
                tmpRow = DataManager.dsProjects.Tables("tasks").Select("projectname='" & Replace(Itemname, "'", "''") & "'")
        End Select

        'First, verify that the row is unique before updating (just to be on the safe side)
        If tmpRow.Length = 1 Then
            tmpRow(0)("Archived") = 0
            tmpRow(0).AcceptChanges()
        End If
        DataManager.WriteProjectFile()
    End Function

    ''' <summary>
    ''' adds a reporting format object to the settings file
    ''' </summary>
    ''' <param name="rptFormat"></param>
    ''' <remarks>Settings object added to the settings table in the userpreferences file</remarks>
    Public Sub AddReportFormat(ByVal rptFormat As ReportFormat)
        ' Needs a ReportTemplates table in dsSettings, which InitializeSettings does not create.
        ' The row reaches disk with the next SaveSettings, which writes every table in dsSettings.
        Dim tempRow() As DataRow
        'Do a select on the template name to make sure it is not cloned!
        tempRow = DataManager.dsSettings.Tables("ReportTemplates").Select("TemplateName='" & Replace(rptFormat.Name, "'", "''") & "'")
        If tempRow.Length > 0 Then
            MsgBox("A report name with the specified row already exists", vbExclamation, "Invalid Name")
        Else
            With rptFormat
                ' Values are positional: name, columns, profile name and template file must follow
                ' the table's column order.
                DataManager.dsSettings.Tables("ReportTemplates").Rows.Add(.Name, .Columns, .Profile.ProfileName, .TemplateFile)
            End With
            DataManager.dsSettings.Tables("ReportTemplates").AcceptChanges()
        End If

    End Sub

    ''' <summary>
    ''' Get the columns for the requested report template
    ''' </summary>
    ''' <param name="ReportName">Name of the template for which to query</param>
    ''' <returns>a string array containing the values that box selected for the chosen report</returns>
    ''' <remarks>the columns array is not a simple array of values, but a forward delimited string in a particular format</remarks>
    Public Function GetReportTemplate(ByVal ReportName) As String
        Dim ColumnString As String
        ' No match, or several, returns Nothing.
        Dim tempRow() As DataRow = DataManager.dsSettings.Tables("ReportTemplates").Select("TemplateName='" & Replace(CStr(ReportName), "'", "''") & "'")
        If tempRow.Length = 1 Then
            ColumnString = tempRow(0)("TemplateColumns")
        End If
        Return ColumnString 'this is a string of values selected
    End Function

    ''' <summary>
    ''' Based on a report name, returns the reporting format class - based on the report name
    ''' </summary>
    ''' <param name="ReportName">Name of the report (unique value) to be returned</param>
    ''' <returns>ReportingFormat class - not populated if no report template is found</returns>
    ''' <remarks>the columns array is not a simple array of values, but a forward delimited string in a particular format</remarks>
    Public Function GetReportFormat(ByVal ReportName As String) As BriveNorData.ReportFormat
        ' A null profile gives an empty ProfileDetails. A profile name with no UserProfile row
        ' gives the default from GetProfile.
        Dim column() As DataRow = DataManager.dsSettings.Tables("ReportTemplates").Select("TemplateName='" & Replace(ReportName, "'", "''") & "'")
        GetReportFormat = Nothing
        If column.Length = 1 Then
            GetReportFormat.Columns = column(0).Item("TemplateColumns")
            GetReportFormat.Name = ReportName
            If IsDBNull(column(0).Item("profile")) = False Then
                GetReportFormat.Profile = GetProfile(column(0).Item("Profile"))
            Else
                GetReportFormat.Profile = New ProfileDetails
            End If
            If IsDBNull(column(0).Item("InvoiceTemplate")) = False Then
                GetReportFormat.TemplateFile = column(0).Item("InvoiceTemplate")
            Else
                GetReportFormat.TemplateFile = ""
            End If

        End If
    End Function

    ''' <summary>
    ''' Renames a specified item from an available type
    ''' </summary>
    ''' <param name="ItemType">enum value of the file to be updated (ie job, project, client, task)</param>
    ''' <param name="ItemID">ID of the element to be renamed</param>
    ''' <param name="NewName">Newe value of the project - existing length of projectname</param>
    ''' <remarks>NewTask string should be a string of TaskName.Length or less
    ''' </remarks>
    Public Sub RenameItem(ByVal ItemType As ObjectType, ByVal ItemID As Guid, ByVal NewName As String)
        Dim nameColumn As String
        Dim tempRow() As DataRow
        Select Case ItemType
            Case ObjectType.Project
                tempRow = DataManager.dsProjects.Tables("Projects").Select("projectid='" & ItemID.ToString & "'")
                nameColumn = "projectname"
            Case ObjectType.Task
                tempRow = DataManager.dsProjects.Tables("Tasks").Select("taskid='" & ItemID.ToString & "'")
                nameColumn = "taskname"
            ' Any type other than Project or Task, Job included, renames a client.
            Case Else
                tempRow = DataManager.dsProjects.Tables("Clients").Select("clientid='" & ItemID.ToString & "'")
                nameColumn = "clientname"
        End Select
        If tempRow.Length = 1 Then
            tempRow(0)(nameColumn) = NewName
            tempRow(0).AcceptChanges()
        End If
        DataManager.WriteProjectFile()

    End Sub
    ''' <summary>
    ''' Returns the object type of the passed structure
    ''' </summary>
    ''' <param name="ObjectDetails">Object/structure to analyse</param>
    ''' <returns>Object type of the passed structure, or ObjectType.Job if its a jobdatastructure.  
    ''' returns ObjectType.NotSelected if the type cannpt be determined</returns>
    ''' <remarks></remarks>
    Public Function GetObjectType(ByVal ObjectDetails As Object) As ObjectType

        'This routine should take the loaded selected object's value and 
        'return its type.
        If IsNothing(ObjectDetails) Then
            'This routine should be passed a datatype object and return the object type
            Return ObjectType.NotSelected
        Else
            Try
                ' The cast only succeeds for a boxed TreeParentInfo. Any other object, JobDetails
                ' included, throws and is reported as Job.
                Return CType(ObjectDetails, TreeParentInfo).ItemType
            Catch ex As Exception
                Return ObjectType.Job
            End Try
        End If
    End Function

    ''' <summary>
    ''' Makes the jobs scheduled for the object tree, all non chargable for the time-bounds
    ''' </summary>
    ''' <param name="ParentType">Parent type for which teh jobs were scheduled</param>
    ''' <param name="ParentID">tree ID of the object to schedule for non chargable-ness</param>
    ''' <param name="NonChargable">type of non-chargablility (chargeable, non-cahrgeable billable...)</param>
    ''' <remarks>Note that this reassignment only holds for the selected parent object scheduled for the next layer - not for the object passed.</remarks>
    Public Sub SetJobChargability(ByVal ParentType As ObjectType, ByVal ParentID As Guid, ByVal NonChargable As BriveNorData.ChargableType)
        'gets a list of jobs scheduled for a parent object tree and removes
        'sets them to be non-chargable or not
        Select Case ParentType
            ' Only jobs whose parent is exactly this project or task change; jobs under the
            ' project's tasks do not.
            Case ObjectType.Project, ObjectType.Task  'the only two object types that can "have" other items
                'return immediate children of the specified object treee
                Dim tempRow() As DataRow = DataManager.dsJobData.Tables("Jobs").Select("parenttype=" & CType(ParentType, Integer) & " and parentid='" & ParentID.ToString & "'")
                Dim i As Integer
                ' Rows change in memory only, and the next WriteJobFile writes them.
                For i = 0 To tempRow.Length - 1 Step 1
                    'step through and set the data in the db to Nonchargable
                    tempRow(i).Item("nonchargable") = NonChargable
                Next
            Case Else
                'return nothing - an impossible scenario
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Accerpts either a project/task and returns a chargable status based on the ID.  This function is called recursively
    ''' to find all items that may, potentially override the objects
    ''' </summary>
    ''' <param name="ObjectType">Object type of the item to be scanned for chargability</param>
    ''' <param name="ObjectID">ID of the object for which to test for chargability</param>
    ''' <returns>ChargeableType value.  In cases where an invalid type is specified, or no value is returned, the default chargable type is the current ID determined by the private ID</returns>
    ''' <remarks></remarks>
    Public Function isObjectNonChargable(ByVal ObjectType As ObjectType, ByVal ObjectID As Guid) As BriveNorData.ChargableType
        Dim FieldName As String
        ' Jobs live in the job dataset, projects and tasks in the project dataset.
        Dim tDataSet As DataSet = DataManager.dsProjects
        Dim tDataTable As String
        'return FALSE if only a nonchargable method is passed - it is TRUE >0 or <0 if  we pass task <or> project type
        isObjectNonChargable = ChargableType.Chargable
        ' Starts at Chargable and only changes when exactly one project, task or job row matches.
        Select Case ObjectType
            Case ObjectType.Project
                tDataTable = "projects"
                FieldName = "ProjectID"
            Case ObjectType.Task
                tDataTable = "tasks"
                FieldName = "TaskID"
            Case ObjectType.Job
                'pull from memory 
                tDataTable = "jobs"
                FieldName = "JobID"
                tDataSet = DataManager.dsJobData

        End Select
        Dim ChargeRow() As DataRow = tDataSet.Tables(tDataTable).Select(FieldName & "='" & ObjectID.ToString & "'")
        If ChargeRow.Length = 1 Then
            isObjectNonChargable = CType(ChargeRow(0).Item("NonChargable"), Integer)
        End If


    End Function

#End Region
End Class
