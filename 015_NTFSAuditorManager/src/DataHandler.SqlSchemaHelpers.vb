Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' The SQL Server side of the schema checks (CheckScheduleSQLDB, CheckSQLDBTables): table and
''' column lookups in INFORMATION_SCHEMA, database creation and the default tables of a module.
''' </summary>
Partial Public Class DataHandler

    ''' <summary>True when the database of the open ADODB connection holds the table.</summary>
    Private Function IsTableExist(ByVal objConnection As Object, ByVal strTableName As String) As Boolean
        Return SchemaCount(objConnection, "Select count(*) from INFORMATION_SCHEMA.TABLES where TABLE_NAME = ?", strTableName.Trim("["c, "]"c)) > 0
    End Function

    ''' <summary>True when any table of the database starts with the module's prefix.</summary>
    Private Function IsResourceTableExist(ByVal objConnection As Object, ByVal strTablePrefix As String) As Boolean
        Return SchemaCount(objConnection, "Select count(*) from INFORMATION_SCHEMA.TABLES where TABLE_NAME like ?", strTablePrefix.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]") & "%") > 0
    End Function

    ''' <summary>True when the named SQL Server database holds the table.</summary>
    Private Function IsTableExistInDB(ByVal strDbName As String, ByVal strTableName As String) As Boolean
        Dim objConnection As Object = Nothing
        Try
            If mGlob.OpenDBConnectionEx(objConnection, strDbName) Then Return IsTableExist(objConnection, strTableName)
        Finally
            mGlob.CloseDBConnectionEx(objConnection)
        End Try
        Return False
    End Function

    ''' <summary>True when the table has the column ([Name] or Name).</summary>
    Private Function CheckColumnExist(ByVal strDbName As String, ByVal strTableName As String, ByVal strColumnName As String) As Boolean
        Return ColumnMaxLength(strDbName, strTableName, strColumnName) IsNot Nothing
    End Function

    ''' <summary>True when the column exists and is not yet nvarchar(max), the width callers widen it to.</summary>
    Private Function IsColumnAlterRequired(ByVal strDbName As String, ByVal strTableName As String, ByVal strColumnName As String) As Boolean
        Dim objLength As Object = ColumnMaxLength(strDbName, strTableName, strColumnName)
        Return objLength IsNot Nothing AndAlso Not (TypeOf objLength Is Integer AndAlso CInt(objLength) = -1)
    End Function

    ''' <summary>Creates the SQL Server database; False when it cannot be made.</summary>
    Public Function CreateSQLDatabase(ByVal strDbName As String) As Boolean
        Dim objSqlConnection As New SqlConnection
        Try
            If Not mGlob.OpenSQLConnection(objSqlConnection, "Master") Then Return False
            Using objCommand As New SqlCommand("Create Database [" & strDbName.Replace("]", "]]") & "]", objSqlConnection)
                objCommand.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "CreateSQLDatabase")
            Return False
        Finally
            mGlob.CloseSQLConnection(objSqlConnection, False)
        End Try
    End Function

    ''' <summary>The error, status and comparison tables of a module in the SQL Server database.</summary>
    Public Sub MakeDefaultSQLTablesWithRes(ByRef ObjSqlConnection As Object, ByVal stDBName As String, ByVal strResourceName As String)
        Dim strPrefix As String = ADConnectionManager.GetSQLTablesName() & strResourceName
        Try
            ObjSqlConnection.Execute("Create Table [" & strPrefix & "tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , 128)
            ObjSqlConnection.Execute("Create Table [" & strPrefix & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , 128)
            ObjSqlConnection.Execute("Create Table [" & strPrefix & "tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , 128)
        Catch e As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultSQLTablesWithRes")
        End Try
    End Sub

    ''' <summary>The error, status and comparison tables of a scheduled task's time-stamped set; only missing ones are made.</summary>
    Public Sub MakeDefaultScheduleSQLTables(ByRef ObjSqlConnection As Object, ByVal strDBName As String, ByVal TimeStampName As String)
        Dim strPrefix As String = ADConnectionManager.GetSQLTablesName() & TimeStampName
        Try
            If Not IsTableExist(ObjSqlConnection, strPrefix & "tblError") Then
                ObjSqlConnection.Execute("Create Table [" & strPrefix & "tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
            End If
            If Not IsTableExist(ObjSqlConnection, strPrefix & "tblStatus") Then
                ObjSqlConnection.Execute("Create Table [" & strPrefix & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
            End If
            If Not IsTableExist(ObjSqlConnection, strPrefix & "tblComparison") Then
                ObjSqlConnection.Execute("Create Table [" & strPrefix & "tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , adExecuteNoRecords)
            End If
        Catch e As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultScheduleSQLTables")
        End Try
    End Sub

    ''' <summary>The table check on an existing scheduled-task database: its default tables.</summary>
    Private Sub CheckSQLTable_Exist(ByVal strDbName As String, ByVal AStr_Resource As String, ByVal strTimeStampedName As String)
        Dim objConnection As Object = Nothing
        Try
            If mGlob.OpenDBConnectionEx(objConnection, strDbName) Then MakeDefaultScheduleSQLTables(objConnection, strDbName, strTimeStampedName)
        Finally
            mGlob.CloseDBConnectionEx(objConnection)
        End Try
    End Sub

    ''' <summary>
    ''' The old-table handling of an existing module database (CheckNewTables does it for Access):
    ''' the saved reports of the old tblScheduleMast move into tblScheduledReports.
    ''' </summary>
    Private Sub ManageOldFunctionsTable(ByVal strDbName As String, ByVal AStr_Resource As String)
        Dim strResName As String = GetTableResName(AStr_Resource)
        Dim strPrefix As String = ADConnectionManager.GetSQLTablesName() & strResName
        If IsTableExistInDB(strDbName, strPrefix & "tblScheduleMast") AndAlso IsTableExistInDB(strDbName, strPrefix & "tblScheduledReports") Then
            MoveScheduledReportsToNewTableSQL(strDbName, "[" & strPrefix & "tblScheduleMast]", "[" & strPrefix & "tblScheduledReports]", strResName)
        End If
    End Sub

    ''' <summary>Widens [Host Name] of the saved filters and views to nvarchar(255), as the Access upgrade does.</summary>
    Public Sub AlterFilterTable(ByVal objConnection As Object, ByVal strResName As String)
        Dim strPrefix As String = ADConnectionManager.GetSQLTablesName() & strResName
        Try
            If IsTableExist(objConnection, strPrefix & "tblFilter") Then objConnection.Execute("ALTER TABLE [" & strPrefix & "tblFilter] ALTER COLUMN [Host Name] nvarchar(255)")
            If IsTableExist(objConnection, strPrefix & "tblCustomView") Then objConnection.Execute("ALTER TABLE [" & strPrefix & "tblCustomView] ALTER COLUMN [Host Name] nvarchar(255)")
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "AlterFilterTable")
        End Try
    End Sub

    Private Function SchemaCount(ByVal objConnection As Object, ByVal strQuery As String, ByVal ParamArray strValues() As String) As Integer
        Dim objCommand As Object
        Dim objRecords As Object = Nothing
        Try
            objCommand = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            objCommand.CommandText = strQuery
            For Each strValue As String In strValues
                objCommand.Parameters.Append(objCommand.CreateParameter("", 200, 1, 255, strValue))
            Next
            objRecords = objCommand.Execute()
            If Not objRecords.EOF Then Return CInt(objRecords.Fields(0).Value)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SchemaCount")
        Finally
            mGlob.CloseRecordset(objRecords, True)
        End Try
        Return 0
    End Function

    ''' <summary>CHARACTER_MAXIMUM_LENGTH of the column (-1 for max, DBNull for non-text); Nothing when there is no such column.</summary>
    Private Function ColumnMaxLength(ByVal strDbName As String, ByVal strTableName As String, ByVal strColumnName As String) As Object
        Dim objConnection As Object = Nothing
        Dim objCommand As Object
        Dim objRecords As Object = Nothing
        Try
            If Not mGlob.OpenDBConnectionEx(objConnection, strDbName) Then Return Nothing
            objCommand = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            objCommand.CommandText = "Select CHARACTER_MAXIMUM_LENGTH from INFORMATION_SCHEMA.COLUMNS where TABLE_NAME = ? and COLUMN_NAME = ?"
            objCommand.Parameters.Append(objCommand.CreateParameter("", 200, 1, 255, strTableName.Trim("["c, "]"c)))
            objCommand.Parameters.Append(objCommand.CreateParameter("", 200, 1, 255, strColumnName.Trim("["c, "]"c)))
            objRecords = objCommand.Execute()
            If Not objRecords.EOF Then Return objRecords.Fields(0).Value
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "ColumnMaxLength")
        Finally
            mGlob.CloseRecordset(objRecords, True)
            mGlob.CloseDBConnectionEx(objConnection)
        End Try
        Return Nothing
    End Function

End Class
