' Creates the error, status and comparison tables for scheduling on the given connection when they
' are missing. Each table name is prefixed with TimeStampName, so different prefixes give separate
' table sets.
Partial Public Class DataHandler
    ' #######################################
    ' #    Current MODULE_NAME = DataHandler.vb    #
    ' #######################################

    ' Make Default SQL Tables for Scheduling IF Not Exists
    Public Sub MakeDefaultScheduleSQLTables(ByRef ObjSqlConnection As Object, ByVal strDBName As String, ByVal TimeStampName As String)
        Try

            ' Each table is checked before it is created, so a repeated call leaves existing
            ' tables and their rows untouched.
            If Not F_TableExists(ObjSqlConnection, TimeStampName & "tblError") Then
                ' adExecuteNoRecords tells ADO that the statement returns no rowset.
                ObjSqlConnection.Execute("Create Table [" & TimeStampName & "tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
            End If

            If Not F_TableExists(ObjSqlConnection, TimeStampName & "tblStatus") Then
                ' ReportStatus holds at most two characters, and ReportDate is stored as text
                ' rather than as a date type.
                ObjSqlConnection.Execute("Create Table [" & TimeStampName & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
            End If

            If Not F_TableExists(ObjSqlConnection, TimeStampName & "tblComparison") Then
                ObjSqlConnection.Execute("Create Table [" & TimeStampName & "tblComparison] " & "" & "(Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , adExecuteNoRecords)
            End If

        Catch e As Exception
            ' The failure is logged and not rethrown. Any create after the failing one is skipped,
            ' and the caller is not told.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultScheduleSQLTables")
        End Try
    End Sub

End Class
