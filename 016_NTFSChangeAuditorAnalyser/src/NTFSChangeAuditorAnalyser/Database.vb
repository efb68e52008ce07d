' Provides the data-access helpers the analyser uses against SQL Server, plus a few OLE DB helpers
' for Access files. OpenSQLConnectionEx is the common entry point: it builds a connection string
' from server settings cached on ADConnectionManager, loading them from the XML settings on first
' use. The database-level methods open a connection to master or to the target database, run their
' command and release it through CloseSQLCOnnection. The query, reader, table and existence
' helpers take a connection the caller has already opened and do nothing unless its State is Open.
' Apart from SQLDBName and CloseSQLCOnnection, each method catches its own exceptions and logs
' them through mGlob.WriteToLog, and value-returning methods then report False or Nothing.
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon
Imports System.Data.OleDb


Namespace NTFSChangeAuditorAnalyser
''' <summary>
''' Most members are Shared. DeleteAndCreateSQLDataBase, CheckAndDeleteSQLDataBase and
''' DeleteDataBase are instance members, so calling them needs a Database instance.
''' </summary>
Public Class Database
    Private Const strModName As String = "NTFSChangeAuditorAnalyser.Database"
    ' NTFS Change Auditor Analyser DB related utility functions
    Private Shared mSQLAuthMode As NTFSSecurityManagementSuiteCommon.mGlob.AuthenticationMode
    Private Shared m_bClusterEnvironment As Boolean
    Private Shared strSQLServerName As String = ""
    Private Shared strSQLMachine As String = ""
    Private Shared strSQLInstanceName As String = ""
    Private Shared strDBName As String = ""

    ''' <summary>
    ''' Shared function which gets the SQL DB name
    ''' </summary>
    Public Shared ReadOnly Property SQLDBName() As String
        Get
            ' Reloads the settings on every read of the property, so the cluster flag tested below
            ' is current. The base database name itself comes from mGlob.DBNameforSQL, not from
            ' strDBName.
            NTFSSecurityManagementSuiteCommon.Utilities.GetSQLServerSettingsFromXML(strSQLServerName, mSQLAuthMode, strSQLMachine, strDBName, m_bClusterEnvironment)
            Dim strDatabaseName As String = NTFSSecurityManagementSuiteCommon.mGlob.DBNameforSQL
            ' An empty name is only logged. The property still goes on and returns an empty
            ' string, or "-" plus the machine name in a cluster.
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDatabaseName) Then
                Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(0, "Database name is empty", "NTFSChangeAuditorAnalyser.Database", "SQLDBName")
            End If
            ' Stores the base name in the imported global NTFS_AUDITOR as a side effect, so that
            ' global never carries the machine suffix added below.
            NTFS_AUDITOR = strDatabaseName
            ' In a cluster each node gets its own database. For example, base name "Audit" on a
            ' machine named NODE1 gives "Audit-NODE1"; outside a cluster the result is just
            ' "Audit".
            If m_bClusterEnvironment Then
                strDatabaseName = NTFS_AUDITOR & "-" & My.Computer.Name
            Else
                strDatabaseName = NTFS_AUDITOR
            End If
            Return strDatabaseName
        End Get
    End Property

    ''' <summary>
    ''' Shared function for opening SQL database connection
    ''' </summary>
    Public Shared Function OpenSQLConnectionEx(ByVal databaseName As String, ByRef SQLCn As SqlConnection, Optional ByVal callingFunction As String = "", Optional ByRef ErrorMessage As String = "") As Boolean
        Dim blnFlag As Boolean = False
        Dim mSQLAuthenticationMode As NTFSSecurityManagementSuiteCommon.mGlob.AuthenticationMode
        ' Any connection passed in is disposed before a new one is made. Callers must not keep
        ' using the old object. If no new connection gets assigned, SQLCn still refers to the
        ' disposed one.
        If SQLCn IsNot Nothing Then
            SQLCn.Dispose()
        End If
        Try
            Dim strSQLCn As String = String.Empty
            ' Settings are read from XML only while ADConnectionManager.SQLServerName is empty.
            ' After the first successful load, every call reuses the cached server, credentials
            ' and authentication mode.
            If String.IsNullOrEmpty(ADConnectionManager.SQLServerName) Then
                Dim strSQLServerName As String = ""
                Dim strSQLServerUserName As String = ""
                Dim strSQLServerPassword As String = ""
                strSQLServerUserName = ""
                strSQLServerName = ""
                strSQLServerPassword = ""
                ' If the settings read returns False, the manager stays empty. The Else branch
                ' below then reports that SQL Server is not configured and the method returns
                ' False.
                If (NTFSSecurityManagementSuiteCommon.Utilities.GetSQLServerSettingsFromXML(strSQLServerName, mSQLAuthenticationMode, strSQLServerUserName, strSQLServerPassword, m_bClusterEnvironment)) Then
                    ADConnectionManager.SQLServerName = strSQLServerName
                    ADConnectionManager.SQLServerUserName = strSQLServerUserName
                    ADConnectionManager.SQLServerUserPassword = strSQLServerPassword
                    ADConnectionManager.CurrentAuthMode = mSQLAuthenticationMode
                End If
            End If

            If Not String.IsNullOrEmpty(ADConnectionManager.SQLServerName) Then
                Dim cnstring As String = String.Empty
                ' The connection string depends on the cached mode. SQL authentication sends
                ' uid/pwd, while Windows authentication uses Integrated Security. Any other mode
                ' leaves cnstring empty, so nothing is opened and the method returns False with no
                ' error message.
                If ADConnectionManager.CurrentAuthMode = NTFSSecurityManagementSuiteCommon.mGlob.AuthenticationMode.SQLAuthentication Then
                    ' For example, server SRV1 and databaseName "master" give "Data
                    ' Source=SRV1;Initial catalog=master;MultipleActiveResultSets=
                    ' TRUE;uid=...;pwd=...". MultipleActiveResultSets lets a reader from
                    ' OpenDataReaderWithQuery stay open while other commands run on the same
                    ' connection.
                    cnstring = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial catalog=" & databaseName & ";MultipleActiveResultSets= TRUE;uid=" & ADConnectionManager.SQLServerUserName & ";pwd=" & ADConnectionManager.SQLServerUserPassword
                ElseIf ADConnectionManager.CurrentAuthMode = NTFSSecurityManagementSuiteCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                    cnstring = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial catalog=" & databaseName & ";MultipleActiveResultSets= TRUE;Integrated Security=True"
                End If
                If Not String.IsNullOrEmpty(cnstring) Then
                    SQLCn = New SqlConnection(cnstring)
                    ' Only InvalidOperationException and SqlException from Open are handled here.
                    ' Each sets ErrorMessage and logs it. Any other exception falls to the outer
                    ' Catch, which does the same.
                    Try
                        SQLCn.Open()
                        blnFlag = True
                    Catch exInvalid As InvalidOperationException
                        ErrorMessage = "Failed to establish SQL connection. Error - " & exInvalid.Message
                        Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ErrorMessage, "NTFSChangeAuditorAnalyser.Database", "OpenSQLConnectionEx")
                    Catch exSqlOp As SqlException
                        ErrorMessage = "Failed to establish SQL connection. Error - " & exSqlOp.Message
                        Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ErrorMessage, "NTFSChangeAuditorAnalyser.Database", "OpenSQLConnectionEx")
                    End Try
                End If
            Else
                ErrorMessage = "SQL Server settings has not been configured."
            End If
        Catch ex2 As Exception
            ErrorMessage = "Failed to establish SQL connection. Error - " & ex2.Message
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ErrorMessage, "NTFSChangeAuditorAnalyser.Database", "OpenSQLConnectionEx")
            blnFlag = False
        Finally
            ' The result is assigned in Finally so it is set on every path. It is True only after
            ' Open returned without throwing.
            OpenSQLConnectionEx = blnFlag
        End Try
    End Function

    ''' <summary>
    ''' Shared function for closing SQL database connection
    ''' </summary>
    Public Shared Sub CloseSQLCOnnection(ByRef objSQLcon As SqlConnection)
        ' The method acts only when the connection is Open. A connection in any other state is
        ' left undisposed and the caller's variable keeps its reference.
        If objSQLcon IsNot Nothing Then
            If objSQLcon.State = ConnectionState.Open Then
                objSQLcon.Close()
                objSQLcon.Dispose()
                ' Because the parameter is ByRef, this clears the caller's variable. A second call
                ' with the same variable, as in the Finally blocks below, does nothing.
                objSQLcon = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared function for Checking/replacing special characters in sql table/column names
    ''' </summary>
    ''' <param name="inputValue">input string to be checked</param>
    ''' <param name="replace">If set to true, special characters will be replaced with "_" ELSE
    ''' this function checks the inputvalue contains any special characters</param>
    ''' <returns>RETURNS TRUE - if any special characters has been found OR replaced.
    ''' ELSE RETURNS FALSE - NO specialcharacters has been found or can NOT be find and replaced with "_"
    ''' </returns>
    Public Shared Function CheckOrReplaceSpecialCharacters(ByRef inputValue As String, ByVal replace As Boolean) As Boolean
        Dim iCount As Integer = 0
        Dim bFlag As Boolean = False
        ' Nine characters are checked: / \ : * ? double quote , > |. The double quote is built
        ' with Chr(34).
        Dim strSpecialChArrOld As String() = New String(8) {"/", "\", ":", "*", "?", Chr(34), ",", ">", "|"}
        Try
            ' The first pass only detects: it stops at the first character found, and bFlag ends
            ' True if any of the nine is present.
            For iCount = 0 To strSpecialChArrOld.Length - 1
                If inputValue.Contains(strSpecialChArrOld(iCount)) Then
                    bFlag = True
                    Exit For
                Else
                    bFlag = False
                End If
            Next
            ' Replacement happens only when asked for and something was found. For example,
            ' "a/b:c" with replace True becomes "a_b_c" and returns True; with replace False it
            ' stays "a/b:c" and still returns True.
            If replace = True And bFlag = True Then
                For iCount = 0 To strSpecialChArrOld.Length - 1
                    If inputValue.Contains(strSpecialChArrOld(iCount)) Then
                        ' String.Replace changes every occurrence, so one pass per character is
                        ' enough. Because inputValue is ByRef, the caller sees the new string.
                        inputValue = inputValue.Replace(strSpecialChArrOld(iCount), "_")
                    End If
                Next
            End If
        Catch ex As Exception
            ' A Nothing inputValue throws on Contains. The exception is logged here and the method
            ' returns False, leaving the value as it was.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "CheckOrReplaceSpecialCharacters")
        End Try
        Return bFlag
    End Function

    ''' <summary>
    ''' shared function to check the existance of DB
    ''' </summary>
    ''' <returns>return TRUE - if database exists
    ''' else returns FALSE - If database doesn't exists </returns>
    Public Shared Function DoesDatabaseExist(ByVal databaseName As String) As Boolean
        Dim blnFlag As Boolean = False
        Dim objSQLcn As SqlConnection = Nothing
        Dim objSQLcmd As SqlCommand = Nothing
        Dim strResult As String = String.Empty
        Try
            ' The method connects to master because sys.databases lists every database on the
            ' server, whichever one it is asked about.
            If OpenSQLConnectionEx("master", objSQLcn, "DoesDatabaseExist-OpenCn") Then
                If objSQLcn IsNot Nothing Then   ' checks if connection to db is ligitimate
                    If (objSQLcn.State = ConnectionState.Open) Then ' checks if connection to db is open
                        objSQLcmd = New SqlCommand("SELECT name from SYS.DATABASES WHERE name=@name", objSQLcn)
                        ' Nothing is sent as an empty string so the parameter always has a value.
                        ' No database is found in that case.
                        objSQLcmd.Parameters.AddWithValue("@name", If(databaseName, String.Empty))
                        ' A CommandTimeout of 0 lets the command wait without a time limit.
                        objSQLcmd.CommandTimeout = 0
                        ' ExecuteScalar returns Nothing when no row matches. That leaves strResult
                        ' empty, so the method returns False.
                        strResult = objSQLcmd.ExecuteScalar()
                        objSQLcmd.Dispose()
                        If Not String.IsNullOrEmpty(strResult) Then
                            ' The comparison ignores case, so "audit" matches a database named
                            ' "Audit".
                            If String.Compare(strResult, databaseName, True) = 0 Then
                                blnFlag = True
                            End If
                        End If
                    End If
                    CloseSQLCOnnection(objSQLcn)
                End If

            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "DoesDatabaseExist()")
        Finally
        End Try
        Return blnFlag
    End Function

    ''' <summary>
    ''' Procedure to delete and create SQL Databases
    ''' </summary>
    Sub DeleteAndCreateSQLDataBase(ByVal DataBaseNames As String())
        ' For each non-empty name, the method drops the database if it already exists, then
        ' creates it again with the simple recovery model. It runs on one master connection. An
        ' exception on any name ends the loop, so later names are not processed.
        Dim objSQLCon As SqlConnection = Nothing
        Dim SQLCmd As New SqlCommand
        Dim CheckResult As Object
        Dim blnCheck As Boolean = False
        Try
            ' A Nothing array exits at once. The Finally block still runs, disposing the command;
            ' the connection is still Nothing.
            If DataBaseNames Is Nothing Then
                Exit Sub
            End If
            If OpenSQLConnectionEx("master", objSQLCon, "DeleteAndCreateSQLDataBase") Then
                SQLCmd.Connection = objSQLCon
                For Each strDB In DataBaseNames
                    If Not String.IsNullOrEmpty(strDB) Then
                        ' The "use master" prefix makes sys.databases be read from master, within
                        ' the same batch.
                        SQLCmd.CommandText = "use master SELECT name from SYS.DATABASES WHERE name=@name"
                        SQLCmd.Parameters.Clear()
                        SQLCmd.Parameters.AddWithValue("@name", strDB)
                        CheckResult = SQLCmd.ExecuteScalar()
                        SQLCmd.Parameters.Clear()
                        ' CheckResult is an Object and is compared case-sensitively. Nothing,
                        ' meaning no such database, never equals a non-empty name. Only an
                        ' exact-case match is dropped.
                        If (String.Compare(CheckResult, strDB) = 0) Then
                            'Drop sql database since it is already exists.
                            DeleteDataBase(strDB)
                        End If
                        'Create database if not exists.
                        SQLCmd.CommandText = "Create Database [" & strDB.Replace("]", "]]") & "]"
                        ' Square brackets quote the name, and each ] is doubled so it cannot end
                        ' the quoting. For example, a]b becomes [a]]b].
                        SQLCmd.ExecuteNonQuery()
                        blnCheck = True
                        ' A failure to set the recovery model is only logged. The database stays
                        ' created and the loop continues.
                        Try
                            SQLCmd.CommandText = "ALTER DATABASE [" & strDB.Replace("]", "]]") & "] SET RECOVERY SIMPLE"
                            SQLCmd.ExecuteNonQuery()
                        Catch ex As Exception
                            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, "Error occurred while setting recovery model - " & ex.Message, "NTFSChangeAuditorAnalyser.Database", "DeleteAndCreateSQLDataBase")
                        End Try

                    End If
                Next
                ' The Finally block disposes and closes again. CloseSQLCOnnection has already set
                ' objSQLCon to Nothing, so that repeat does nothing.
                SQLCmd.Dispose()
                CloseSQLCOnnection(objSQLCon)
            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "DeleteAndCreateSQLDataBase")
            ' Besides logging, this shows a message box, so the caller must be able to display UI.
            MsgBox(ex.Message)
        Finally
            SQLCmd.Dispose()
            CloseSQLCOnnection(objSQLCon)
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to check whether the given SQL database is exists and if so DROP the database
    ''' </summary>
    Sub CheckAndDeleteSQLDataBase(ByVal DataBaseNames As String())
        ' For each non-empty name, the method drops the database if it exists, on one master
        ' connection. Unlike DeleteDataBase, it does not force single-user mode first, so a drop
        ' can fail while other sessions use that database. Such an exception ends the loop for the
        ' remaining names.
        Dim objSQLCon As SqlConnection = Nothing
        Dim SQLCmd As New SqlCommand
        Dim CheckResult As Object
        Dim blnCheck As Boolean = False
        Try
            If DataBaseNames Is Nothing Then
                Exit Sub
            End If
            If OpenSQLConnectionEx("master", objSQLCon, "CheckAndDeleteSQLDataBase") Then
                SQLCmd.Connection = objSQLCon
                For Each strDB In DataBaseNames
                    If Not String.IsNullOrEmpty(strDB) Then
                        SQLCmd.CommandText = "SELECT name from SYS.DATABASES WHERE name=@name"
                        SQLCmd.Parameters.Clear()
                        SQLCmd.Parameters.AddWithValue("@name", strDB)
                        CheckResult = SQLCmd.ExecuteScalar()
                        SQLCmd.Parameters.Clear()
                        ' As in DeleteAndCreateSQLDataBase, the match is case-sensitive, and a
                        ' Nothing result (no such database) never matches.
                        If (String.Compare(CheckResult, strDB) = 0) Then
                            'Drop sql database if it is already exists.
                            SQLCmd.CommandText = "Drop Database [" & strDB.Replace("]", "]]") & "]"
                            SQLCmd.ExecuteNonQuery()
                        End If

                        blnCheck = True
                    End If
                Next
                SQLCmd.Dispose()
                CloseSQLCOnnection(objSQLCon)
            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "CheckAndDeleteSQLDataBase")
        Finally
            SQLCmd.Dispose()
            CloseSQLCOnnection(objSQLCon)
        End Try
    End Sub

    ''' <summary>
    ''' shared function to create database
    ''' </summary>
    Public Shared Function CreateDatabase(ByVal databaseName As String) As Boolean
        Dim blnFlag As Boolean = False
        Dim SQLCmd As New SqlCommand
        Dim ErrMsg As String = ""
        Dim objSQLcn As SqlConnection = Nothing
        Try
            ' Names longer than 122 characters are cut to their first 122. For example, a
            ' 130-character name loses its last 8 characters.
            If databaseName.Length > 122 Then
                databaseName = databaseName.Substring(0, 122)
            End If
            ' Special characters are replaced with "_", so "Audit:2" is created as "Audit_2".
            ' databaseName is ByVal, so the caller is not told the adjusted name that was created.
            CheckOrReplaceSpecialCharacters(databaseName, True)
            If OpenSQLConnectionEx("master", objSQLcn, "CreateDatabase-OpenCn-master") Then
                If objSQLcn IsNot Nothing Then
                    If objSQLcn.State = ConnectionState.Open Then
                        SQLCmd.Connection = objSQLcn
                        'Create database if not exists.
                        SQLCmd.CommandText = "Create Database [" & databaseName.Replace("]", "]]") & "]"
                        ' The create fails if the database already exists. The outer Catch then
                        ' logs the command text and the method returns False.
                        SQLCmd.ExecuteNonQuery()
                        ' True is set before the recovery model is changed. A failure of that
                        ' ALTER is only logged and does not change the result.
                        blnFlag = True
                        Try
                            SQLCmd.CommandText = "ALTER DATABASE [" & databaseName.Replace("]", "]]") & "] SET RECOVERY SIMPLE"
                            SQLCmd.ExecuteNonQuery()
                        Catch ex As Exception
                            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, "Error occurred while setting recovery model - " & ex.Message, "NTFSChangeAuditorAnalyser.Database", "CreateDatabase")
                        End Try
                    End If
                End If

            End If
        Catch ex As Exception
            ' A Nothing databaseName also ends up here, because reading its Length throws.
            blnFlag = False
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, "Error Occured while creating DataBase - " & ex.Message & "- " & SQLCmd.CommandText, "NTFSChangeAuditorAnalyser.Database", "CreateDatabase()")
        Finally
            SQLCmd.Dispose()
            CloseSQLCOnnection(objSQLcn)
        End Try
        Return blnFlag
    End Function

    ''' <summary>
    ''' Function to delete sql database
    ''' </summary>
    Public Function DeleteDataBase(ByVal databaseName As String) As Boolean
        Dim objSQLcmd As New SqlCommand
        Dim bOK As Boolean = False
        Dim objSQLcn As SqlConnection = Nothing
        Try
            ' This connects to the target database itself, not to master. If the database does not
            ' exist, the open fails and the method returns False.
            If OpenSQLConnectionEx(databaseName, objSQLcn) Then
                If objSQLcn IsNot Nothing Then
                    If objSQLcn.State = ConnectionState.Open Then
                        objSQLcmd.Connection = objSQLcn
                        Try
                            ' USE master moves the session off the target within the batch, before
                            ' the ALTER. SINGLE_USER WITH ROLLBACK IMMEDIATE disconnects other
                            ' sessions and rolls back their open transactions so the drop can go
                            ' ahead. If this step fails it is only logged, and the drop is still
                            ' attempted.
                            objSQLcmd.CommandText = "USE master ALTER DATABASE [" & databaseName.Replace("]", "]]") & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE"
                            objSQLcmd.ExecuteNonQuery()
                        Catch ex As Exception
                            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "DeleteDataBase")
                        End Try

                        ' The drop again runs from master, because the session opened on the
                        ' target database must leave it before the database can be dropped.
                        objSQLcmd.CommandText = "Use master Drop Database [" & databaseName.Replace("]", "]]") & "]"
                        objSQLcmd.ExecuteNonQuery()
                        bOK = True
                    End If
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "DeleteDataBase")
        Finally
            objSQLcmd = Nothing
            CloseSQLCOnnection(objSQLcn)
        End Try
        Return bOK
    End Function

    ' NTFSChangeAuditorAnalyser DB related utility functions (SQL)

    ''' <summary>
    ''' shared Function for executing SQL queries
    ''' </summary>
    Public Shared Function ExecuteQuery(ByVal SQLQuery As String, ByRef objcn As SqlConnection, Optional ByVal callingFunction As String = "") As Boolean
        Dim bSQLQueryRun As Boolean = False
        Try
            ' The query runs only on a connection that is already Open. Otherwise the method
            ' returns False without logging. True means ExecuteNonQuery returned without throwing,
            ' whatever the row count.
            Using objcmd As New SqlCommand
                If Not objcn Is Nothing Then
                    If objcn.State = ConnectionState.Open Then
                        objcmd.CommandText = SQLQuery
                        objcmd.Connection = objcn
                        objcmd.CommandTimeout = 0
                        objcmd.ExecuteNonQuery()
                        bSQLQueryRun = True
                        objcmd.CommandText = ""
                    End If
                End If
                If Not objcmd Is Nothing Then
                    objcmd.Dispose()
                End If
            End Using
        Catch ex As Exception
            ' The log entry includes the full query text and the caller's name, to trace which
            ' statement failed.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message & "-" & SQLQuery & "Calling Function-" & callingFunction, "NTFSChangeAuditorAnalyser.Database", "ExecuteQuery()")
        End Try
        Return bSQLQueryRun
    End Function

    ''' <summary>
    ''' Shared sub for closing SQL datatable
    ''' </summary>
    Public Shared Sub CloseWritableDatatable(ByRef dAdapter As SqlDataAdapter, ByRef dTable As DataTable)
        Try
            ' Both objects are disposed and the caller's variables set to Nothing through the
            ' ByRef parameters. The table is released first, then the adapter.
            If dTable IsNot Nothing Then
                dTable.Dispose()
                dTable = Nothing
            End If
            If dAdapter IsNot Nothing Then
                dAdapter.Dispose()
                dAdapter = Nothing
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "CloseWritableDatatable()")
        End Try
    End Sub

    ''' <summary>
    ''' shared function to open datatable with query
    ''' </summary>
    Public Shared Function OpenDataTableWithQuery(ByVal query As String, ByRef objCn As SqlConnection, Optional ByVal callingFunction As String = "") As System.Data.DataTable
        ' The query text is run as given, with no parameters. The method returns an empty table
        ' when the connection is not Open, and Nothing when Fill throws.
        Dim objdt As New DataTable 'Table Instance
        Dim objAdapter As SqlDataAdapter = Nothing
        Try
            If objCn IsNot Nothing Then
                If objCn.State = ConnectionState.Open Then
                    objAdapter = New SqlDataAdapter(query, objCn)
                    objAdapter.Fill(objdt)
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message & " - " & query, "NTFSChangeAuditorAnalyser.Database", "OpenDataTableWithQuery() -" & callingFunction)
            objdt = Nothing
        Finally
            If objdt IsNot Nothing Then
                objdt.Dispose()
            End If
            If objAdapter IsNot Nothing Then
                objAdapter.Dispose()
            End If
        End Try
        Return objdt
    End Function

    ''' <summary>
    '''  shared function to open datareader with query
    ''' </summary>
    Public Shared Function OpenDataReaderWithQuery(ByVal query As String, ByRef objSQLCon As SqlConnection, Optional ByVal callingFunction As String = "") As SqlDataReader
        ' The command is disposed but the reader is returned open. The caller must close it. The
        ' method returns Nothing when the connection is not Open or ExecuteReader throws.
        Dim objdr As SqlDataReader = Nothing
        Dim objcmd As SqlCommand
        Try
            If objSQLCon IsNot Nothing Then
                If objSQLCon.State = ConnectionState.Open Then
                    objcmd = New SqlCommand(query, objSQLCon)
                    objcmd.CommandTimeout = 0
                    objdr = objcmd.ExecuteReader()
                    objcmd.Dispose()
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message & " - " & query, "NTFSChangeAuditorAnalyser.Database", "OpenDataReaderWithQuery()")
            objdr = Nothing
        Finally
            ' The result is assigned in Finally, so the Catch's Nothing is what is returned after
            ' an error.
            OpenDataReaderWithQuery = objdr
        End Try
    End Function

    ' Shared function for checking whether the table exists in the database. Returns true if present.
    Public Shared Function DoesTableExistsInDatabase(ByRef connection As SqlConnection, ByVal tableName As String) As Boolean
        Dim objcomm As SqlCommand = Nothing
        Dim bExists As Boolean = False
        Dim ReturnValue As Object = Nothing
        Try
            If connection IsNot Nothing Then
                If (connection.State = ConnectionState.Open) Then
                    ' sys.tables is read in the connection's current database. If tables of that
                    ' name exist in several schemas, ExecuteScalar returns only the first row.
                    objcomm = New SqlCommand("SELECT name FROM SYS.TABLES WHERE [name]=@name", connection)
                    objcomm.Parameters.AddWithValue("@name", If(tableName, String.Empty))
                    ReturnValue = objcomm.ExecuteScalar()
                    objcomm.Dispose()
                    bExists = False
                    ' A Nothing result converts to an empty string and gives False. CompareTo is
                    ' case-sensitive, so the name must match the stored name exactly.
                    If (Not String.IsNullOrEmpty(ReturnValue)) Then
                        If tableName.CompareTo(ReturnValue) = 0 Then
                            bExists = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "DoesTableExistsInDatabase()")
        Finally
            If objcomm IsNot Nothing Then
                objcomm.Dispose()
            End If
        End Try
        Return bExists
    End Function

    ''' <summary>
    ''' Shared function for returning the list of all table's exists in selected sql database
    ''' </summary>
    Public Shared ReadOnly Property GetAllTableNamesinDB(ByVal SQLCon As SqlConnection) As List(Of String)
        Get
            ' The property takes an open connection and returns the names of all tables in its
            ' current database. It returns Nothing if the connection is not Open or the read
            ' fails, and an empty list when there are no tables.
            Dim objSQLCmd As SqlCommand = Nothing
            Dim objSQLDR As SqlDataReader = Nothing
            Dim bExists As Boolean = False
            Dim TableList As List(Of String) = Nothing
            Try
                If SQLCon IsNot Nothing Then
                    If (SQLCon.State = ConnectionState.Open) Then
                        objSQLCmd = New SqlCommand("SELECT name FROM SYS.TABLES", SQLCon)
                        objSQLDR = objSQLCmd.ExecuteReader()
                        objSQLCmd.Dispose()
                        TableList = New List(Of String)
                        While objSQLDR.Read
                            TableList.Add(objSQLDR(0).ToString)
                        End While
                    End If
                End If
            Catch ex As Exception
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "GetAllTableNamesinDB()")
                ' Finally still runs after this Return, closing the reader and disposing the
                ' command.
                Return Nothing
            Finally
                If objSQLDR IsNot Nothing Then
                    objSQLDR.Close()
                    objSQLDR = Nothing
                End If
                If objSQLCmd IsNot Nothing Then
                    objSQLCmd.Dispose()
                End If
            End Try
            Return TableList
        End Get
    End Property

    ''' <summary>
    ''' Shared function for deleting sql table data
    ''' </summary>
    Public Shared Function ZapSQLTable(ByVal strTableName As String, ByRef objSQLCon As SqlConnection, Optional ByVal strCondition As String = "") As Boolean
        Try
            ' The table name and condition are inserted as raw SQL, without quoting, so callers
            ' must pass valid text. For example, ("Events", cn, "Id > 5") builds "Delete from
            ' Events WHERE Id > 5". An empty condition deletes every row, and a Nothing condition
            ' throws on Trim.
            Dim SQLQuery As String = "Delete from " & strTableName & IIf(Len(strCondition.Trim) > 0, " WHERE " & strCondition, "")
            If objSQLCon IsNot Nothing Then
                If objSQLCon.State = ConnectionState.Open Then
                    ' True is returned only when ExecuteQuery succeeds. Every other path falls
                    ' through, and the function's default value False is returned.
                    If ExecuteQuery(SQLQuery, objSQLCon, "ZapSQLTable") Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            ZapSQLTable = False
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "ZapSQLTable")
        End Try
    End Function

    ''' <summary>
    ''' Shared function for returning the list of all columns names inside table
    ''' </summary>
    Public Shared ReadOnly Property GetAllColumnsNamesFromTable(ByVal SQLCon As SqlConnection, ByVal strTableName As String) As List(Of String)
        Get
            'Information_Schema.Columns
            Dim objSQLCmd As SqlCommand = Nothing
            Dim objSQLDR As SqlDataReader = Nothing
            Dim bExists As Boolean = False
            Dim ColumnList As List(Of String) = Nothing
            Try
                If SQLCon IsNot Nothing Then
                    If (SQLCon.State = ConnectionState.Open) Then
                        ' information_schema.columns is filtered only by table name, so same-named
                        ' tables in different schemas contribute all their columns. There is no
                        ' ORDER BY, so list order is whatever the server returns. The method
                        ' returns Nothing if the connection is not Open or the read fails.
                        objSQLCmd = New SqlCommand("SELECT COLUMN_NAME FROM information_schema.columns WHERE TABLE_NAME=@table", SQLCon)
                        objSQLCmd.Parameters.AddWithValue("@table", If(strTableName, String.Empty))
                        objSQLDR = objSQLCmd.ExecuteReader()
                        objSQLCmd.Dispose()
                        ColumnList = New List(Of String)
                        While objSQLDR.Read
                            ColumnList.Add(objSQLDR(0).ToString)
                        End While
                    End If
                End If
            Catch ex As Exception
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "GetAllColumnsNamesFromTable")
                Return Nothing
            Finally
                If objSQLDR IsNot Nothing Then
                    objSQLDR.Close()
                    objSQLDR = Nothing
                End If
                If objSQLCmd IsNot Nothing Then
                    objSQLCmd.Dispose()
                End If
            End Try
            Return ColumnList
        End Get
    End Property

    ' function to return true if table contains data else returns false. return silently and get on with it
    ' this function will check rowcount of a table
    Public Shared Function HasDataExists(ByVal strDBName As String, ByVal strTableName As String, Optional ByVal strQuery As String = "") As Boolean
        ' The method opens its own connection to strDBName. It returns True only when the table
        ' exists there and the query returns at least one row.
        Dim objcmd As SqlCommand = New SqlCommand
        Dim objdr As SqlDataReader = Nothing
        Dim objcn As SqlConnection = Nothing
        HasDataExists = False
        Try
            If OpenSQLConnectionEx(strDBName, objcn) Then
                If objcn IsNot Nothing Then
                    If objcn.State = ConnectionState.Open Then
                        ' The table must exist even when a custom strQuery is given. Otherwise the
                        ' query is never run and the result stays False.
                        If (DoesTableExistsInDatabase(objcn, strTableName)) = True Then
                            objcmd.Connection = objcn
                            ' A custom query replaces the default full-table SELECT. Only whether
                            ' it returns any row matters.
                            If (Not String.IsNullOrEmpty(strQuery)) Then
                                objcmd.CommandText = strQuery
                            Else
                                objcmd.CommandText = "SELECT * FROM [" & strTableName.Replace("]", "]]") & "]"
                            End If
                            objdr = objcmd.ExecuteReader()
                            If Not objdr Is Nothing Then
                                If objdr.HasRows Then
                                    HasDataExists = True
                                    objdr.Close()
                                End If
                            End If
                        End If
                    End If
                End If
                ' This releases the connection on the normal path. The Finally block also closes
                ' it if an exception left it Open.
                CloseSQLCOnnection(objcn)
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "HasData")
            ' Any failure, such as an invalid custom query, is logged and reported as False.
            Return False
        Finally
            If Not objcn Is Nothing Then
                If objcn.State = ConnectionState.Open Then
                    objcn.Close()
                End If
            End If
        End Try
        Return HasDataExists
    End Function

    ' MS ACCESS RELATED FUNCTIONS IN CASE NEEDED

    'Shared function to check for the existence of table
    Public Shared Function DoesTableExistsInMDB(ByRef ObjCN As OleDbConnection, ByVal tableName As String) As Boolean
        Dim objOLECMD As OleDbCommand = Nothing
        Dim bExists As Boolean = False
        Dim ReturnValue As Object = Nothing
        Try
            If ObjCN IsNot Nothing Then
                If (ObjCN.State = ConnectionState.Open) Then
                    ' The restriction array is catalog, schema, table name and table type. Passing
                    ' "TABLE" limits the match to ordinary tables, not views or system tables.
                    Dim dtSchema As DataTable = ObjCN.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, If(tableName, String.Empty), "TABLE"})
                    If dtSchema IsNot Nothing AndAlso dtSchema.Rows.Count > 0 Then
                        ReturnValue = dtSchema.Rows(0)("TABLE_NAME")
                    End If
                    bExists = False
                    ' Only the first schema row is compared. CompareTo is case-sensitive, so
                    ' tableName must match the stored name exactly.
                    If (Not String.IsNullOrEmpty(ReturnValue)) Then
                        If tableName.CompareTo(ReturnValue) = 0 Then
                            bExists = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "DoesTableExistsInMDB")
        Finally
            If objOLECMD IsNot Nothing Then
                objOLECMD.Dispose()
            End If
        End Try
        Return bExists
    End Function

    ''' <summary>
    ''' Shared function for opening a datareader with OLEDB specific query
    ''' </summary>
    Public Shared Function OpenMDBDataReaderWithQuery(ByVal query As String, ByVal objCon As OleDbConnection, Optional ByVal callingFunction As String = "") As OleDbDataReader
        ' This mirrors OpenDataReaderWithQuery for OLE DB. The reader is returned open for the
        ' caller to close, and the method returns Nothing when the connection is not Open or the
        ' command fails.
        Dim objdr As OleDbDataReader = Nothing
        Dim objcmd As OleDbCommand
        Try
            If objCon IsNot Nothing Then
                If objCon.State = ConnectionState.Open Then
                    objcmd = New OleDbCommand(query, objCon)
                    objcmd.CommandTimeout = 0
                    objdr = objcmd.ExecuteReader()
                    objcmd.Dispose()
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message & " - " & query, "NTFSChangeAuditorAnalyser.Database", "OpenMDBDataReaderWithQuery")
            objdr = Nothing
        Finally
            OpenMDBDataReaderWithQuery = objdr
        End Try
    End Function

    ''' <summary>
    ''' Shared function for opening datatable with OLEDB specific query
    ''' </summary>
    Public Shared Function OpenMDBDataTableWithQuery(ByVal query As String, ByRef objCn As OleDbConnection, Optional ByVal callingFunction As String = "") As System.Data.DataTable
        ' This mirrors OpenDataTableWithQuery for OLE DB. It returns an empty table when the
        ' connection is not Open, and Nothing when Fill throws.
        Dim objdt As New DataTable 'Table Instance
        Dim objAdapter As OleDbDataAdapter = Nothing
        Try
            If objCn IsNot Nothing Then
                If objCn.State = ConnectionState.Open Then
                    objAdapter = New OleDbDataAdapter(query, objCn)
                    objAdapter.Fill(objdt)
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message & " - " & query, "NTFSChangeAuditorAnalyser.Database", "OpenMDBDataTableWithQuery -" & callingFunction)
            objdt = Nothing
        Finally
            If objdt IsNot Nothing Then
                objdt.Dispose()
            End If
            If objAdapter IsNot Nothing Then
                objAdapter.Dispose()
            End If
        End Try
        Return objdt
    End Function

    ' checks if table contains data, then... else leave table as it is
    Public Shared Function HasDataExistsinMDB(ByVal strTableName As String, ByVal objcn As OleDbConnection, Optional ByVal strQuery As String = "") As Boolean
        ' This works on the caller's connection, returning True when the query, by default a
        ' full-table SELECT, yields any row. There is no separate table-existence check: a missing
        ' table makes the query throw, giving False.
        Dim objcmd As OleDbCommand = New OleDbCommand
        Dim objdr As OleDbDataReader = Nothing
        HasDataExistsinMDB = False
        Try
            If objcn IsNot Nothing Then
                If objcn.State = ConnectionState.Open Then
                    objcmd.Connection = objcn
                    If (Not String.IsNullOrEmpty(strQuery)) Then
                        objcmd.CommandText = strQuery
                    Else
                        objcmd.CommandText = "SELECT * FROM [" & strTableName & "]"
                    End If
                    objdr = objcmd.ExecuteReader()
                    If Not objdr Is Nothing Then
                        If objdr.HasRows Then
                            HasDataExistsinMDB = True
                            objdr.Close()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorAnalyser.Database", "HasDataExistsinMDB")
            Return False
        Finally
            ' The caller's connection is closed here on every path, so callers must reopen it
            ' before further use.
            If Not objcn Is Nothing Then
                If objcn.State = ConnectionState.Open Then
                    objcn.Close()
                End If
            End If
        End Try
        Return HasDataExistsinMDB
    End Function
End Class
End Namespace
