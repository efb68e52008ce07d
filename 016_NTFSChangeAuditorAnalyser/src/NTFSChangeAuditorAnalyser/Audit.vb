' Prepares the listener's storage and controls its Windows service. Storage is either a SQL Server
' database reached through Database or a file reached through DataHandler; the two table-check
' methods create each of the five listener tables only when it is missing. Listening is handed to
' an event-log object that StartListeningForEvents creates and keeps in objEventLogListen, so
' StopListeningEvents only has an effect after a start. Restart, stop, custom commands and
' install, uninstall or repair run by launching a helper process, and success means it exited with
' code 0. Most failures are written with WriteToLog and turned into False or Nothing rather than
' thrown.
Imports System.Data.SqlClient
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.Channel
Namespace NTFSChangeAuditorAnalyser
''' <summary>
''' Implements both interfaces so one object serves as event listener and service manager; its only
''' instance state is objEventLogListen, and the Shared members need no instance.
''' </summary>
Public Class Audit
    Implements IEventLogListener
    Implements IWindowsServiceManager
    ''' <summary>
    ''' Error display constant
    ''' </summary>
    Const cstrModuleName As String = "NTFSChangeAuditorAnalyser.Audit"
    ''' <summary>
    ''' Object for Eventlog
    ''' </summary>
    Dim objEventLogListen As IEventLogListener = Nothing

    ' Creates SQL database.
    ''' <summary>
    ''' Checks and creates the database file if it doesn`t exist
    ''' </summary>
    ''' <param name="strDBName">Current Database Name.</param>
    ''' <returns>True : If execution sucess.
    ''' False : If failed.</returns>
    Public Function CheckDB(ByVal strDBName As String) As Boolean

        ' Existence is tested before creation, so an existing database is never recreated and
        ' creation is only tried when it is absent.
        Try

            If Database.DoesDatabaseExist(strDBName) Then
                CheckDB = True
                Exit Function
            ElseIf Database.CreateDatabase(strDBName) Then
                CheckDB = True
                Exit Function
            Else
                WriteToLog(Err.Number, "Error occured while creating SQL DB", cstrModuleName, "CheckDB")
                CheckDB = False
                Exit Function
            End If

        Catch ex As Exception
            ' Nothing assigns CheckDB on this path, so after an exception the function returns its
            ' default value, False.
            WriteToLog(Err.Number, Err.Description, cstrModuleName, "CheckDB")
        End Try


    End Function

    ''' <summary>
    ''' Returns True when a new file is created, or when the file already exists and the table check
    ''' has run; an empty or null name, or a failed creation, falls through to the default False.
    ''' </summary>
    Public Function CheckForMDB(ByVal strDBName As String) As Boolean
        Dim hnd As DataHandler
        Dim strPathOfMDB As String = ""
        Dim sPath As String = ""
        ' Sets the shared gStr_AppPath as a side effect, so other code that reads it sees the
        ' value from the latest call.
        gStr_AppPath = CurrentPath(sPath, True)
        If Not String.IsNullOrEmpty(strDBName) Then
            ' The name is joined straight onto the application path with no separator added, so
            ' gStr_AppPath must already end with one for the file to land inside that folder.
            strPathOfMDB = gStr_AppPath + strDBName
            ' A newly created file does not get its tables here; they are only checked on the
            ' branch taken when the file already exists.
            If Not File.Exists(strPathOfMDB) Then
                hnd = New DataHandler()
                If hnd.CreateMDB(strPathOfMDB) Then
                    Return True
                End If
            Else
                ' The tables are checked in the ChangeAuditor.dat file in the application folder,
                ' whatever strDBName is, so when strDBName names a different file the tables go
                ' into ChangeAuditor.dat and not the file tested above.
                CheckForServiceMDBTables(CurrentPath("ChangeAuditor.dat", True))
                Return True
            End If
        End If
    End Function

    Public Sub StartListeningForEvents() Implements IEventLogListener.StartListeningForEvents
        Dim strDBPath As String
        Try
            ' The listener object is created before the tables are checked, so it exists even if
            ' the table check fails and logs its own error.
            objEventLogListen = New NTFSChangeAuditorDataCom.EventLogs()
            ' Only the two known back ends trigger a table check; for any other value listening
            ' still starts without one.
            If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
                strDBPath = CurrentPath("", True) & "ChangeAuditor.dat"
                CheckForServiceMDBTables(strDBPath)
            ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                CheckForServiceTables()
            End If
            ' Runs after the table check for the current back end, so on a supported back end the
            ' tables are in place before the listener starts.
            objEventLogListen.StartListeningForEvents()
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the caller cannot tell that listening
            ' failed to start.
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "StartListeningForEvents")
        End Try
    End Sub

    Public Function StopListeningEvents() As Boolean Implements IEventLogListener.StopListeningEvents
        Try
            ' Without a previous start there is no listener to stop, and the method returns False.
            If Not objEventLogListen Is Nothing Then
                StopListeningEvents = objEventLogListen.StopListeningEvents()
                ' Leaving here skips the False assignment below, so the listener's own result is
                ' what the caller gets.
                Exit Function
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "StopListeningEvents")
        End Try
        ' Reached when no listener exists or when stopping threw an exception.
        StopListeningEvents = False
    End Function
    ''' <summary>
    ''' Makes sure the listener tables exist in the current back end, as listening does before it
    ''' starts (006 runs this before collecting on demand).
    ''' </summary>
    Public Sub CheckDataServiceTables()
        ' Takes the same back-end branch as StartListeningForEvents, but creates and starts no
        ' listener.
        If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
            CheckForServiceMDBTables(CurrentPath("", True) & "ChangeAuditor.dat")
        ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
            CheckForServiceTables()
        End If
    End Sub

    ''' <summary>
    ''' Builds the table names for the SQL back end and issues a CREATE TABLE for each one that is
    ''' missing, all on one connection. If the connection cannot be opened, nothing is created and
    ''' nothing is logged here.
    ''' </summary>
    Private Sub CheckForServiceTables()
        Dim strComputerNameForAlerts As String
        Dim strComputerNameForTable As String
        Dim strComputerNameForFileTable As String
        Dim strComputerNameForShareTable As String
        Dim strComputerNameForListenerServiceLogsTable As String
        Dim cn As SqlConnection = Nothing
        strComputerNameForShareTable = ""
        strComputerNameForFileTable = ""
        strComputerNameForTable = ""
        strComputerNameForListenerServiceLogsTable = ""
        strComputerNameForAlerts = ""
        Dim strShareStr As String
        Dim strFileEventsStr As String
        Dim strSecEventsStr As String
        Dim strCreationQueryForInfoTable As String
        Dim strCreationQueryForAlertsTable As String
        Try
            If Database.OpenSQLConnectionEx(Database.SQLDBName, cn, "CheckForServiceTables", "") Then
                ' On the database named by NTFS_AUDITOR every name gets the machine name as a
                ' prefix, so each host keeps its own set; on a machine named SRV01 the change
                ' table is SRV01NTFS_Listener_Change_Events. Any other database uses the plain
                ' names.
                If String.Equals(Database.SQLDBName, NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
                    strComputerNameForTable = System.Environment.MachineName & "NTFS_Listener_Change_Events"
                    strComputerNameForFileTable = System.Environment.MachineName & "NTFS_Listener_File_Events"
                    strComputerNameForShareTable = System.Environment.MachineName & "NTFS_Listener_Share_Events"
                    strComputerNameForListenerServiceLogsTable = System.Environment.MachineName & "NTFS_Listener_Info"
                    strComputerNameForAlerts = System.Environment.MachineName & "NTFS_Listener_Alerts"
                Else
                    strComputerNameForTable = "NTFS_Listener_Change_Events"
                    strComputerNameForFileTable = "NTFS_Listener_File_Events"
                    strComputerNameForShareTable = "NTFS_Listener_Share_Events"
                    strComputerNameForListenerServiceLogsTable = "NTFS_Listener_Info"
                    strComputerNameForAlerts = "NTFS_Listener_Alerts"
                End If

                ' Each table is tested on its own, so a partly created set is completed. An
                ' existing table is never altered, so changing a column list here affects only
                ' tables created later.
                If Database.DoesTableExistsInDatabase(cn, strComputerNameForShareTable) = False Then
                    ' Share events keep the share name, the client address and the property with
                    ' its old and new values.
                    strShareStr = "CREATE TABLE [" & strComputerNameForShareTable & "](" &
                    "[Host Name] nvarchar(255), [Domain Name] nvarchar(25), " &
                    "[ReportGenerated Date] DateTime, [Change made by] nvarchar(255), " &
                    "[Change made on] DateTime, [Share Name] nvarchar(max), [Local Path] nvarchar(max), [Object Type] nvarchar(50), " &
                    "[Change Type] nvarchar(30), [Client Address] nvarchar(40), " &
                    "[Property Name] nvarchar(50), [Old Value] nvarchar(max), [New Value] nvarchar(max), [Source] nvarchar(255), " &
                    "[Category]  nvarchar(100), [Event ID]  nvarchar(10), [Computer]  nvarchar(255), [Description]  nvarchar(max))"
                    Database.ExecuteQuery(strShareStr, cn, "CheckForServiceTables")
                End If
                If Database.DoesTableExistsInDatabase(cn, strComputerNameForFileTable) = False Then
                    ' File events keep the process name and the accesses with their description in
                    ' place of old and new property values.
                    strFileEventsStr = "CREATE TABLE [" & strComputerNameForFileTable & "](" &
                    "[Host Name] nvarchar(255), [Domain Name] nvarchar(25), " &
                    "[ReportGenerated Date] DateTime, [Change made by] nvarchar(255), " &
                    "[Change made on] DateTime, [Object Name] nvarchar(max), [Local Path] nvarchar(max), [Object Type] nvarchar(50), " &
                    "[Process Name] nvarchar(max), [Accesses] nvarchar(150), [Accesses Description] nvarchar(255), " &
                    "[Change Type] nvarchar(30), [Source] nvarchar(255), " &
                    "[Category]  nvarchar(100), [Event ID]  nvarchar(10), [Computer]  nvarchar(255), [Description]  nvarchar(max))"
                    Database.ExecuteQuery(strFileEventsStr, cn, "CheckForServiceTables")
                End If
                If Database.DoesTableExistsInDatabase(cn, strComputerNameForTable) = False Then
                    ' Change events keep the property name with its old and new values.
                    strSecEventsStr = "CREATE TABLE [" & strComputerNameForTable & "](" &
                    "[Host Name] nvarchar(255), [Domain Name] nvarchar(25), " &
                    "[ReportGenerated Date] DateTime, [Change made by] nvarchar(255), " &
                    "[Change made on] DateTime, [Object Name] nvarchar(max), [Local Path] nvarchar(max), [Object Type] nvarchar(50), " &
                    "[Property Name] nvarchar(50), [Old Value] nvarchar(max), [New Value] nvarchar(max), " &
                    "[Change Type] nvarchar(30), [Source] nvarchar(255), " &
                    "[Category]  nvarchar(100), [Event ID]  nvarchar(10), [Computer]  nvarchar(255), [Description]  nvarchar(max))"
                    Database.ExecuteQuery(strSecEventsStr, cn, "CheckForServiceTables")
                End If
                If Database.DoesTableExistsInDatabase(cn, strComputerNameForListenerServiceLogsTable) = False Then
                    ' The info table holds four text columns; Log Path Name is limited to 20
                    ' characters.
                    strCreationQueryForInfoTable = String.Format("CREATE TABLE [{0}] " & _
                    "([{1}] nvarchar(255)," & _
                    "[{2}] nvarchar(255)," & _
                    "[{3}] nvarchar(255)," & _
                    "[{4}] nvarchar(20))", strComputerNameForListenerServiceLogsTable, "Host Name", "Domain Name", "Status", "Log Path Name")
                    Database.ExecuteQuery(strCreationQueryForInfoTable, cn, "CheckForServiceTables")
                End If

                If Database.DoesTableExistsInDatabase(cn, strComputerNameForAlerts) = False Then
                    ' Record Number is an IDENTITY primary key filled in by the server, so inserts
                    ' into the alerts table must leave it out.
                    strCreationQueryForAlertsTable = String.Format("CREATE TABLE [{0}] " & _
                    "([{1}] bigint IDENTITY PRIMARY KEY," & _
                    "[{2}] nvarchar(255)," & _
                    "[{3}] nvarchar(255)," & _
                    "[{4}] nvarchar(255)," & _
                    "[{5}] nvarchar(20)," & _
                    "[{6}] nvarchar(max)," & _
                    "[{7}] nvarchar(255)," & _
                    "[{8}] DateTime)", strComputerNameForAlerts, "Record Number", "Host Name", "Domain Name", "Event ID", _
                    "Log Path Name", "Event Message", "Mail Alert Status", "ReportGenerated Date")
                    Database.ExecuteQuery(strCreationQueryForAlertsTable, cn, "CheckForServiceTables")
                End If

            End If
        Catch ex As Exception
            ' An exception stops the remaining steps, but tables created before it stay in place.
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "CheckForServiceTables")
        Finally
            ' Runs on every path, including when the open failed or a creation threw.
            Database.CloseSQLCOnnection(cn)
        End Try
    End Sub
    ''' <summary>
    ''' Access-file counterpart of CheckForServiceTables; it uses the plain table names whatever the
    ''' file, and its column types mirror the SQL ones, with Text(n) for nvarchar(n) and MEMO for
    ''' nvarchar(max).
    ''' </summary>
    Private Sub CheckForServiceMDBTables(ByVal strDataBasePath As String)
        Dim strComputerNameForAlerts As String
        Dim strComputerNameForTable As String
        Dim strComputerNameForFileTable As String
        Dim strComputerNameForShareTable As String
        ' Declared as Object, so the connection returned by OpenConnection is late-bound and
        ' Execute, State and Close are resolved at run time.
        Dim cn As Object = Nothing
        strComputerNameForShareTable = ""
        strComputerNameForFileTable = ""
        strComputerNameForTable = ""
        Dim strComputerNameForListenerServiceLogsTable As String = ""
        strComputerNameForAlerts = ""
        Dim strShareStr As String
        Dim strFileEventsStr As String
        Dim strSecEventsStr As String
        Dim strCreationQueryForInfoTable As String
        Dim strCreationQueryForAlertsTable As String
        Try
            If OpenConnection(cn, strDataBasePath) Then
                strComputerNameForTable = "NTFS_Listener_Change_Events"
                strComputerNameForFileTable = "NTFS_Listener_File_Events"
                strComputerNameForShareTable = "NTFS_Listener_Share_Events"
                strComputerNameForListenerServiceLogsTable = "NTFS_Listener_Info"
                strComputerNameForAlerts = "NTFS_Listener_Alerts"
                ' Existence is checked through the file path rather than through cn, so each check
                ' is separate from the open connection.
                If DataHandler.TableExists(strDataBasePath, strComputerNameForShareTable) = False Then
                    strShareStr = "CREATE TABLE [" & strComputerNameForShareTable & "](" & _
                    "[Host Name] Text(255), [Domain Name] Text(25), " & _
                    "[ReportGenerated Date] DateTime, [Change made by] Text(255), " & _
                    "[Change made on] DateTime, [Share Name] MEMO, [Local Path] MEMO, [Object Type] Text(50), " & _
                    "[Change Type] Text(30), [Client Address] Text(40), " & _
                    "[Property Name] Text(50), [Old Value] MEMO, [New Value] MEMO, [Source] Text(255), " & _
                    "[Category] Text(100), [Event ID]  Text(5), [Computer]  Text(255), [Description]  MEMO)"
                    ' adExecuteNoRecords tells ADO that the DDL statement returns no rows.
                    cn.Execute(strShareStr, , adExecuteNoRecords)
                End If
                If DataHandler.TableExists(strDataBasePath, strComputerNameForFileTable) = False Then
                    strFileEventsStr = "CREATE TABLE [" & strComputerNameForFileTable & "](" & _
                    "[Host Name] Text(255), [Domain Name] Text(25), " & _
                    "[ReportGenerated Date] DateTime, [Change made by] Text(255), " & _
                    "[Change made on] DateTime, [Object Name] MEMO, [Local Path] MEMO, [Object Type] Text(50), " & _
                    "[Process Name] MEMO, [Accesses] Text(150), [Accesses Description] Text(255), " & _
                    "[Change Type] Text(30), [Source] Text(255), " & _
                    "[Category]  Text(100), [Event ID]  Text(10), [Computer]  Text(255), [Description]  MEMO)"
                    cn.Execute(strFileEventsStr, , adExecuteNoRecords)
                End If
                If DataHandler.TableExists(strDataBasePath, strComputerNameForTable) = False Then
                    strSecEventsStr = "CREATE TABLE [" & strComputerNameForTable & "](" & _
                    "[Host Name] Text(255), [Domain Name] Text(25), " & _
                    "[ReportGenerated Date] DateTime, [Change made by] Text(255), " & _
                    "[Change made on] DateTime, [Object Name] MEMO, [Local Path] MEMO, [Object Type] Text(50), " & _
                    "[Property Name] Text(50), [Old Value] MEMO, [New Value] MEMO, " & _
                    "[Change Type] Text(30), [Source] Text(255), " & _
                    "[Category]  Text(100), [Event ID]  Text(10), [Computer]  Text(255), [Description]  MEMO)"
                    cn.Execute(strSecEventsStr, , adExecuteNoRecords)
                End If
                If DataHandler.TableExists(strDataBasePath, strComputerNameForListenerServiceLogsTable) = False Then
                    strCreationQueryForInfoTable = String.Format("CREATE TABLE [{0}] " & _
                    "([{1}] Text(255)," & _
                    "[{2}] Text(255)," & _
                    "[{3}] Text(255)," & _
                    "[{4}] Text(20))", strComputerNameForListenerServiceLogsTable, "Host Name", "Domain Name", "Status", "Log Path Name")
                    cn.Execute(strCreationQueryForInfoTable, , adExecuteNoRecords)
                End If
                If DataHandler.TableExists(strDataBasePath, strComputerNameForAlerts) = False Then
                    ' AUTOINCREMENT makes Record Number a counter that the database fills in, like
                    ' IDENTITY on the SQL side.
                    strCreationQueryForAlertsTable = String.Format("CREATE TABLE [{0}] " & _
                    "([{1}] AUTOINCREMENT PRIMARY KEY, " & _
                    "[{2}] Text(255)," & _
                    "[{3}] Text(255)," & _
                    "[{4}] Text(255)," & _
                    "[{5}] Text(20)," & _
                    "[{6}] MEMO," & _
                    "[{7}] Text(255)," & _
                    "[{8}] DateTime)", strComputerNameForAlerts, "Record Number", "Host Name", "Domain Name", "Event ID", _
                    "Log Path Name", "Event Message", "Mail Alert Status", "ReportGenerated Date")
                    cn.Execute(strCreationQueryForAlertsTable, , adExecuteNoRecords)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "CheckForServiceMDBTables")
        Finally
            ' The connection is only closed when the object exists and its ADO state is not 0, the
            ' closed state, so a connection that failed to open is not closed.
            If Not cn Is Nothing AndAlso cn.State <> 0 Then cn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Restarts the service only when it exists and is not Stopped; a stopped service is left
    ''' stopped and a missing one is only logged.
    ''' </summary>
    Private Sub SynchronizeService() Implements IWindowsServiceManager.SynchronizeService
        Dim objService As NTFSChangeAuditorUtility.WindowsService = Nothing
        Try
            objService = New NTFSChangeAuditorUtility.WindowsService("NTFS Listener Service")
            If objService.IsExists() Then
                Dim status As System.ServiceProcess.ServiceControllerStatus
                status = objService.Status
                ' The status is read into a local before the wrapper is disposed, so the
                ' comparison below does not use the disposed object.
                objService.Dispose()
                If status <> ServiceProcess.ServiceControllerStatus.Stopped Then
                    ' The restart goes through the helper process with the wait flag set, so it
                    ' returns once the helper has exited.
                    If PerformAction(WindowServiceAction.Restart, True) Then
                        WriteToLog(Err.Number, "Service Restarted", cstrModuleName, "SynchronizeService")
                    Else
                        WriteToLog(Err.Number, "Service failed to Restart", cstrModuleName, "SynchronizeService")
                    End If
                End If
            Else
                WriteToLog(Err.Number, "Service doesn't exists - NTFS Listener Service", cstrModuleName, "SynchronizeService")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "SynchronizeService")
        Finally
            If Not objService Is Nothing Then objService.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Empties only the file-events table and leaves the other listener tables untouched. It uses
    ''' the same name rule as CheckForServiceTables, so on the NTFS_AUDITOR database only this
    ''' machine's prefixed table is affected.
    ''' </summary>
    Private Sub TruncateLogsTable() Implements IWindowsServiceManager.TruncateLogsTable
        Dim cn As SqlConnection = Nothing
        Dim strLogTableName As String = ""
        Try
            If Database.OpenSQLConnectionEx(Database.SQLDBName, cn, "TruncateLogsTable", "") Then
                If String.Equals(Database.SQLDBName, NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
                    strLogTableName = System.Environment.MachineName & "NTFS_Listener_File_Events"
                Else
                    strLogTableName = "NTFS_Listener_File_Events"
                End If

                If Database.DoesTableExistsInDatabase(cn, strLogTableName) = True Then
                    ' TRUNCATE TABLE removes every row at once and keeps the table and its
                    ' columns.
                    Database.ExecuteQuery(String.Format("TRUNCATE TABLE [{0}]", strLogTableName), cn, "TruncateLogsTable")
                    Database.CloseSQLCOnnection(cn)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "TruncateLogsTable")
        Finally
            ' Also runs after the early close above and on the paths where the table was missing
            ' or the open failed.
            Database.CloseSQLCOnnection(cn)
        End Try
    End Sub

    ''' <summary>
    ''' The service name is wrapped in quotes so that, with its spaces, it reaches the helper as a
    ''' single argument; Action and IsWaitForAction go on as the parameters, in that order.
    ''' </summary>
    Public Function PerformAction(ByVal Action As WindowServiceAction, Optional ByVal IsWaitForAction As Boolean = False) As Boolean Implements IWindowsServiceManager.PerformAction
        Return StartConsoleAppForElevatedRights(ConsoleMessageInterpreterSupportedAreas.Service, DoubleQuotes("NTFS Listener Service"), ConsoleMessageInterpreterSupportedMethods.PerformAction, Action, IsWaitForAction)
    End Function


    ''' <summary>
    ''' Although declared as Object, the value returned is the Boolean exit-code result of the
    ''' helper.
    ''' </summary>
    Public Function ExecuteCustomCommand(ByVal Command As Integer) As Object Implements IWindowsServiceManager.ExecuteCustomCommand
        Return StartConsoleAppForElevatedRights(ConsoleMessageInterpreterSupportedAreas.Service, DoubleQuotes("NTFS Listener Service"), ConsoleMessageInterpreterSupportedMethods.ExecuteCustomCommand, Command)
    End Function

    Public Function GetHostStatus() As List(Of NTFSSecurityManagementSuiteCommon.Channel.Operations.ListenerStatusInfo) Implements IWindowsServiceManager.GetHostStatus
        Try
            ' A failure is logged and the method then returns Nothing, so callers must check for
            ' Nothing before using the list.
            Return NTFSSecurityManagementSuiteCommon.Channel.Operations.ListenerStatusInfo.GetListenerStatusInfo()
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "GetHostStatus")
        End Try
        Return Nothing
    End Function

    Public Function ServiceStatus() As String Implements IWindowsServiceManager.ServiceStatus
        Dim objService As NTFSChangeAuditorUtility.WindowsService = Nothing
        Try
            objService = New NTFSChangeAuditorUtility.WindowsService("NTFS Listener Service")
            If objService.IsExists() Then
                ' Running, Stopped and Paused map to fixed words, and any other state falls back
                ' to the enum name, such as StartPending.
                Select Case objService.Status
                    Case ServiceProcess.ServiceControllerStatus.Running
                        Return "Running"
                    Case ServiceProcess.ServiceControllerStatus.Stopped
                        Return "Stopped"
                    Case ServiceProcess.ServiceControllerStatus.Paused
                        Return "Paused"
                    Case Else
                        Return objService.Status.ToString()
                End Select
            End If
            ' Reached only when the service is not installed; an exception gives Nothing instead.
            Return "Service not found"
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "ServiceStatus")
            Return Nothing
        Finally
            ' Runs even after the Return statements above, so the wrapper is disposed on every
            ' path.
            If Not objService Is Nothing Then objService.Dispose()
        End Try
    End Function

    Public ReadOnly Property Description() As String Implements IWindowsServiceManager.Description
        Get
            Dim objService As NTFSChangeAuditorUtility.WindowsService = Nothing
            ' There is no Catch here, so an exception from creating the wrapper or reading the
            ' description reaches the caller, while the wrapper is still disposed.
            Try
                objService = New NTFSChangeAuditorUtility.WindowsService("NTFS Listener Service")
                Return objService.Description
            Finally
                If Not objService Is Nothing Then objService.Dispose()
            End Try
        End Get
    End Property

    Public Shared Function InstallService(ByVal MsiAbsolutePath As String) As Boolean
        ' The MSI path is quoted so that a path containing spaces reaches the helper as one
        ' argument; the repair and uninstall calls below build theirs the same way.
        Return StartConsoleAppForElevatedRights(ConsoleMessageInterpreterSupportedAreas.Installer, DoubleQuotes(MsiAbsolutePath), ConsoleMessageInterpreterSupportedMethods.Install, Nothing)
    End Function

    Public Shared Function UnInstallService(ByVal MsiAbsolutePath As String) As Boolean
        Return StartConsoleAppForElevatedRights(ConsoleMessageInterpreterSupportedAreas.Installer, DoubleQuotes(MsiAbsolutePath), ConsoleMessageInterpreterSupportedMethods.UnInstall, Nothing)
    End Function

    Public Shared Function RepairService(ByVal MsiAbsolutePath As String) As Boolean
        Return StartConsoleAppForElevatedRights(ConsoleMessageInterpreterSupportedAreas.Installer, DoubleQuotes(MsiAbsolutePath), ConsoleMessageInterpreterSupportedMethods.Repair, Nothing)
    End Function

    ''' <summary>
    ''' Runs the elevated helper with arguments built by WindowServiceMessageInterpreter and reports
    ''' success only when it exits with code 0. Any exception is logged and the result is False. The
    ''' process object is disposed on every path.
    ''' </summary>
    Private Shared Function StartConsoleAppForElevatedRights(ByVal Area As ConsoleMessageInterpreterSupportedAreas, ByVal Argument As String, ByVal Method As ConsoleMessageInterpreterSupportedMethods, ByVal ParamArray Parameters() As Object) As Boolean
        Dim objProcess As Process = Nothing
        Try
            Dim objInterpreter As WindowServiceMessageInterpreter
            Dim strArguments As String
            objInterpreter = New WindowServiceMessageInterpreter(Area, Argument, Method, Parameters)
            strArguments = objInterpreter.Interpret()
            objProcess = New Process()
            With objProcess
                ' The helper executable is located through ProgramFilePath, so the call fails if
                ' it is not found there.
                .StartInfo.FileName = ProgramFilePath("NTFSTokenEvaluator.exe", True)
                .StartInfo.Arguments = strArguments
                .StartInfo.CreateNoWindow = True
                .Start()
            End With
            ' Blocks the calling thread with no timeout until the helper exits, whatever
            ' IsWaitForAction says; that flag is only passed on to the helper.
            objProcess.WaitForExit()
            Return objProcess.ExitCode = 0
        Catch ex As InvalidOperationException
            ' A separate log tag separates an InvalidOperationException from the Process calls
            ' from any other failure.
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "StartConsoleAppForElevatedRights-InvalidOperationException")
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "StartConsoleAppForElevatedRights")
        Finally
            If objProcess IsNot Nothing Then objProcess.Dispose()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the service exists and is not running, and also after an exception. When
    ''' it is running, it returns the result of stopping it through the helper with the wait flag
    ''' set. When the service does not exist, no Return is reached, so the result is the default,
    ''' False.
    ''' </summary>
    Public Shared Function IsServiceUninstallConditionsSuitable() As Boolean
        Try
            If NTFSChangeAuditorUtility.WindowsService.IsExists("NTFS Listener Service") Then
                If NTFSChangeAuditorUtility.WindowsService.IsRunning("NTFS Listener Service") Then
                    Return StartConsoleAppForElevatedRights(ConsoleMessageInterpreterSupportedAreas.Service, DoubleQuotes("NTFS Listener Service"), ConsoleMessageInterpreterSupportedMethods.PerformAction, WindowServiceAction.Stop, True)
                End If
                Return True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cstrModuleName, "IsServiceUninstallConditionsSuitable")
            Return True
        End Try
    End Function
End Class
End Namespace
