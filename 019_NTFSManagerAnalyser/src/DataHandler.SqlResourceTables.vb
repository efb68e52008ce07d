' Maps resource-type names to table-name prefixes and SQL database names, creates the per-resource
' error, status and comparison tables, seeds default settings rows, and checks whether a
' resource's tables already exist. Each function that takes a resource name turns "." into the
' current resource GStr_Resource first. The table functions take a resource prefix that is placed
' in front of every table name inside the square brackets. Failures in table creation and the
' existence check are written to the log instead of being raised.
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class DataHandler
    '---------------------------------------------   Public Constants ----------------------------------------------
    '---------------------------------------------   Public Constants ----------------------------------------------

#Region "   SQL Related"

#Region "   Public Functions"
    ' this function returns the resource table name prefix for a particular Resource Type
    Public Function GetTableResName(ByVal AStr_Resource As String) As String

        ' A "." stands for the current resource, so callers can ask about it without knowing its
        ' name.
        If (AStr_Resource = ".") Then
            AStr_Resource = GStr_Resource
        End If
        ' Several resource names share a prefix: "Filter", "Schedule" and "TempScheduleInfo" all
        ' give "Info", and "Shares and Resources" gives "Resource", the same as "Resources".
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                GetTableResName = "Info"
            Case "DomainList", "ServerList"
                GetTableResName = "MainDB"
            Case "Domains"
                GetTableResName = "Dom"
            Case "Resources", "Shares and Resources"
                GetTableResName = "Resource"
            Case "Reports"
                GetTableResName = "BR"
            Case "TempScheduleInfo"
                GetTableResName = "Info"
            Case "Enumerator"
                GetTableResName = "Enumeration"
            Case "EvalSettings"
                GetTableResName = "Eval"
            Case "Archive"
                GetTableResName = "Archive"
            Case "Power Search"
                GetTableResName = "PowerSearch"
            Case "Manager Power Search"
                GetTableResName = "ManagerPowerSearch"
            Case "Permission Manager"
                GetTableResName = "PermissionManager"
            Case "ViewReport.dat"
                GetTableResName = "ViewReport"

            ' Any unmatched name, including case differences such as "filter", returns an empty
            ' prefix rather than raising an error.
            Case Else
                GetTableResName = ""
        End Select
    End Function

    ' this function makes the initial tables in the SQL database
    Public Sub MakeDefaultSQLTablesWithRes(ByRef ObjSqlConnection As Object, ByVal stDBName As String, ByVal strResourceName As String)
        ' Each create has its own Try. If one fails, for example because tblError already
        ' exists, the error is logged and the later tables are still created.
        Try
            ' the error table
            ObjSqlConnection.Execute("Create Table [" & strResourceName & "tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , 128)
        Catch e As Exception
            ' The log entry is built from the VB Err object; the exception variable itself is not
            ' used.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultSQLTablesWithRes")
        End Try
        Try
            ' the status table
            ObjSqlConnection.Execute("Create Table [" & strResourceName & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , 128)
        Catch e As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultSQLTablesWithRes")
        End Try
        Try
            'The Comparison Table.
            ObjSqlConnection.Execute("Create Table [" & strResourceName & "tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , 128)
        Catch e As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultSQLTablesWithRes")
        End Try
    End Sub
    ' this function fills the default settings tables
    Private Sub MakeDefaultCustomProperty(ByRef ObjConnection As Object, ByVal strResourceName As String)
        Dim rOption As Object = Nothing
        ' With an Access back end the recordset is opened directly as forward-only with optimistic
        ' locking. Other back ends pass the variable to mGlob.OpenRecordsetEx so that it can open
        ' the query into it.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Create option recordset
            rOption = CreateObject("ADODB.Recordset")
            rOption.Open("Select * from [" & strResourceName & "tblTipSetting]", ObjConnection, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            mGlob.OpenRecordsetEx(ObjConnection, rOption, "Select * from [" & strResourceName & "tblTipSetting]")
        End If
        ' EOF and BOF are both true only when the query returned no rows, so the single 'Y' row is
        ' inserted only into an empty tip-settings table.
        If rOption.EOF And rOption.bof Then
            ObjConnection.execute("insert into [" & strResourceName & "tblTipSetting] values ('Y')", , 128)
        End If
        rOption.Close()

        ' The same recordset object is reopened on the second table after being closed.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            rOption.Open("Select * from [" & strResourceName & "tblCustomPropertySettings]", ObjConnection, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            mGlob.OpenRecordsetEx(ObjConnection, rOption, "Select * from [" & strResourceName & "tblCustomPropertySettings]")
        End If
        ' All five checks test the same recordset, which is not requeried after the inserts. An
        ' empty table therefore receives all five default rows, and a table with any row receives
        ' none.
        If rOption.EOF And rOption.bof Then
            ObjConnection.execute("insert into [" & strResourceName & "tblCustomPropertySettings] values ('ShowActionPane','Y')", , 128)
        End If

        If rOption.EOF And rOption.bof Then
            ObjConnection.execute("insert into [" & strResourceName & "tblCustomPropertySettings] values ('AutoHideMode','Y')", , 128)
        End If

        If rOption.EOF And rOption.bof Then
            ObjConnection.execute("insert into [" & strResourceName & "tblCustomPropertySettings] values ('ActionPaneAlertMSG','Y')", , 128)
        End If

        If rOption.EOF And rOption.bof Then
            ObjConnection.execute("insert into [" & strResourceName & "tblCustomPropertySettings] values ('ShowConfigPane','Y')", , 128)
        End If

        If rOption.EOF And rOption.bof Then
            ObjConnection.execute("insert into [" & strResourceName & "tblCustomPropertySettings] values ('Startup','Y')", , 128)
        End If
        ' The recordset is closed and released only after all five checks, because each check
        ' reads its EOF and BOF state.
        rOption.Close()
        rOption = Nothing
    End Sub
    ' this function returns the SQL Database name - created for the resource
    Public Function SingleSQLDbName(ByVal AStr_Resource As String) As String
        ' The result starts empty, so resources not listed below, such as "Archive" or
        ' "ViewReport.dat", return an empty name.
        SingleSQLDbName = String.Empty
        If (AStr_Resource = ".") Then
            AStr_Resource = GStr_Resource
        End If

        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule",
                 "DomainList", "ServerList", "Domains", "TempScheduleInfo",
                 "Resources", "Shares and Resources", "Reports", "Enumerator", "EvalSettings",
                 "Power Search", "Manager Power Search", "Permission Manager"
                SingleSQLDbName = "PelveraNTFSSecurityManagementSuite"
        End Select

        ' In multiple-database mode the machine name is appended. For example, on a computer named
        ' PC1 the result ends in "-PC1". Empty results are never given a suffix.
        If Not String.IsNullOrEmpty(SingleSQLDbName) AndAlso ADConnectionManager.SQLDatabaseCreation = NTFSSecurityManagementSuiteCommon.mGlob.SQLDatabaseCreation.MultipleDB Then
            SingleSQLDbName = SingleSQLDbName & "-" & My.Computer.Name
        End If
    End Function
    ''' <summary>
    ''' Reports whether any object in the SQL Server database has a name that starts with the given
    ''' text, using sys.objects.
    ''' </summary>
    Private Function ResourceTableExistsSQL(ByVal AObj_Resource As Object, ByRef AStr_TableName As String) As Boolean
        Dim RSchk As Object = Nothing
        Dim StrSQL As String
        Try
            ResourceTableExistsSQL = False

            ' checks if the resource tables exist in the SQL Database
            RSchk = CreateObject("ADODB.Recordset")

            ' The trailing % makes this a prefix match. A prefix such as "Resource" counts an
            ' object such as "ResourcetblError".
            StrSQL = "Select count(*) as FldCount from sys.objects where name like " & Quotes(AStr_TableName & "%")
            RSchk = AObj_Resource.Execute(StrSQL)
            ' The count is read only when the returned recordset is open, meaning its state is
            ' nonzero.
            If RSchk.state Then
                ' A count of 0 gives False and any positive count gives True.
                If RSchk("FldCount").Value = 0 Then
                    ResourceTableExistsSQL = False
                ElseIf RSchk("FldCount").Value > 0 Then
                    ResourceTableExistsSQL = True
                End If
                RSchk.Close()
            End If
        Catch e As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ResourceTableExistsSQL")
        End Try
        ' If Execute or the read fails after the initial assignment, the logged exception leaves
        ' the result at False.
        Return ResourceTableExistsSQL
    End Function
#End Region

#End Region

End Class
