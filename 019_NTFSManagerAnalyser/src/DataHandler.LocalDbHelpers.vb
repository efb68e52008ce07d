Imports NTFSSecurityManagementSuiteCommon

Partial Public Class DataHandler

    ''' <summary>
    ''' Creates an empty local database file (the change auditor's CreateMDB). False when it cannot
    ''' be created, an existing file included.
    ''' </summary>
    Private Function CreateMDB(ByVal AStr_Path As String) As Boolean
        Return New NTFSChangeAuditorAnalyser.DataHandler().CreateMDB(AStr_Path)
    End Function

    ''' <summary>
    ''' The text in double quotes, with any double quote inside doubled, as a CSV field.
    ''' </summary>
    Private Function DoubleQuotes(ByVal Data As Object) As String
        Return Chr(34) & Replace(CStr(Data), Chr(34), Chr(34) & Chr(34)) & Chr(34)
    End Function

    ''' <summary>
    ''' True when the column can be selected from the table in the local database file. The table
    ''' name may come with or without brackets.
    ''' </summary>
    Private Function CheckFieldExists(ByVal strDbPath As String, ByVal strTable As String, ByVal strField As String) As Boolean
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        CheckFieldExists = False
        Try
            If Not strTable.StartsWith("[") Then strTable = "[" & strTable & "]"
            objConn = CreateObject("ADODB.Connection")
            If mGlob.OpenConnection(objConn, strDbPath) Then
                CheckFieldExists = mGlob.OpenRecordSet(objRs, "Select " & strField & " from " & strTable & " where 1=2", objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            End If
        Catch ex As Exception
            CheckFieldExists = False
        Finally
            If objRs IsNot Nothing Then mGlob.CloseRecordset(objRs)
            If objConn IsNot Nothing Then mGlob.CloseConnection(objConn)
        End Try
    End Function

    ''' <summary>
    ''' Creates the archive list and history tables the open file lacks; tables already there keep
    ''' their layout.
    ''' </summary>
    Private Sub CheckArchiveTable(ByRef objConn As Object)
        On Error Resume Next
        objConn.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , adExecuteNoRecords)
        objConn.execute("Create table [tblArchiveHistory] ([ArchiveName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255))", , adExecuteNoRecords)
    End Sub

    ''' <summary>
    ''' The step after the old-table moves of the SQL Server upgrade (the auditor's UpgradeCriteriaTable
    ''' on the Access side): makes sure the prefixed criteria tables the relabelling after it updates
    ''' are in the database.
    ''' </summary>
    Private Sub AddDateTimeColumns(ByVal strDBName As String, ByVal strPrefix As String)
        Dim objConn As Object = Nothing
        Try
            If Not mGlob.OpenDBConnectionEx(objConn, strDBName) Then Exit Sub
            If Not FieldExists(objConn, strPrefix & "tblCriteria1") Then objConn.Execute("Create table [" & strPrefix & "tblCriteria1] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria1] nvarchar (255))", , 128)
            If Not FieldExists(objConn, strPrefix & "tblCriteria2") Then objConn.Execute("Create table [" & strPrefix & "tblCriteria2] (TaskName nvarchar(255), ReportID nvarchar(50), [Criteria2] nvarchar (255))", , 128)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "AddDateTimeColumns")
        Finally
            mGlob.CloseDBConnectionEx(objConn)
        End Try
    End Sub

End Class
