' Copies per-task settings rows into the export database, and supplies helpers that open and close
' database connections and delete table rows. The three Add_ methods share one pattern. Each opens
' a settings connection and a target connection, reads the rows saved under strTaskName and
' inserts each one into a table named with the SQL tables prefix and
' objExport.Gstr_TableTimeStamp. It then closes everything in Finally. BackEndDatabase decides
' whether Jet files or SQL Server databases reached through OpenDBConnectionEx are used. The OLEDB
' and SqlClient helpers report success as a Boolean, and the row-deleting helpers build a Delete
' statement from a table name and an optional condition.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSAuditor.Analyser

Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region


#Region "Save Permission Audit Revoke Query loops"
    ''' <summary>
    ''' Copies the revoke access-type names saved for task strTaskName into the working permissions
    ''' database.
    ''' </summary>
    Private Sub Add_RevokeAceTypes()
        ' Late-bound ADO objects: Adoconn reads the saved task settings, Adoconnauditinfo receives
        ' the copied rows, and AdoRs walks the source rows.
        Dim Adoconn As Object = Nothing
        Dim Adoconnauditinfo As Object = Nothing
        Dim AdoRs As Object = Nothing

        Adoconn = CreateObject("ADODB.Connection")
        Adoconnauditinfo = CreateObject("ADODB.Connection")

        AdoRs = CreateObject("ADODB.Recordset")
        Dim sTableName As String = String.Empty

        ' On Access, the settings come from NTFSManagerInfo.src in the current path, and the
        ' target is the Jet file objExport.DbName returns for Permission Manager. sTableName stays
        ' empty there, so the source table is read without a prefix. On SQL Server both databases
        ' open through OpenDBConnectionEx, and the source table gets the tables prefix plus Info.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Adoconn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True))
            Adoconnauditinfo.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            OpenDBConnectionEx(Adoconn, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            OpenDBConnectionEx(Adoconnauditinfo, objExport.SingleSQLDbName("Permission Manager"))
            sTableName = NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "Info"
        End If
        Try
        ' An open ADO connection has State 1 (adStateOpen), so the bitwise And is nonzero only
        ' when both connections opened; for example 1 And 0 gives 0 and nothing is copied.
        If Adoconn.State And Adoconnauditinfo.State Then

            ' Cursor type 0 and lock type 1 are the ADO forward-only, read-only settings, which
            ' are enough for a single pass that only reads Name.
            AdoRs.Open("Select * from [" & sTableName & "tblRevokeManagerAceTypes]" & " where TaskName = " & Quotes(strTaskName), Adoconn, 0, 1)
            If AdoRs.State Then
                While Not AdoRs.EOF
                    ' This runs one insert per source row, and TaskName is always written as
                    ' strTaskName. The target table name carries the SQL tables prefix and
                    ' Gstr_TableTimeStamp on both back ends. When the task has no saved rows,
                    ' nothing is inserted.
                    Adoconnauditinfo.Execute("Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "tblRevokeManagerAcetypes] ([TaskName],[Name])" & _
                    " values (" & Quotes(strTaskName) & "," & (Quotes(AdoRs("Name").value)) & ")")
                    AdoRs.MoveNext()
                End While
                AdoRs.Close()
            End If
            Adoconn.Close()
        End If
        Finally
            ' Runs on success and on error; the State checks skip objects already closed in the
            ' Try block, and the target connection is closed only here.
            If AdoRs.State Then AdoRs.Close()
            If Adoconn.State Then Adoconn.Close()
        If Adoconnauditinfo.State Then Adoconnauditinfo.Close()
        End Try
        Adoconn = Nothing
        AdoRs = Nothing
        Adoconnauditinfo = Nothing
    End Sub

    ''' <summary>
    ''' Does the same copy as Add_RevokeAceTypes, for the manager access-type names.
    ''' </summary>
    Private Sub Add_ManagerAceTypes()
        Dim Adoconn As Object = Nothing
        Dim Adoconnauditinfo As Object = Nothing
        Dim AdoRs As Object = Nothing

        Adoconn = CreateObject("ADODB.Connection")
        Adoconnauditinfo = CreateObject("ADODB.Connection")

        AdoRs = CreateObject("ADODB.Recordset")
        Dim strSettingsTableName As String = String.Empty


        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Adoconn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True))
            Adoconnauditinfo.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            OpenDBConnectionEx(Adoconn, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            OpenDBConnectionEx(Adoconnauditinfo, objExport.SingleSQLDbName("Permission Manager"))
            strSettingsTableName = NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "Info"
        End If
        Try
        If Adoconn.State And Adoconnauditinfo.State Then

            ' Same flow as Add_RevokeAceTypes, reading tblManagerAceTypes (Info-prefixed on SQL
            ' Server) and writing tblManagerAcetypes in the target.
            AdoRs.Open("Select * from [" & strSettingsTableName & "tblManagerAceTypes]" & " where TaskName = " & Quotes(strTaskName), Adoconn, 0, 1)
            If AdoRs.State Then
                While Not AdoRs.EOF
                    Adoconnauditinfo.Execute("Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "tblManagerAcetypes] ([TaskName],[Name])" & _
                    " values (" & Quotes(strTaskName) & "," & (Quotes(AdoRs("Name").value)) & ")")
                    AdoRs.MoveNext()
                End While
                AdoRs.Close()
            End If
            Adoconn.Close()
        End If
        Finally
            If AdoRs.State Then AdoRs.Close()
            If Adoconn.State Then Adoconn.Close()

        If Adoconnauditinfo.State Then Adoconnauditinfo.Close()
        End Try
        Adoconn = Nothing
        AdoRs = Nothing
        Adoconnauditinfo = Nothing
    End Sub

    ''' <summary>
    ''' Copies the apply-onto option rows saved for strTaskName into the target database, using the
    ''' same connection choice, open check and cleanup as Add_RevokeAceTypes.
    ''' </summary>
    Private Sub Add_ManagerApplyontoOption()
        Dim Adoconn As Object = Nothing
        Dim Adoconnauditinfo As Object = Nothing
        Dim AdoRs As Object = Nothing

        Adoconn = CreateObject("ADODB.Connection")
        Adoconnauditinfo = CreateObject("ADODB.Connection")

        AdoRs = CreateObject("ADODB.Recordset")
        Dim strSettingsTableName As String = String.Empty

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Adoconn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSManagerInfo.src", True))
            Adoconnauditinfo.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            OpenDBConnectionEx(Adoconn, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            OpenDBConnectionEx(Adoconnauditinfo, objExport.SingleSQLDbName("Permission Manager"))
            strSettingsTableName = NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "Info"
        End If
        Try
        If Adoconn.State And Adoconnauditinfo.State Then

            AdoRs.Open("Select * from [" & strSettingsTableName & "tblManagerApplyontoOption]" & " where TaskName = " & Quotes(strTaskName), Adoconn, 0, 1)
            If AdoRs.State Then
                While Not AdoRs.EOF
                    ' Unlike the ace-type copies, each row carries two values, Name and Mode, and
                    ' both are passed through Quotes.
                    Adoconnauditinfo.Execute("Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "tblManagerApplyontoOption] ([TaskName],[Name],[Mode])" & _
                    " values (" & Quotes(strTaskName) & "," & (Quotes(AdoRs("Name").value)) & "," & (Quotes(AdoRs("Mode").value)) & ")")
                    AdoRs.MoveNext()
                End While
                AdoRs.Close()
            End If
            Adoconn.Close()
        End If
        Finally
            If AdoRs.State Then AdoRs.Close()
            If Adoconn.State Then Adoconn.Close()

        If Adoconnauditinfo.State Then Adoconnauditinfo.Close()
        End Try
        Adoconn = Nothing
        AdoRs = Nothing
        Adoconnauditinfo = Nothing
    End Sub

#End Region


#Region "SQL and OLEDB connection functions"

    'Function    :   OpenOLEDBConnection
    'Purpose     :   This function is used to open the OLEDB connection
    'Input       :   
    '               1. ByRef dbConnection as OleDbConnection. 
    '               2. Database file path to be connected.
    '               

    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDbConnection, DataSource As String) As Boolean
        Dim blnTemp As Boolean = False
        Try
            ' The caller's reference is replaced with a new Jet connection to the file path
            ' DataSource. If Open fails, the caller's variable still holds that unopened
            ' connection, and the function returns False without logging.
            dbConnection = New OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            blnTemp = True
        Catch ex As Exception
            blnTemp = False
        End Try

        Return blnTemp
    End Function

    'Function    :   CloseOLEDBConnection
    'Purpose     :   This function is used to close the OLEDB connection
    'Input       :  1. ByRef dbConnection as OleDbConnection.

    Public Sub CloseOLEDBConnection(ByRef dbConnection As OleDbConnection)
        ' If dbConnection is Nothing on entry, reading State raises an exception that the empty
        ' Catch absorbs, so the call simply returns.
        Try
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
            ' Handles a connection that exists but is not open, such as one left by a failed
            ' OpenOLEDBConnection; after the first block has run, the reference is already Nothing
            ' and this block is skipped.
            If Not dbConnection Is Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
        Catch ex As Exception
        End Try

    End Sub

    'Function    :   OpenSQLConnection
    'Purpose     :   This function is used to open the SQl connection
    'Input       :  1. ByRef objConnectionObject as SqlConnection.
    '               2. ByRef strDatabaseName as String. 
    '               

    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean

        Dim ConnectionString As New SqlConnectionStringBuilder
        OpenSQLConnection = False
        Dim strSQLConnectionString As String = String.Empty
        Try
            ' The connection string depends on CurrentAuthMode: SQL authentication adds the stored
            ' user name and password, and Windows authentication uses SSPI. Any other mode leaves
            ' the string empty, so Open throws and the function logs the error and returns False.
            If CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication Then
                strSQLConnectionString = "Data Source=" & SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & SQLServerUserName & ";Password=" & SQLServerUserPassword
            ElseIf CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication Then
                strSQLConnectionString = "Data Source=" & SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"
            End If
            objConnectionObject = New SqlConnection(strSQLConnectionString)
            objConnectionObject.Open()
            OpenSQLConnection = True
        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception, and the entry
            ' goes to the suite error log tagged Schedule and OpenSQLConnection.
            WriteToLogFile(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "OpenSQLConnection", "")
            OpenSQLConnection = False
        Finally
            ConnectionString = Nothing
        End Try
    End Function

    'Function    :   CloseSQLConnection
    'Purpose     :   This function is used to Close the SQl connection
    'Input       :  1. ByRef objConnectionObject as SqlConnection.
    '               2. SetNothing to set value as Nothing or not Nothing , Default value is False .       

    Public Function CloseSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean

        CloseSQLConnection = False
        Try
            ' Returns True only when an open connection was actually closed; a Nothing reference
            ' or an already closed connection gives False without an error.
            If Not objConnectionObject Is Nothing AndAlso objConnectionObject.State = ConnectionState.Open Then
                objConnectionObject.Close()
                CloseSQLConnection = True
            End If
        Catch ex As Exception
            WriteToLogFile(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "CloseSQLConnection", "")
            CloseSQLConnection = False
        Finally
            ' The caller's reference is cleared whenever SetNothing is True, even if Close failed.
            If SetNothing Then
                objConnectionObject = Nothing
            End If
        End Try


    End Function
#End Region


#Region "Clearing Data from table function"

    ''' <summary>
    ''' Creates a new Jet database file at strPath through an ADOX catalog and returns True, or logs
    ''' the error and returns False. The Return placed before ErrorHandler keeps the success path
    ''' out of the handler.
    ''' </summary>
    Public Function CreateMDB(ByVal strPath As String) As Boolean
        On Error GoTo ErrorHandler
        Dim boolStatus As Boolean = True
        Dim adox As Object
        adox = CreateObject("ADOX.Catalog")
        adox.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
        adox = Nothing
        Return boolStatus
