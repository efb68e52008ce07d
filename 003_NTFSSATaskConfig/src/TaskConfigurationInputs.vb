' Turns an XML task configuration into scheduled-task records in the configured back-end database,
' either an Access file or SQL Server. StartTaskCreation drives the whole path. It first calls
' InitializeForAppChanges to read SQLServerDetails.xml and set the shared ADConnectionManager
' state (back end, authentication, database mode). It then makes sure a config file exists,
' deserializes it into InputtedReportParameters, and calls PreFillTaskDatabases once per task.
' That method rewrites the task's rows through positional-parameter commands and registers the
' task in Schedules.XML.
Imports System.Data.OleDb
Imports System
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports System.IO
Imports System.Xml.Serialization
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSAuditorManager

''' <summary>
''' Loads task definitions from XML and writes them into the schedule tables, relying on
''' module-level settings shared through ADConnectionManager and mGlob.
''' </summary>
Public Class TaskConfigurationInputs
    ''' <summary>
    ''' Source name passed to WriteToLog by most methods here, so logged failures can be traced to
    ''' this class.
    ''' </summary>
    Private Const C_HEADER As String = "NTFSSATaskConfig"
    ''' <summary>
    ''' Bare file name resolved under CurrentPath; it serves as the fallback config location when
    ''' the caller's path does not exist.
    ''' </summary>
    Public Property ConfigFilename As String = "NTFSSATaskConfig.xml"
    ''' <summary>
    ''' Task name given to the default report entry whenever a config file has to be generated or
    ''' repaired.
    ''' </summary>
    Public Const DEFAULT_TASK As String = "NTFSSADefaultTask"
    ''' <summary>
    ''' Replaced with a fresh instance inside InitializeForAppChanges, so the tables it checks
    ''' belong to the back end selected there.
    ''' </summary>
    Public GObj_DataHandler As NTFSAuditorManager.DataHandler = New NTFSAuditorManager.DataHandler()
    ''' <summary>
    ''' Filled by GetReportInputsFromConfigFile and iterated by StartTaskCreation; until a file is
    ''' read it holds an empty TaskInputs.
    ''' </summary>
    Public Property InputtedReportParameters As TaskInputs = New TaskInputs
    Private BLN_CheckDB As Boolean

    ''' <summary>
    ''' GUI Application uses this function
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeDatabaseSettings()
        Dim blnIsWinAuth As Boolean
        Dim IsMultipleDBSupported As Boolean
        Dim bln_DB As String
        Try
            ' Export and Settings folders are created before anything reads or writes the settings
            ' XML inside them.
            If (Not Directory.Exists(CurrentPath("Export", True))) Then
                MkDir(CurrentPath("Export", True))
            End If
            If (Not Directory.Exists(CurrentPath("Settings", True))) Then
                MkDir(CurrentPath("Settings", True))
            End If
            ' When no database settings file exists, one is written with Access ("MDB") as the
            ' back end and the current ADConnectionManager values, and the load is flagged as
            ' first-time.
            If (Not File.Exists(System.IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"))) Then
                CheckandCreateDatabaseSettings(System.IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
                IsFirstTimeLoad = True
            End If

            ' Assigning Nothing to a Boolean gives False, so both flags start False and keep that
            ' value if FindDatabase finds no row.
            blnIsWinAuth = Nothing
            IsMultipleDBSupported = Nothing
            bln_DB = FindDatabase(System.IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"), blnIsWinAuth, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, IsMultipleDBSupported)
            ' Only the exact result "MDB" selects Access. Any other result, including the
            ' String.Empty returned when no usable row exists, selects SQL Server.
            If bln_DB = "MDB" Then
                ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess
            Else
                ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer
            End If

            ' The flag read from the file is mapped inversely: False gives MultipleDB and True
            ' gives SingleDB. A settings file lacking that column yields True and therefore
            ' SingleDB.
            If Not IsMultipleDBSupported Then
                ADConnectionManager.SQLDatabaseCreation = NTFSSecurityManagementSuiteCommon.mGlob.SQLDatabaseCreation.MultipleDB
            Else
                ADConnectionManager.SQLDatabaseCreation = NTFSSecurityManagementSuiteCommon.mGlob.SQLDatabaseCreation.SingleDB
            End If
            ' With SQL authentication the password is not read from the XML; it is fetched from
            ' the profile store by user name.
            If (Not blnIsWinAuth) Then
                ADConnectionManager.CurrentAuthMode = NTFSSecurityManagementSuiteCommon.mGlob.AuthenticationMode.SQLAuthentication
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName)
            Else
                ADConnectionManager.CurrentAuthMode = NTFSSecurityManagementSuiteCommon.mGlob.AuthenticationMode.WindowsAuthentication
            End If
            If ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer Then

                ' SQL Server with SQL authentication counts as first-time load if server, user or
                ' password is empty. Windows authentication needs no credential check here.
                If Not blnIsWinAuth Then
                    If (String.IsNullOrEmpty(ADConnectionManager.SQLServerName) Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserName) Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserPassword)) Then
                        IsFirstTimeLoad = True
                    End If
                End If
            End If
            ' The enumeration mode is read in a second pass over the same file and written
            ' straight into ADConnectionManager.EnumerationMode by reference.
            FindEnumMode(System.IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"), ADConnectionManager.EnumerationMode)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_HEADER, "InitializeDatabaseSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first usable "Database Details" row and returns its DATABASE value, passing the
    ''' other settings back through the ByRef arguments. With no file, no tables or no matching row
    ''' it returns String.Empty and leaves those arguments as they were.
    ''' </summary>
    Public Function FindDatabase(ByVal FilePath As String, ByRef blnIsWindows As Boolean, ByRef strSQLServerName As String, ByRef strSQlServerUserName As String, ByRef IsMUltipleDb As Boolean) As String

        Dim databaseSetup As String = String.Empty
        Dim DbDs As New DataSet("DATABASEPROFILE")
        Try
            If (File.Exists(FilePath)) Then
                DbDs.ReadXml(FilePath)
                If (DbDs.Tables.Count > 0) Then

                    ' Keeps only rows whose DATABASE column differs from the quoted comparison
                    ' value. The loop below leaves after the first such row, so later rows are
                    ' ignored.
                    Dim tmpRowArray() As DataRow = DbDs.Tables("Database Details").Select("[DATABASE]<>" & Quotes(""))
                    Dim dr As DataRow
                    For Each dr In tmpRowArray
                        databaseSetup = dr("DATABASE").ToString
                        ' String column values are converted implicitly to Boolean. A value that
                        ' cannot convert throws, is logged, and the function still returns
                        ' whatever DATABASE value was already read.
                        blnIsWindows = dr("Iswindows").ToString
                        strSQLServerName = dr("SQLServerName").ToString
                        strSQlServerUserName = dr("SQLServerUserName").ToString
                        ' A file with five or fewer columns lacks IsSingleDatabaseSupported, so
                        ' the flag defaults to True.
                        If DbDs.Tables("Database Details").Columns.Count > 5 Then
                            IsMUltipleDb = dr("IsSingleDatabaseSupported").ToString
                        Else
                            IsMUltipleDb = True
                        End If
                        ' Jumps past the Catch to the shared return so the first matching row ends
                        ' the search.
                        GoTo theExit
                    Next

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_HEADER, "FindDatabase")
        End Try
theExit:
        ' Both the normal path and the error path return through this label. A failure after the
        ' DATABASE value was read still returns that value.
        FindDatabase = databaseSetup
    End Function
    ''' <summary>
    ''' Uses the same row selection as FindDatabase but returns True only when a row was found and
    ''' its EnumMode was assigned. EnumMode is left untouched when False is returned.
    ''' </summary>
    Public Function FindEnumMode(ByVal FilePath As String, ByRef EnumMode As Integer) As Boolean

        Dim databaseSetup As String = String.Empty
        Dim DbDs As New DataSet("DATABASEPROFILE")
        Dim bln_Result As Boolean = False
        Try
            If (File.Exists(FilePath)) Then
                DbDs.ReadXml(FilePath)
                If (DbDs.Tables.Count > 0) Then

                    Dim tmpRowArray() As DataRow = DbDs.Tables("Database Details").Select("[DATABASE]<>" & Quotes(""))
                    Dim dr As DataRow
                    For Each dr In tmpRowArray
                        databaseSetup = dr("DATABASE").ToString
                        ' The column value is converted implicitly to Integer. A non-numeric value
                        ' throws, is logged, and the result stays False.
                        EnumMode = dr("EnumMode")
                        bln_Result = True
                        GoTo theExit
                    Next

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_HEADER, "FindEnumMode")
        End Try
theExit:
        FindEnumMode = bln_Result
    End Function
#Region "Installation of eval software"
    ''' <summary>
    ''' GUI Application uses this function
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeForAppChanges()
        ' Any failing statement from here on is skipped and the next one runs. A step failing in
        ' the middle therefore does not stop the remaining initialization.
        On Error Resume Next
        Dim blnIsWinAuth As Boolean
        Dim IsMultipleDBSupported As Boolean
        Dim objRecordset As Object = Nothing
        Dim objConn As Object = Nothing
        Dim bln_DB As String
        If (Not Directory.Exists(CurrentPath("Export", True))) Then
            MkDir(CurrentPath("Export", True))
        End If
        If (Not Directory.Exists(CurrentPath("Settings", True))) Then

            MkDir(CurrentPath("Settings", True))

        End If

        ' New connection manager and data handler objects are created before the settings are
        ' read, so later table checks use fresh instances.
        gobjConnectionMGR = New ConnectionManager
        GObj_DataHandler = New NTFSAuditorManager.DataHandler()

        ' Reset on every call; this method does not read it afterwards.
        BLN_CheckDB = False
        If (Not File.Exists(System.IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"))) Then
            CheckandCreateDatabaseSettings(System.IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
            IsFirstTimeLoad = True
        End If

        ' Same settings resolution as InitializeDatabaseSettings; it leaves ADConnectionManager
        ' holding the back end, database mode and authentication used by every later step.
        blnIsWinAuth = Nothing
        IsMultipleDBSupported = Nothing
        bln_DB = FindDatabase(System.IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"), blnIsWinAuth, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, IsMultipleDBSupported)
        If bln_DB = "MDB" Then
            ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess
        Else
            ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer
        End If

        If Not IsMultipleDBSupported Then
            ADConnectionManager.SQLDatabaseCreation = NTFSSecurityManagementSuiteCommon.mGlob.SQLDatabaseCreation.MultipleDB
        Else
            ADConnectionManager.SQLDatabaseCreation = NTFSSecurityManagementSuiteCommon.mGlob.SQLDatabaseCreation.SingleDB
        End If
        If (Not blnIsWinAuth) Then
            ADConnectionManager.CurrentAuthMode = NTFSSecurityManagementSuiteCommon.mGlob.AuthenticationMode.SQLAuthentication
            ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName)
        Else
            ADConnectionManager.CurrentAuthMode = NTFSSecurityManagementSuiteCommon.mGlob.AuthenticationMode.WindowsAuthentication
        End If
        If ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer Then

            If Not blnIsWinAuth Then
                If (String.IsNullOrEmpty(ADConnectionManager.SQLServerName) Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserName) Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserPassword)) Then
                    IsFirstTimeLoad = True
                End If

            End If

        End If

        NTFSSecurityManagementSuiteCommon.mGlob.CheckEval(False, "NTFS Security Auditor", "4.0.0")
        GObj_DataHandler = New NTFSAuditorManager.DataHandler()

        ' Empties the four main tables in the local list file, using Zap on the "NTFSSAMain.lst"
        ' path, before the domain list is rebuilt.
        Zap("tblDomains", CurrentPath("NTFSSAMain.lst", True), "")
        Zap("tblServers", CurrentPath("NTFSSAMain.lst", True), "")
        Zap("tblADDomains", CurrentPath("NTFSSAMain.lst", True), "")
        Zap("tblADServers", CurrentPath("NTFSSAMain.lst", True), "")


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' SQL tables are only checked when the connection inputs are complete. The IIf turns
            ' the current authentication mode into the Windows flag that IsValidDBInputs expects.
            If IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(CurrentAuthMode = AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) = True Then
                GObj_DataHandler.CheckSQLDBTables("DomainList")
                GObj_DataHandler.CheckSQLDBTables("Filter")
                GObj_DataHandler.CheckSQLDBTables("TempScheduleInfo")
                GObj_DataHandler.CheckSQLDBTables("EvalSettings")

            End If
        End If


        TreeLastRefreshed = Now()


        Dim Arkobj As Object

        ' Late-bound COM object, created by ProgID, that fills the domain list into the main list
        ' file; the log file path is set on it first.
        Arkobj = CreateObject("NTFSSecSuiteSupport.ARKInfo")
        With Arkobj
            .ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
        End With
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            With Arkobj
                ' For Access the object works directly against the list file. For SQL Server it
                ' instead receives an open recordset on the SQL main domains table.
                .IsMDB = True
                .GetDomainList(CurrentPath("NTFSSAMain.lst", True))
            End With
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(CurrentAuthMode = AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) = True Then
                With Arkobj
                    .IsMDB = False
                    GObj_DataHandler.CheckSQLDBTables("DomainList")
                    ' The "where 1=2" filter returns the table's columns with no rows. If the
                    ' recordset cannot be opened the whole method returns here, skipping the
                    ' CheckDb calls, the SQL table clearing and the connection reload below.
                    If Not GetSQLRecordSet(objConn, objRecordset, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains] where 1=2") Then
                        Exit Sub
                    End If
                    .rsSQLConnct = objRecordset
                    .GetDomainList(CurrentPath("NTFSSAMain.lst", True))
                End With
            End If
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordsetEx(objRecordset)
            CloseDBConnectionEx(objConn)
        End If

        Arkobj = Nothing

        If gFennodexEvalType = NTFSSecurityManagementSuiteCommon.mGlob.FENNODEXEvalType.Evaluation Then
        End If
        'Read ConnectionDetails.xml and populate Connections register.

        GObj_DataHandler.GStr_Path = CurrentPath("", True)
        GObj_DataHandler.CheckDb("Filter")
        GObj_DataHandler.CheckDb("DomainList")
        GObj_DataHandler.CheckDb("Schedule")
        GObj_DataHandler.CheckDb("Enumerator")
        GObj_DataHandler.CheckDb("TempScheduleInfo")
        GObj_DataHandler.CheckDb("Reports")
        GObj_DataHandler.CheckDb("Power Search")
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(CurrentAuthMode = AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) = True Then
                ' With valid SQL inputs, the four SQL main tables are cleared using the prefixed
                ' table names and the SQL database name.
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]", ADConnectionManager.GetSQLDBName, "")
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]", ADConnectionManager.GetSQLDBName, "")
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblADDomains]", ADConnectionManager.GetSQLDBName, "")
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblADServers]", ADConnectionManager.GetSQLDBName, "")
            End If
        End If
        ' Loads saved connection profiles last, after the back end and tables are in place.
        ReadExistingConnection(System.IO.Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml"))

    End Sub

    ''' <summary>
    ''' Returns True only when a server name is given and, for SQL authentication, both user name
    ''' and password are non-empty. Windows authentication needs only the server, so ("srv", False,
    ''' "sa", "") gives False while ("srv", True, "", "") gives True. The return type is undeclared,
    ''' so callers receive a boxed Boolean and compare it with True.
    ''' </summary>
    Public Function IsValidDBInputs(ByVal Servername As String, ByVal IsWindows As Boolean, ByVal Username As String, ByVal password As String)
        Dim blnResult As Boolean = False
        Try
            If String.IsNullOrEmpty(Servername) Then GoTo theExit
            If (Not IsWindows) Then
                If String.IsNullOrEmpty(Username) Then GoTo theExit
                If String.IsNullOrEmpty(password) Then GoTo theExit
                blnResult = True
            Else
                blnResult = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_HEADER, "IsValidDBInputs")
        End Try
theExit:

        Return blnResult
    End Function
    ''' <summary>
    ''' Loads the "Profile Details" table from the connection XML into the shared ConnectionTable.
    ''' Profiles that cannot reconnect without prompting are marked as not connected.
    ''' </summary>
    Public Sub ReadExistingConnection(ByVal strFilePath As String)
        Dim ConnDS As New DataSet("CONNECTIONPROFILE")
        Dim tmpRowArray() As DataRow
        Dim blnIsCredSaved As Boolean
        Dim blnIsLogonContext As Boolean
        Try
            ' A missing file or a file with no tables leaves ConnectionTable unchanged.
            If Not (File.Exists(strFilePath)) Then Return
            ConnDS.ReadXml(strFilePath)
            If ConnDS.Tables.Count <= 0 Then Return
            If ConnDS.Tables.Count > 0 Then
                ConnectionTable = ConnDS.Tables("Profile Details")
                ' Making "Domain Name" the key enables lookups by domain. Duplicate domain names
                ' in the file make this assignment throw, which is logged and stops the status
                ' reset.
                If ConnectionTable.Columns.Contains("Domain Name") Then ConnectionTable.PrimaryKey = New DataColumn() {ConnectionTable.Columns("Domain Name")}
                For Each conRow As DataRow In ConnectionTable.Rows
                    blnIsLogonContext = conRow("Is LogonContext")
                    blnIsCredSaved = conRow("Is Credential Saved")
                    ' A profile keeps its stored status only when both flags are true. For
                    ' example, LogonContext True with Credential Saved False becomes "Not
                    ' Connected".
                    If Not blnIsLogonContext Or Not blnIsCredSaved Then
                        conRow("Connection Status") = "Not Connected"
                    End If
                Next
            End If
            If ConnectionTable.Rows.Count <= 0 Then Return
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "LoadExistingConnection")
        Finally

            tmpRowArray = Nothing
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Prefills task specific databases
    ''' </summary>
    ''' <param name="TaskName">Task name in config file</param>
    ''' <param name="ReportName">Report name in config file</param>
    ''' <remarks></remarks>
    Public Sub PreFillTaskDatabases(ByVal TaskName As String, ByVal ReportName As String, ByVal ReportID As String, ByVal ShareFolderList As List(Of String), ByVal ExportFormat As String)

        Dim objRecordset As Object = Nothing
        Dim objConn As Object = Nothing
        Dim blnRecordsetCreatedSuccess As Boolean = False
        Dim blnDBConnSuccess As Boolean = False
        Dim FolderName As String
        Try

            'Opens database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                blnDBConnSuccess = OpenConnection(objConn, CurrentPath("NTFSSAInfo.src", True))
            Else
                blnDBConnSuccess = OpenDBConnectionEx(objConn, GetSQLDBName())
            End If
            If blnDBConnSuccess Then
                ' Existing rows for the task are deleted from all three tables before the inserts.
                ' Each "?" is bound in order to the values passed after the SQL text.
                ExecuteWithParameters(objConn, "Delete from " & GetFormattedTableName("tblScheduledreports") & " Where [TaskName]=?", TaskName)
                ExecuteWithParameters(objConn, "Delete from " & GetFormattedTableName("tblScheduleMain") & " Where [TaskName]=?", TaskName)
                ExecuteWithParameters(objConn, "Delete from " & GetFormattedTableName("tblFolderPermReportLevelOptions") & " Where [TaskName]=?", TaskName)

                ' Fixed options are written as quoted literals: export on to the "export" folder
                ' in the given format, print and email off, zip on. Only task name, report ID,
                ' export path and format are parameters.
                ExecuteWithParameters(objConn, "Insert into " & GetFormattedTableName("tblScheduledreports") & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name] ) values(?,?," & Quotes("Y") & ",?,?," & Quotes("N") & "," & Quotes("") & "," & Quotes("N") & "," & Quotes("HTML") & "," & Quotes("") & "," & Quotes("") & "," & Quotes("") & "," & Quotes("") & "," & Quotes("") & "," & Quotes("Y") & "," & Quotes("") & ")", TaskName, ReportID, CurrentPath("export", True), ExportFormat)

                ' The task is recorded in the main schedule table with type "Built-in".
                ExecuteWithParameters(objConn, "insert into " & GetFormattedTableName("tblScheduleMain") & "([TaskName],[TaskType])values(?," & Quotes("Built-in") & ")", TaskName)

                ' Report options are also written as literals: hide identical permissions "Y", and
                ' the membership, SID, validation and skip-collection flags "N".
                ExecuteWithParameters(objConn, "Insert into " & GetFormattedTableName("tblFolderPermReportLevelOptions") & "([TaskName],[ReportID],[Hide Identical Permissions],[Include Membership],[Include SID],[CanValidate],[SkipCollection],[ValdSMTPServer],[ValdMailBody],[ValdMailSubject],[ValdFromAddress],[ValdToAddress]) values(?,?," & Quotes("Y") & "," & Quotes("N") & "," & Quotes("N") & "," & Quotes("N") & "," & Quotes("N") & "," & Quotes("") & "," & Quotes("") & "," & Quotes("") & "," & Quotes("") & "," & Quotes("") & ")", TaskName, ReportID)
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The "WHERE 1=2" query opens an empty, updatable recordset that supplies the
                ' table's columns for AddNew. The old folder rows for the task are then deleted
                ' through a separate command.
                blnRecordsetCreatedSuccess = OpenRecordSet(objRecordset, "SELECT * FROM tblSharedFoldersList WHERE 1=2", objConn, mGlob.CursorTypeEnum.adOpenDynamic, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
                ExecuteWithParameters(objConn, "Delete from " & GetFormattedTableName("tblSharedFoldersList") & " Where [TaskName]=?", TaskName)

            Else
                blnRecordsetCreatedSuccess = OpenRecordsetEx(objConn, objRecordset, "SELECT * FROM " & GetFormattedTableName("tblSharedFoldersList") & " WHERE 1=2")
                ExecuteWithParameters(objConn, "Delete from " & GetFormattedTableName("tblSharedFoldersList") & " Where [TaskName]=?", TaskName)

            End If
            If blnRecordsetCreatedSuccess Then
                ' Each folder becomes one row with level 0 and subfolders included, and no server
                ' or domain name. Rows are only filled and saved when TaskName is not empty.
                For Each FolderName In ShareFolderList
                    objRecordset.AddNew()
                    If Not ISEmpty(TaskName) Then
                        objRecordset("TaskName").Value = TaskName
                        objRecordset("ReportID").Value = ReportID
                        objRecordset("ServerName").Value = ""
                        objRecordset("Folder Path").Value = FolderName
                        objRecordset("Folder Level").Value = 0
                        objRecordset("Include subFolders").Value = 1
                        objRecordset("DomainName").Value = ""
                        objRecordset.Update()
                    End If
                Next
            End If
            ' Recordset and connection are closed with the helpers that match how they were opened
            ' for each back end.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRecordset, True)
            Else
                CloseRecordsetEx(objRecordset)
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConn)
            Else
                CloseDBConnectionEx(objConn)
            End If

            Dim DBType As String = String.Empty
            ' Access keeps isSingleDB True. For SQL Server the flag follows the database mode set
            ' during initialization.
            Dim isSingleDB As Boolean = True
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DBType = "MDB"
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                DBType = "SQL"
                If ADConnectionManager.SQLDatabaseCreation = NTFSSecurityManagementSuiteCommon.mGlob.SQLDatabaseCreation.SingleDB Then
                    ' in case of Single DB only table
                    isSingleDB = True

                Else 'For creating multiple Database and Table
                    isSingleDB = False

                End If
            End If
            ' The trimmed task name is registered in the schedule settings XML together with the
            ' back-end type and database mode.
            CheckandCreateTaskSettings(CurrentPath("Schedules.XML", True), Trim(TaskName), DBType, isSingleDB)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_HEADER, "PreFillTaskDatabases")
        End Try

    End Sub

    ''' <summary>
    ''' Runs one SQL statement through a late-bound ADODB command, appending one input parameter per
    ''' value in the order given, to match the "?" placeholders.
    ''' </summary>
    Private Sub ExecuteWithParameters(ByVal objConn As Object, ByVal strSQL As String, ByVal ParamArray Values() As String)
        Dim objCmd As Object = CreateObject("ADODB.Command")
        objCmd.ActiveConnection = objConn
        objCmd.CommandText = strSQL
        For Each strValue As String In Values
            ' Nothing is sent as an empty string. The parameter size is at least 1, so an empty
            ' value still gets a non-zero length.
            If strValue Is Nothing Then strValue = ""
            objCmd.Parameters.Append(objCmd.CreateParameter("", 202, 1, Math.Max(1, strValue.Length), strValue))
        Next
        objCmd.Execute()
        objCmd = Nothing
    End Sub

    ''' <summary>
    ''' Check if single or multiple database support
    ''' </summary>
    ''' <param name="inputName">inputname</param>
    ''' <returns>inputname or inputname with database name (incase of sqlserver backend and single database support)</returns>
    ''' <remarks></remarks>
    Public Function GetFormattedTableName(ByVal InputName As String) As String
        Dim databaseName As String = String.Empty
        databaseName = InputName
        If ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer Then
            databaseName = ADConnectionManager.GetSQLTablesName() & "Info" & InputName
        End If
        Return databaseName
    End Function

    ''' <summary>
    ''' Starts task creation
    ''' </summary>
    ''' <param name="InputFilePath">Config file path</param>
    ''' <remarks></remarks>
    Public Sub StartTaskCreation(ByVal InputFilePath As String)
        Try
            InitializeForAppChanges()
            ' This call may redirect InputFilePath to the default config file, and the redirected
            ' path is what gets read next.
            CheckandCreateTaskConfigFile(InputFilePath)

            'Retrieve Task and then start processing
            GetReportInputsFromConfigFile(InputFilePath)

            Dim ReportName As ReportInputs
            For Each ReportName In InputtedReportParameters.TaskItemInput
                ' The flag is compared as text, ignoring case. When set, each folder gets its own
                ' task named TaskName plus a counter from 1. For example, "Scan" with two folders
                ' creates "Scan1" and "Scan2".
                If String.Equals(ReportName.SeparateTasksForEachPath, "True", StringComparison.CurrentCultureIgnoreCase) Then
                    Dim index As Int64 = 1
                    For Each str As String In ReportName.SharedFolders
                        Dim ls As New List(Of String)
                        ls.Add(str)
                        PreFillTaskDatabases(ReportName.TaskName & index, ReportName.ReportName, ReportName.ReportID, ls, ReportName.ExportFormat)
                        index = index + 1
                    Next
                    Continue For
                End If
                ' Otherwise a single task receives all of the report's folders.
                PreFillTaskDatabases(ReportName.TaskName, ReportName.ReportName, ReportName.ReportID, ReportName.SharedFolders, ReportName.ExportFormat)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_HEADER, "StartTaskCreation")
        End Try
    End Sub
    ''' <summary>
    ''' Builds an administrative-share path for each fixed drive of this computer from the drive
    ''' letter. For example, drive "C:\" on machine PC1 gives "\\PC1\C$". Duplicates are skipped,
    ''' and an error returns the paths found so far.
    ''' </summary>
    Public Function GetLocalMachineDrives() As List(Of String)
        Dim RetValue As New List(Of String)
        Dim drives() As System.IO.DriveInfo
        Try
            drives = System.IO.DriveInfo.GetDrives()
            For Each drive In drives
                If drive.DriveType = System.IO.DriveType.Fixed Then
                    Dim strDrivepath As String = String.Empty
                    strDrivepath = drive.Name
                    If Not String.IsNullOrEmpty(strDrivepath) Then
                        strDrivepath = strDrivepath.Substring(0, 1)
                        strDrivepath = "\\" & My.Computer.Name & "\" & strDrivepath & "$"
                        If Not RetValue.Contains(strDrivepath) Then RetValue.Add(strDrivepath)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "TaskInputs", "GetLocalMachineDrives")
        End Try
        Return RetValue
    End Function
    ''' <summary>
    ''' Ensures a usable config path. If neither the given file nor the default file exists, a
    ''' default config is written: one task with report "Report211", CSV export and all local
    ''' fixed-drive shares. The ByRef path is redirected to the default file when the given one is
    ''' missing.
    ''' </summary>
    Public Sub CheckandCreateTaskConfigFile(ByRef InputFilePath As String)
        Dim TaskItem As New TaskInputs
        Dim TaskList As New List(Of ReportInputs)
        Try
            If Not File.Exists(InputFilePath) Then
                If Not File.Exists(CurrentPath(ConfigFilename, True)) Then
                    Dim NewReport As New ReportInputs
                    NewReport.ReportID = "Report211"
                    NewReport.SeparateTasksForEachPath = False
                    NewReport.SharedFolders = GetLocalMachineDrives()
                    NewReport.TaskName = DEFAULT_TASK
                    NewReport.ExportFormat = "CSV"
                    TaskList.Add(NewReport)
                    TaskItem.TaskItemInput = TaskList
                    Dim TaskWriter As New XmlSerializer(GetType(TaskInputs))
                    ' The writer opens in append mode, but it only runs when the default file does
                    ' not exist, so the file is newly created.
                    Dim x As New StreamWriter(CurrentPath(ConfigFilename, True), True)
                    InputFilePath = CurrentPath(ConfigFilename, True)
                    TaskWriter.Serialize(x, TaskItem)
                    x.Close()
                    TaskWriter = Nothing
                End If
            End If

            ' Handles the case where the given path is missing but a default file already existed;
            ' the caller is then pointed at that file.
            If Not (File.Exists(InputFilePath)) Then
                If (File.Exists(CurrentPath(ConfigFilename, True))) Then
                    InputFilePath = CurrentPath(ConfigFilename, True)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_HEADER, "CheckandCreateTaskConfigFile")

        End Try

    End Sub
    ''' <summary>
    ''' Deserializes the config into InputtedReportParameters. A config with no entries, or a single
    ''' entry without a task name, is replaced on disk with the default task. The method then calls
    ''' itself once to load the replacement.
    ''' </summary>
    Public Sub GetReportInputsFromConfigFile(ByRef InputFilePath As String)
        Try
            If File.Exists(InputFilePath) Then
                Dim TaskReader As New XmlSerializer(GetType(TaskInputs))
                Dim settingsStreamReader As New StreamReader(InputFilePath, True)
                InputtedReportParameters = CType(TaskReader.Deserialize(settingsStreamReader), TaskInputs)
                settingsStreamReader.Close()
                TaskReader = Nothing
            End If
            ' Configs with two or more entries are accepted as read. If the file does not exist,
            ' the current InputtedReportParameters is checked instead, and the default is written
            ' to the given path.
            If InputtedReportParameters IsNot Nothing AndAlso (InputtedReportParameters.TaskItemInput.Count = 1 Or InputtedReportParameters.TaskItemInput.Count = 0) Then
                Dim NewReport As New ReportInputs
                If InputtedReportParameters.TaskItemInput.Count = 1 Then
                    NewReport = InputtedReportParameters.TaskItemInput.Item(0)
                    ' A single entry that has a task name is kept unchanged.
                    If Not String.IsNullOrEmpty(NewReport.TaskName) Then Exit Sub
                End If
                Dim TaskList As New List(Of ReportInputs)
                Dim NewReportInput As New ReportInputs
                Dim TaskItem As New TaskInputs

                NewReportInput.SeparateTasksForEachPath = False
                NewReportInput.ReportID = "Report211"
                NewReportInput.TaskName = DEFAULT_TASK
                NewReportInput.SharedFolders = GetLocalMachineDrives()
                NewReportInput.ExportFormat = "CSV"
                TaskList.Add(NewReportInput)
                TaskItem.TaskItemInput = TaskList
                Dim TaskWriter As New XmlSerializer(GetType(TaskInputs))
                Dim x As New StreamWriter(InputFilePath)
                TaskWriter.Serialize(x, TaskItem)
                x.Close()
                TaskWriter = Nothing
                ' The recursion ends because the rewritten file holds exactly one entry named
                ' DEFAULT_TASK.
                GetReportInputsFromConfigFile(InputFilePath)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_HEADER, "GetReportInputsFromConfigFile")
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites the given file with a config holding one report "Report211" for one folder, the
    ''' given task name and the export format. Any existing entries in the file are discarded.
    ''' </summary>
    Public Sub UpdateSettingsXMLFile(ByVal InputFilePath As String, ByVal TaskName As String, ByVal FolderPath As String, ByVal ExportFormat As String)
        Dim TaskItem As New TaskInputs
        Dim TaskList As New List(Of ReportInputs)
        Dim NewReport As New ReportInputs
        NewReport.SeparateTasksForEachPath = False
        NewReport.ReportID = "Report211"
        NewReport.TaskName = TaskName
        NewReport.SharedFolders.Add(FolderPath)
        TaskList.Add(NewReport)
        ' Setting the format after the report was added to the list still takes effect, because
        ' the list holds the same object.
        NewReport.ExportFormat = ExportFormat
        TaskItem.TaskItemInput = TaskList
        Dim TaskWriter As New XmlSerializer(GetType(TaskInputs))
        ' Opened with append False, so existing file content is replaced.
        Dim x As New StreamWriter(InputFilePath, False)
        TaskWriter.Serialize(x, TaskItem)
        x.Close()
        TaskWriter = Nothing
    End Sub
End Class
