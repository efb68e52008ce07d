' Maps resource keys to per-machine SQL database names, and creates, seeds and probes tables
' through late-bound ADO and ADOX COM objects. SQLDbName turns "." into the current resource held
' in GStr_Resource and appends "-" plus the computer name to any name it finds.
' MakeDefaultSQLTables creates the error, status and comparison tables, and AddDeFaultSQLData
' fills tblPrimaryKeyList only while that table has no rows. DBTableExists and SQLFieldExists open
' and close their own connection through OpenDBConnectionEx, while AddDeFaultSQLData,
' MakeDefaultSQLTables and FieldExists work on a connection the caller has already opened.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports System.Object
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class DataHandler
    ''' <summary>
    ''' Resolves a resource key to its database name, e.g. "Reports" on a machine named SRV1 gives
    ''' "NTFSAUDITORBR-SRV1". Keys with no database, including unknown ones, give an empty string,
    ''' so callers can test for empty.
    ''' </summary>
    Public Function SQLDbName(ByVal AStr_Resource As String) As String
        ' "." stands for the current resource, so it is replaced before matching.
        If "." = AStr_Resource Then
            AStr_Resource = GStr_Resource
        End If
        Select Case AStr_Resource

            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                SQLDbName = "NTFSAUDITORInfo"
            Case "DomainList", "ServerList"
                SQLDbName = "NTFSAUDITORMainDB"
            Case "Domains"
                SQLDbName = "NTFSAUDITORDom"
            Case "Resources", "Shares and Resources"
                SQLDbName = "NTFSAUDITORResource"
            Case "Reports"
                SQLDbName = "NTFSAUDITORBR"
            Case "TempScheduleInfo"
                SQLDbName = "NTFSSecurityAuditortmpSchduleInfo"
            Case "Enumerator"
                SQLDbName = "NTFSAUDITOREnumeration"
            Case "EvalSettings"
                SQLDbName = "NTFSAUDITOREval"
            Case "Archive"
                SQLDbName = "NTFSAUDITORArchive"
            Case "Power Search"
                SQLDbName = ""
            Case "Manager Power Search"
                SQLDbName = ""
            Case "Permission Manager"
                SQLDbName = ""
            Case "ViewReport.dat"
                SQLDbName = ""
            Case Else
                SQLDbName = ""
        End Select
        ' The machine suffix is added only when a name matched, so unmapped keys stay empty
        ' instead of becoming "-" plus the computer name.
        If Not String.IsNullOrEmpty(SQLDbName) Then SQLDbName = SQLDbName & "-" & My.Computer.Name
    End Function
    ''' <summary>
    ''' RSObj must be an open ADO connection: it is the source of the recordset and runs the
    ''' inserts. Because rows are written only into an empty table, calling this again does not
    ''' duplicate them.
    ''' </summary>
    Private Sub AddDeFaultSQLData(ByRef RSObj As Object)
        Dim myRS As Object
        Dim stSQL As String
        myRS = CreateObject("ADODB.Recordset")
        ' The recordset is opened before the Try block, so if this Open fails the exception
        ' propagates and the Finally block does not run.
        myRS.Open("Select * from tblPrimaryKeyList", RSObj, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
        Try
        ' EOF and BOF both being true is the ADO test for a recordset with no rows.
        If myRS.EOF And myRS.bof Then
            ' Each row gives a report or view key, a category, then ten column-name slots padded
            ' with empty strings, twelve values in all. With no column list, the values must match
            ' the table's column order.
            RSObj.execute("insert into tblPrimaryKeyList values ('Domains-Shares','Standard','Host Name','Share Name','Path','User Name','Security','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Shares','Server','Share Name','Path','','','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Current Sessions','Server','Client','User','','','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Open Files','Server','Share Name','Folder/File Path','Folder/File Name','','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Others','Server','Resource Name','','','','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Printers','Server','Printer Name','Share Name','','','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on folders','Built-in','Folderpath','b','c','d','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of permissions for folders','Built-in','Folderpath','','','','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of all permissions for folders (Inherited & Explicit)','Built-in','Folderpath','b','c','d','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on files','Built-in','Folder/File Path','b','c','d','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of permissions for files','Built-in','Folder/File Path','','','','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on files','Built-in','Folder/File Path','','','','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of Shares','Built-in','Domain/Server','Share Name','','','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of Shares with permissions','Built-in','Domain/Server','Share Name','','','','','','','','')", , adExecuteNoRecords)
            RSObj.execute("insert into tblPrimaryKeyList values ('List of printers','Built-in','Domain/Server','Printer Name','c','d','','','','','','')", , adExecuteNoRecords)
        End If
        Finally
        ' Runs even when an insert throws, so the recordset is closed before the exception leaves
        ' this method.
        myRS.close()
        myRS = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' All three creates share one Try, so the first one that fails, for example on a table that
    ''' already exists, skips the ones after it.
    ''' </summary>
    Public Sub MakeDefaultSQLTables(ByRef ObjSqlConnection As Object, ByVal stDBName As String)
        Try
            ObjSqlConnection.Execute("Create Table [tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
            ObjSqlConnection.Execute("Create Table [tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
            ObjSqlConnection.Execute("Create Table [tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , adExecuteNoRecords)
        Catch ex As Exception
            ' Err is filled from the caught exception. The error is only logged and not rethrown,
            ' so callers cannot tell that creation failed.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultSQLTables")
        End Try
    End Sub
    ''' <summary>
    ''' Returns False for an empty database name or a failed connection. Otherwise it lists the
    ''' catalog's tables, counting only entries whose Type is "TABLE", and compares each name with
    ''' stTblName.
    ''' </summary>
    Private Function DBTableExists(ByVal stDBName As String, ByRef stTblName As String) As Boolean
        Dim rs As Object
        Dim ObjSqlConnection As Object = Nothing
        Dim Cat As Object
        Dim Tbl As Object
        DBTableExists = False
        If (Len(stDBName) = 0) Then
            Exit Function
        End If
        Cat = CreateObject("ADOX.Catalog")
        Tbl = CreateObject("ADOX.Table")
        If OpenDBConnectionEx(ObjSqlConnection, stDBName) = False Then
            Exit Function
        End If
        Cat.ActiveConnection = ObjSqlConnection
        ' The loop does not stop at a match, so every table is visited before the connection is
        ' closed.
        For Each Tbl In Cat.Tables
            If (Tbl.Type = "TABLE") Then
                If Tbl.Name = stTblName Then
                    DBTableExists = True
                End If
            End If
        Next
        Cat = Nothing
        Tbl = Nothing
        ObjSqlConnection.Close()
        ObjSqlConnection = Nothing
    End Function
    ''' <summary>
    ''' Counts rows in sys.objects with the given name, so it finds any schema object of that name
    ''' in the connection's current database, not a column in a particular table.
    ''' </summary>
    Private Function FieldExists(ByVal RSObj As Object, ByRef stFieldName As String) As Boolean
        Dim RsObj1 As Object = Nothing
        Dim stSQL As String
        Dim bValue As Boolean = False
        RsObj1 = CreateObject("ADODB.Recordset")
        stSQL = "Select count(*) as FldCount from sys.objects where name = " & Quotes(stFieldName)
        RsObj1 = RSObj.Execute(stSQL)
        ' A nonzero State means the query returned an open recordset. Otherwise the result stays
        ' False.
        If RsObj1.state Then
            If RsObj1("FldCount").Value = 0 Then
                bValue = False
            ElseIf RsObj1("FldCount").Value > 0 Then
                bValue = True
            End If
        End If
        If RsObj1.state Then RsObj1.Close()
        FieldExists = bValue
    End Function
    ''' <summary>
    ''' Checks for the column by selecting it from the table. The result starts True and becomes
    ''' False only when the connection fails or the error handler sees the one error code it tests
    ''' for.
    ''' </summary>
    Private Function SQLFieldExists(ByVal stDBName As String, ByRef stTblName As String, ByRef stFldName As String) As Boolean
        On Error GoTo ExitFunction
        Dim ObjSqlConnection As Object = Nothing
        Dim ObjRecordSet As Object = Nothing
        SQLFieldExists = True
        If OpenDBConnectionEx(ObjSqlConnection, stDBName) Then
            ' stFldName and stTblName are joined into the SQL text exactly as given, so they must
            ' already be valid identifiers.
            OpenRecordsetEx(ObjSqlConnection, ObjRecordSet, "Select " & stFldName & " from " & stTblName)
        Else
            SQLFieldExists = False
        End If
        ' A nonzero State means the object is still open, so only open objects are closed before
        ' the normal exit.
        If Not ObjRecordSet Is Nothing AndAlso ObjRecordSet.State <> 0 Then ObjRecordSet.Close()
        If Not ObjSqlConnection Is Nothing AndAlso ObjSqlConnection.State <> 0 Then ObjSqlConnection.Close()
        ObjSqlConnection = Nothing
        ObjRecordSet = Nothing
        Exit Function
ExitFunction:
        ' Only this error code turns the result False. Any other error leaves it True.
        If Err.Number = -2147217904 Then SQLFieldExists = False
        ' The error path repeats the cleanup because the jump skips the normal close calls above.
        If Not ObjRecordSet Is Nothing Then
            If ObjRecordSet.State <> 0 Then ObjRecordSet.Close()
            ObjRecordSet = Nothing
        End If
        If Not ObjSqlConnection Is Nothing Then
            If ObjSqlConnection.State <> 0 Then ObjSqlConnection.Close()
            ObjSqlConnection = Nothing
        End If
    End Function
End Class
