Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport

    ''' <summary>
    ''' The scheduler starts the program with the task name as its command line; the window loads
    ''' the task, runs it when it activates and closing it ends the program.
    ''' </summary>
    <STAThread>
    Public Shared Sub Main()
        Application.Run(My.Forms.frmManagerExport)
    End Sub

    ''' <summary>The categories PermissionAnalyser.GetReportCategoryIDForReport returns.</summary>
    Private Enum ReportCategory As Short
        PERMISSIONS_UNKNOWN = 0
        PERMISSIONS_GRANT = 1
        PERMISSIONS_REVOKE = 2
    End Enum

    ''' <summary>A task name was passed on the command line.</summary>
    Private Function TaskExists() As Boolean
        Return Not String.IsNullOrEmpty(Trim(strTaskName))
    End Function

    ''' <summary>True when the query returns a row in the task database (Access file or SQL Server).</summary>
    Private Function OpenRecordBase(ByVal strQuery As String, ByVal strDatabase As String) As Boolean
        Dim objCn As Object = Nothing
        Dim objRs As Object = Nothing
        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objCn = CreateObject("ADODB.Connection")
                If Not OpenConnection(objCn, strDatabase) Then Return False
                objRs = CreateObject("ADODB.Recordset")
                If Not OpenRecordSet(objRs, strQuery, objCn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly) Then Return False
            ElseIf Not (OpenDBConnectionEx(objCn, strDatabase) AndAlso OpenRecordsetEx(objCn, objRs, strQuery)) Then
                Return False
            End If
            Return Not objRs.EOF
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, ex.Message, "Schedule", "OpenRecordBase", strQuery)
            Return False
        Finally
            CloseRecordset(objRs)
            CloseConnection(objCn)
        End Try
    End Function

    ''' <summary>
    ''' Writes the permission change report (tblViewReport, one row per grant or revoke run that
    ''' AddGrantScheduleReport/AddRevokeScheduleReport add) to "task name.CSV" in the export folder:
    ''' this run's rows, those of its kind ("<Grant permissions>", "<Revoke permissions>") dated
    ''' from its start on. The store keeps every run's rows for the main program's change history.
    ''' </summary>
    Private Sub CreateReportFromSQLtoExcel(ByVal strExportPath As String, ByVal strRunKind As String, ByVal dtRunStart As Date)
        Dim objCn As Object = Nothing
        Dim objCmd As Object
        Dim objRs As Object = Nothing
        Dim dtReport As New DataTable("ViewReport")
        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objCn = CreateObject("ADODB.Connection")
                If Not OpenConnection(objCn, objDH.DbName("ViewReport")) Then Exit Sub
                objCmd = CreateObject("ADODB.Command")
                objCmd.CommandText = "SELECT * FROM [tblViewReport] WHERE [TaskName] = ? AND [Date] >= ?"
            Else
                If Not OpenDBConnectionEx(objCn, objDH.SingleSQLDbName("ViewReport")) Then Exit Sub
                objCmd = CreateObject("ADODB.Command")
                objCmd.CommandText = "SELECT * FROM [ViewReporttblViewReport] WHERE [TaskName] = ? AND [Date] >= ?"
            End If
            ' 202 is adVarWChar, 7 adDate and 1 adParamInput.
            objCmd.Parameters.Append(objCmd.CreateParameter("TaskName", 202, 1, 255, strRunKind))
            objCmd.Parameters.Append(objCmd.CreateParameter("Date", 7, 1, 0, dtRunStart))
            objCmd.ActiveConnection = objCn
            objRs = objCmd.Execute()
            For intField As Integer = 0 To objRs.Fields.Count - 1
                dtReport.Columns.Add(objRs.Fields(intField).Name)
            Next
            Do While Not objRs.EOF
                Dim drReport As DataRow = dtReport.NewRow()
                For intField As Integer = 0 To objRs.Fields.Count - 1
                    drReport(intField) = Nvl(objRs.Fields(intField).Value, "")
                Next
                dtReport.Rows.Add(drReport)
                objRs.MoveNext()
            Loop
            ExportasCSVUsingdatatable(strTaskName, strExportPath, dtReport)
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, ex.Message, "Schedule", "CreateReportFromSQLtoExcel", strTaskName)
        Finally
            CloseRecordset(objRs)
            CloseConnection(objCn)
        End Try
    End Sub

End Class
End Namespace