ErrorHandler:
        WriteToLogFile(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "CreateMDB", "")
        Return False
    End Function

    ''' <summary>
    ''' Deletes rows from Astr_TableName in the database opened by OpenConnection. With table tblX
    ''' and condition TaskName='A' the statement is Delete from tblX Where TaskName='A', while an
    ''' empty condition deletes every row. Any error jumps to the handler, which returns False
    ''' without logging.
    ''' </summary>
    Public Function Zap(ByVal Astr_TableName As String, _
                                    ByVal Astr_DbName As String, _
                                    Optional ByVal astrCondition As String = "") As Boolean
        On Error GoTo Errorhandler
        Dim ado_Conn As Object

        'To Open the connection

        ado_Conn = CreateObject("ADODB.Connection")
        OpenConnection(ado_Conn, Astr_DbName)

        'To Execute the SQL Statement
        ado_Conn.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)

        'To close the connection
        CloseConnection(ado_Conn)
        Return True
Errorhandler:
        ' Reached only on error; the connection is closed if CreateObject had already set it.
        If Not (ado_Conn Is Nothing) Then CloseConnection(ado_Conn)
        Return False
    End Function

    ''' <summary>
    ''' SQL Server counterpart of Zap: it opens Astr_DbName through OpenDBConnectionEx and builds
    ''' the same Delete statement. resultTemp starts False, so a failed open or an exception returns
    ''' False, and unlike Zap, exceptions are written to the error log.
    ''' </summary>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, _
      ByVal Astr_DbName As String, _
      Optional ByVal astrCondition As String = "") As Boolean

        Dim strError As String = String.Empty
        Dim TempConnectionObject As Object = Nothing
        Dim resultTemp As Boolean
        Try

            If OpenDBConnectionEx(TempConnectionObject, Astr_DbName) Then

                'To Execute the SQL Statement
                TempConnectionObject.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
                resultTemp = True
            End If

            ' Called whether or not the open succeeded, so a half-opened connection object is
            ' still handed back for closing.
            CloseDBConnectionEx(TempConnectionObject)
        Catch ex As Exception
            WriteToLogFile(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ZapSQLTable", "")
            If Not (TempConnectionObject Is Nothing) Then CloseDBConnectionEx(TempConnectionObject)
        End Try
        Return resultTemp
    End Function

#End Region

End Class
End Namespace
