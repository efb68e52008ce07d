' Reads saved search selections (folder paths and account names stored against a task or report
' name) from either an Access database, through late-bound ADODB objects, or a SQL Server backend,
' through the Ex helper routines. ADConnectionManager.BackEndDatabase is tested again at each
' step, so the open, read and close helpers used always belong to the same backend. Every reader
' follows one order: open the connection, open a recordset filtered on TaskName, walk it forward
' to EOF, close the recordset, then close the connection. Failures are logged under the method's
' name and not rethrown, so callers receive whatever was gathered before the error. Small helpers
' validate connection inputs, map tab captions to table names and open the database settings.
#Region " Imports "

Imports System.IO
Imports HTML_Reports
Imports System.Security.Principal
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon
Imports System.Windows.Forms
Imports DocumentFormat
#End Region

Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region " Constants "

#End Region

#Region " Public Sub "
    ''' <summary>
    ''' Fills lstItems by resizing it with ReDim Preserve to an upper bound equal to the row count
    ''' so far, writing each path one slot below that bound. For two rows this gives a three-element
    ''' array with paths at 0 and 1 and Nothing at 2. A row with a null path still grows the array,
    ''' so its slot stays Nothing. Existing contents are overwritten from index 0. For SACL reports,
    ''' ShareFolderwrapper and its ShareWrapper collection must already exist.
    ''' </summary>
    Public Sub GetSavedShareFolderList(ByVal strReportType As String, ByVal strTaskName As String, ByRef lstItems As Object(), ByRef ShareFolderwrapper As AuditInfoSelection)
        Dim adoConnection As Object = Nothing
        Dim adoRecordset As Object = Nothing
        Dim blnOpen As Boolean = False
        Dim blnREcordOpen As Boolean = False
        Dim counter As Integer
        Try
            ' The Access branch creates a late-bound ADODB connection itself. The SQL branch
            ' passes the variable still set to Nothing into OpenDBConnectionEx.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoConnection = CreateObject("ADODB.Connection")
                blnOpen = OpenConnection(adoConnection, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnOpen = OpenDBConnectionEx(adoConnection, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    adoRecordset = CreateObject("ADODB.Recordset")
                    blnREcordOpen = OpenRecordSet(adoRecordset, "Select * from [tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), adoConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' The SQL table name is built by joining the configured table prefix, the
                    ' resource name for POWER_SEARCH and the base table name. The task name is
                    ' passed through Quotes before it is concatenated into the filter.
                    blnREcordOpen = OpenRecordsetEx(adoConnection, adoRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnREcordOpen Then
                    ' Rows are read only when the legacy Err object reports no pending error
                    ' number.
                    If Err.Number = 0 Then
                        counter = 0
                        Do While (Not (adoRecordset.Eof))
                            counter = counter + 1
                            ReDim Preserve lstItems(counter)
                            If Not IsDBNull(adoRecordset("Folder Path").value) Then
                                lstItems(counter - 1) = adoRecordset("Folder Path").value.ToString
                                ' The comparison is an exact string match, so only the literal
                                ' "SACL" report type builds share wrappers alongside the plain
                                ' path list.
                                If strReportType = "SACL" Then
                                    Dim objSFWrapper As New ShareFolderWrapper
                                    objSFWrapper.ShareName = adoRecordset("Folder Path").value.ToString
                                    objSFWrapper.ServerName = adoRecordset("ServerName").value.ToString
                                    ' Folder Level is converted from its text form. A non-numeric
                                    ' value raises an error, which jumps to the Catch and ends the
                                    ' read with the rows collected up to that point.
                                    objSFWrapper.ShareFolderLevel = CLng(adoRecordset("Folder Level").value.ToString)
                                    objSFWrapper.DomainName = adoRecordset("DomainName").value.ToString
                                    ShareFolderwrapper.ShareWrapper.Add(objSFWrapper)
                                End If
                            End If
                            adoRecordset.Movenext()
                        Loop
                    End If
                    ' The close routine must match the backend that opened the recordset, so the
                    ' backend test is repeated here rather than stored.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(adoRecordset, True)
                    Else
                        CloseRecordsetEx(adoRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(adoConnection)
                Else
                    CloseDBConnectionEx(adoConnection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedShareFolderList")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same TaskName query as GetSavedShareFolderList but appends to a caller-supplied
    ''' list. lstItems must not be Nothing, and its existing entries are kept. Rows with a null
    ''' Folder Path are skipped, so the list holds exactly the non-null paths, with no empty slots.
    ''' </summary>
    Public Sub GetSavedSearchShareFolderList(ByVal strTaskName As String, ByRef lstItems As List(Of String))
        Dim adoConnection As Object = Nothing
        Dim adoRecordset As Object = Nothing
        Dim blnOpen As Boolean = False
        Dim blnREcordOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoConnection = CreateObject("ADODB.Connection")
                blnOpen = OpenConnection(adoConnection, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnOpen = OpenDBConnectionEx(adoConnection, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    adoRecordset = CreateObject("ADODB.Recordset")
                    blnREcordOpen = OpenRecordSet(adoRecordset, "Select * from [tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), adoConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnREcordOpen = OpenRecordsetEx(adoConnection, adoRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnREcordOpen Then
                    If Err.Number = 0 Then
                        Do While (Not (adoRecordset.Eof))
                            If Not IsDBNull(adoRecordset("Folder Path").value) Then
                                lstItems.Add(adoRecordset("Folder Path").value.ToString)
                            End If
                            adoRecordset.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(adoRecordset, True)
                    Else
                        CloseRecordsetEx(adoRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(adoConnection)
                Else
                    CloseDBConnectionEx(adoConnection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedSearchShareFolderList")
        End Try
    End Sub

    ''' <summary>
    ''' The result list is created before the Try, so the caller gets an empty list, not Nothing,
    ''' when opening fails or an error is logged. If BackEndDatabase is neither MSAccess nor
    ''' SQLServer, blnOpen stays False and the empty list is returned. Access reads the manager
    ''' search database file. SQL Server uses the main database with a ManagerPowerSearch table
    ''' prefix.
    ''' </summary>
    Public Function GetManagerSelectedAccountsForSearch(ByRef strReportName As String) As List(Of String)
        Dim adoConnection As Object = Nothing
        Dim adoRecordset As Object = Nothing
        Dim blnOpen As Boolean = False
        Dim blnREcordOpen As Boolean = False
        GetManagerSelectedAccountsForSearch = New List(Of String)
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoConnection = CreateObject("ADODB.Connection")
                blnOpen = OpenConnection(adoConnection, CurrentPath(MANAGER_POWER_SEARCH_DB, True))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnOpen = OpenDBConnectionEx(adoConnection, ADConnectionManager.GetSQLDBName())
            End If
            If blnOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    adoRecordset = CreateObject("ADODB.Recordset")
                    ' Opened forward-only and read-only because the rows are only copied out,
                    ' never updated.
                    blnREcordOpen = OpenRecordSet(adoRecordset, "Select * from [tblAccountsList] where [TaskName] = " & Quotes(strReportName), adoConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnREcordOpen = OpenRecordsetEx(adoConnection, adoRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "ManagerPowerSearchtblAccountsList] where [TaskName] = " & Quotes(strReportName))
                End If
                If blnREcordOpen Then
                    Do While Not adoRecordset.EOF
                        ' Each Account Name value is added as it comes, with no null check or
                        ' duplicate filtering, so the list keeps table order and any repeats.
                        GetManagerSelectedAccountsForSearch.Add(adoRecordset("Account Name").Value)
                        adoRecordset.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(adoRecordset, True)
                    Else
                        CloseRecordsetEx(adoRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(adoConnection)
                Else
                    CloseDBConnectionEx(adoConnection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerSelectedAccountsForSearch")
        End Try
    End Function

    ''' <summary>
    ''' Mirrors GetManagerSelectedAccountsForSearch except for the Access database file and the
    ''' PowerSearch table prefix on SQL Server. It returns an empty list when nothing can be read.
    ''' </summary>
    Public Function GetSelectedAccountsForSearch(ByRef strReportName As String) As List(Of String)
        Dim adoConnection As Object = Nothing
        Dim adoRecordset As Object = Nothing
        Dim blnOpen As Boolean = False
        Dim blnREcordOpen As Boolean = False
        GetSelectedAccountsForSearch = New List(Of String)
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoConnection = CreateObject("ADODB.Connection")
                blnOpen = OpenConnection(adoConnection, CurrentPath(POWER_SEARCH_DB, True))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnOpen = OpenDBConnectionEx(adoConnection, ADConnectionManager.GetSQLDBName())
            End If
            If blnOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    adoRecordset = CreateObject("ADODB.Recordset")
                    blnREcordOpen = OpenRecordSet(adoRecordset, "Select * from [tblAccountsList] where [TaskName] = " & Quotes(strReportName), adoConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnREcordOpen = OpenRecordsetEx(adoConnection, adoRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblAccountsList] where [TaskName] = " & Quotes(strReportName))
                End If
                If blnREcordOpen Then
                    Do While Not adoRecordset.EOF
                        GetSelectedAccountsForSearch.Add(adoRecordset("Account Name").Value)
                        adoRecordset.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(adoRecordset, True)
                    Else
                        CloseRecordsetEx(adoRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(adoConnection)
                Else
                    CloseDBConnectionEx(adoConnection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAccountsForSearch")
        End Try
    End Function

    ''' <summary>
    ''' Forwards to ShowDatabaseSettings with a fixed node key. Any error from it is logged instead
    ''' of reaching the caller.
    ''' </summary>
    Public Sub InitializeDatabaseSettings()
        Try
            ShowDatabaseSettings("sqlnode")
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "InitializeDatabaseSettings")
        End Try
    End Sub

    ''' <summary>
    ''' The function has no As clause, so its declared return type is Object and callers receive a
    ''' boxed Boolean. A server name is always required. Username and password are checked only when
    ''' IsWindows is False. For example, ("srv", False, "sa", "") gives False, while ("srv", True,
    ''' "", "") gives True. Whitespace-only strings count as filled.
    ''' </summary>
    Public Function IsValidDBInputs(ByVal Servername As String, ByVal IsWindows As Boolean, ByVal Username As String, ByVal password As String)
        Dim isValid As Boolean = False
        Try
            If String.IsNullOrEmpty(Servername) Then
                Exit Try
            ElseIf IsWindows = False AndAlso String.IsNullOrEmpty(Username) Then
                Exit Try
            ElseIf IsWindows = False AndAlso String.IsNullOrEmpty(password) Then
                Exit Try
            Else
                isValid = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "IsValidDBInputs")
        End Try
        Return isValid
    End Function

    ''' <summary>
    ''' Maps a tab caption to a table name: "Resources" gives "Resource" and "Domains" gives
    ''' "StandardDom". Any other caption, such as "Shares", returns String.Empty.
    ''' </summary>
    Public Function SetTimeStamp(ByVal TabName As String) As String
        Dim strTableName As String = String.Empty
        Try
            If TabName = "Resources" Then
                strTableName = "Resource"
                ' Exit Try only skips the ElseIf, which could not match anyway; the value is
                ' returned after the block either way.
                Exit Try
            ElseIf TabName = "Domains" Then
                strTableName = "StandardDom"
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SetTimeStamp")
        End Try
        Return strTableName
    End Function

#End Region

End Module
End Namespace
