' Copies scheduled-report export settings (report name, export flag, path, format, file name and
' title) from the InfotblManagerScheduledReports table of one database into the same-named table
' of another. MoveExportInfoOfPermissionsForTaskSQL opens both connections and first clears the
' target. It clears either the whole table or only the task's rows. It then reads the source rows
' and writes each one back through ExecuteParameterizedCommand, which fills the ? markers of each
' statement with positional text parameters. Errors are logged and control then falls through to
' shared cleanup that closes the recordset and both connections.
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon


Namespace NtfsSecurityReports
Partial Module ReportHelpers
#Region "MoveExportInfoOfPermissionsForTask"

    ''' <summary>
    ''' When strWhichTable is "Temp", only the source rows for strTaskName are read and the whole
    ''' target table is emptied. Any other value reads every source row and deletes only the target
    ''' rows for strTaskName.
    ''' </summary>
    Private Sub MoveExportInfoOfPermissionsForTaskSQL(ByRef strWhichTable As String, ByRef MoveFrom_DBFILENAME As String, ByRef MoveTo_DBFILENAME As String, ByVal MoveTo_tableName As String, ByVal strWhichDB As String, Optional ByRef strTaskName As String = "")
        On Error GoTo ErrHandler
        Dim dataConn As Object
        Dim dataConn2 As Object
        Dim rst As Object
        dataConn = Nothing
        rst = Nothing
        dataConn2 = Nothing
        Dim blnOpenDatabase_1 As Boolean
        Dim blnOpenDatabase_2 As Boolean
        Dim blnOpenRecordset As Boolean
        Dim BackupPath As String = String.Empty
        Dim DBPath As String = String.Empty
        Dim TableName As String = String.Empty
        Dim strSQL As String = String.Empty
        blnOpenDatabase_1 = False
        blnOpenDatabase_2 = False
        blnOpenRecordset = False

        ' Both connections are opened before either result is checked, so the cleanup under
        ' ExitHandler may have to close one that opened while the other failed.
        blnOpenDatabase_1 = OpenDBConnectionEx(dataConn, MoveFrom_DBFILENAME)
        blnOpenDatabase_2 = OpenDBConnectionEx(dataConn2, MoveTo_DBFILENAME)

        If (blnOpenDatabase_1) Then
            If (blnOpenDatabase_2) Then
                Dim strInsertInto As String
                If strWhichTable = "Temp" Then
                    TableName = "[" & ADConnectionManager.GetSQLTablesName() & "InfotblManagerScheduledReports]"
                    BackupPath = TableName
                    strSQL = "Select * from " & TableName & " Where [TaskName] = ?"
                    ' The target is cleared before copying, so rows are replaced rather than
                    ' appended.
                    dataConn2.Execute("Delete from " & BackupPath, , adExecuteNoRecords)
                Else
                    TableName = "[" & ADConnectionManager.GetSQLTablesName() & "InfotblManagerScheduledReports]"
                    BackupPath = TableName

                    strSQL = "Select * from " & TableName
                    ExecuteParameterizedCommand(dataConn2, "Delete from " & BackupPath & " Where [TaskName] = ?", adExecuteNoRecords, strTaskName)
                End If

                If strWhichTable = "Temp" Then
                    ' -1 leaves ADO's execute options unspecified so a readable recordset comes
                    ' back, whereas adExecuteNoRecords elsewhere discards results.
                    rst = ExecuteParameterizedCommand(dataConn, strSQL, -1, strTaskName)
                    blnOpenRecordset = Not rst Is Nothing
                Else
                    blnOpenRecordset = mGlob.OpenRecordsetEx(dataConn, rst, strSQL)
                End If

                If (blnOpenRecordset) Then
                    Do While Not rst.EOF
                        ' With a task name, each copied row is stamped with it in [TaskName].
                        ' Without one, that column is left out of the insert.
                        If Not ISEmpty(strTaskName) Then

                            strInsertInto = "Insert into " & BackupPath & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[File Name],[Report Title]) values(?,?,?,?,?,?,?)"

                            ExecuteParameterizedCommand(dataConn2, strInsertInto, adExecuteNoRecords, strTaskName, rst("Report Name").value, rst("Export").value, rst("Export Path").value, rst("Export Format").value, rst("File Name").value, rst("Report Title").value)
                        Else
                            ExecuteParameterizedCommand(dataConn2, "Insert into " & BackupPath & "([Report Name],[Export],[Export Path],[Export Format],[File Name],[Report Title]) values(?,?,?,?,?,?)", adExecuteNoRecords, rst("Report Name").value, rst("Export").value, rst("Export Path").value, rst("Export Format").value, rst("File Name").value, rst("Report Title").value.ToString)

                        End If
                        rst.MoveNext()
                    Loop
                    Call CloseRecordsetEx(rst)
                End If
                Call CloseDBConnectionEx(dataConn)
            End If
            Call CloseDBConnectionEx(dataConn2)
        End If
ExitHandler:
        If Not rst Is Nothing Then Call CloseRecordsetEx(rst)
        If Not dataConn Is Nothing Then Call CloseDBConnectionEx(dataConn)
        If Not dataConn2 Is Nothing Then Call CloseDBConnectionEx(dataConn2)

        Exit Sub
ErrHandler:
        ' Records the error number and description, then Resume ExitHandler closes whatever is
        ' still open.
        Call mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveExportInfoOfPermissionsForTaskSQL")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Runs a text command (CommandType 1) on an ADO connection and returns what Execute yields,
    ''' which is a recordset for a select. Each value becomes an input parameter of type 202
    ''' (adVarWChar), in order, so the count and order must match the ? markers.
    ''' </summary>
    Private Function ExecuteParameterizedCommand(ByVal conn As Object, ByVal strCommandText As String, ByVal intOptions As Integer, ByVal ParamArray values() As Object) As Object
        Dim cmd As Object = CreateObject("ADODB.Command")
        cmd.ActiveConnection = conn
        cmd.CommandText = strCommandText
        cmd.CommandType = 1
        For Each value As Object In values
            Dim intSize As Integer = 1
            ' Size is the value's string length with a floor of 1. "Sales" gives 5, and Nothing or
            ' DBNull gives 1, with Nothing sent as DBNull.
            If Not (value Is Nothing OrElse IsDBNull(value)) Then intSize = Math.Max(1, CStr(value).Length)
            cmd.Parameters.Append(cmd.CreateParameter("", 202, 1, intSize, If(value Is Nothing, DBNull.Value, value)))
        Next
        Return cmd.Execute(, , intOptions)
    End Function
#End Region
End Module
End Namespace
