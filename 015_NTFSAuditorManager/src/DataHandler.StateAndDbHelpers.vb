Option Strict Off
Option Explicit On
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' The members the auditor's own DataHandler fragments, Reports, Domain and Resource use: the
''' current host/domain/module, the task table prefixes and the auditor's database file names.
''' The manager's DataHandler (NTFSManagerAnalyser) holds the same set for its own files.
''' </summary>
Partial Public Class DataHandler

    Public GStrDomain As String
    Public GStrHost As String
    Public GStr_Interactive As String
    Public GGrid As Object
    Public GstrCustomDomainName As String
    Public Gstr_TableTaskName As String
    Public Gstr_TableTimeStamp As String
    Public Gstr_SelectedAccount As List(Of String)

    ' The data folder and the current module are one per program, as in the manager's DataHandler.
    Private Shared mStrPath As String
    Private Shared mStrResource As String

    Public Property GStr_Host() As String
        Get
            GStr_Host = GStrHost
        End Get
        Set(ByVal Value As String)
            GStrHost = Value
        End Set
    End Property

    Public Property GStr_Domain() As String
        Get
            GStr_Domain = GStrDomain
        End Get
        Set(ByVal Value As String)
            GStrDomain = Value
        End Set
    End Property

    ''' <summary>The data folder, with a trailing backslash; CurrentPath's folder until set.</summary>
    Public Property GStr_Path() As String
        Get
            If Len(mStrPath) = 0 Then Return mGlob.CurrentPath("", True)
            GStr_Path = mStrPath
        End Get
        Set(ByVal Value As String)
            mStrPath = Value
        End Set
    End Property

    Public Property GStr_Resource() As String
        Get
            GStr_Resource = mStrResource
        End Get
        Set(ByVal Value As String)
            mStrResource = Value
        End Set
    End Property

    ''' <summary>The auditor's Access file of a module ("." is the current module).</summary>
    Public Function DbName(Optional ByVal AStr_Resource As String = ".") As String
        If AStr_Resource = "." Then AStr_Resource = GStr_Resource
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                Return GStr_Path & DB_NAME_SETTINGS_DATABASE
            Case "DomainList", "ServerList"
                Return GStr_Path & DB_NAME_ENUMERATION_DATABASE
            Case "Domains"
                Return GStr_Path & "NTFSSADom.ark"
            Case "Resources", "Shares and Resources"
                Return GStr_Path & "NTFSSAResource.ark"
            Case "Reports"
                Return GStr_Path & DB_NAME_BUILTIN_REPORTS
            Case "Vulnerabilities"
                Return GStr_Path & "NTFSSASV.ark"
            Case "Comparison"
                Return GStr_Path & "NTFSSACR.ark"
            Case "TempScheduleInfo"
                Return GStr_Path & DB_NAME_TEMP_SCHEDULE_DATABASE
            Case "Enumerator"
                Return GStr_Path & "Enumeration.ark"
            Case "EvalSettings"
                Return mGlob.CurrentPathNew(DB_NAME_EVAL_SETTINGS_DATABASE, True)
            Case "Archive"
                Return GStr_Path & "Archive.src"
            Case "Power Search"
                Return GStr_Path & POWER_SEARCH_DB
            Case "Manager Power Search"
                Return GStr_Path & MANAGER_POWER_SEARCH_DB
            Case "Permission Manager"
                Return GStr_Path & PERMISSION_MANAGER_DB
            Case "ViewReport"
                Return GStr_Path & View_Report_DB
            Case "SavedShareProfile"
                Return GStr_Path & ScanShareProfile_DB
            Case "SavedUserProfile"
                Return GStr_Path & ScanUserProfile_DB
            Case "SavedProfiles"
                Return GStr_Path & ScanComputerProfile_DB
            Case "Hosts"
                Return GStr_Path & mGlob.ENTERPRISE_PROFILE_HOSTS_DB_NAME
            Case "SharePermissionManager"
                Return GStr_Path & SHAREPERMISSION_DB
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>The numbered copy of a module's file that CheckDbWithCount builds (NTFSSABR1.ark …).</summary>
    Private Function DbNameWithCount(ByVal AStr_Resource As String, ByVal Count As Integer) As String
        Dim strFile As String = DbName(AStr_Resource)
        If Count <= 0 OrElse Len(strFile) = 0 Then Return strFile
        Return System.IO.Path.ChangeExtension(strFile, Nothing) & Count & System.IO.Path.GetExtension(strFile)
    End Function

    ''' <summary>The SQL Server database holding every module's tables.</summary>
    Public Function SingleSQLDbName(Optional ByVal AStr_Resource As String = ".") As String
        SingleSQLDbName = String.Empty
        If AStr_Resource = "." Then AStr_Resource = GStr_Resource
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule",
                 "DomainList", "ServerList", "Domains", "TempScheduleInfo",
                 "Resources", "Shares and Resources", "Reports", "Vulnerabilities", "Comparison", "Enumerator", "EvalSettings",
                 "Power Search", "Manager Power Search", "Permission Manager"
                SingleSQLDbName = ADConnectionManager.GetSQLDBName()
        End Select
    End Function

    ''' <summary>The table-name prefix of a module in the single SQL Server database.</summary>
    Public Function GetTableResName(ByVal AStr_Resource As String) As String
        If AStr_Resource = "." Then AStr_Resource = GStr_Resource
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "TempScheduleInfo"
                GetTableResName = INFO_DB
            Case "DomainList", "ServerList"
                GetTableResName = MAIN_DB
            Case "Domains"
                GetTableResName = "Dom"
            Case "Resources", "Shares and Resources"
                GetTableResName = RES_DB
            Case "Reports"
                GetTableResName = BR_DB
            Case "Vulnerabilities"
                GetTableResName = SV_DB
            Case "Comparison"
                GetTableResName = CR_DB
            Case "Enumerator"
                GetTableResName = ENUMERATOR_DB
            Case "EvalSettings"
                GetTableResName = EVAL_DB
            Case "Archive"
                GetTableResName = "Archive"
            Case "Power Search"
                GetTableResName = POWER_DB
            Case "Manager Power Search"
                GetTableResName = MANAGER_POWER_DB
            Case "Permission Manager"
                GetTableResName = PERMISSION_DB
            Case "ViewReport"
                GetTableResName = ViewReport_DB
            Case Else
                GetTableResName = ""
        End Select
    End Function

    ''' <summary>The collection (tblStatus Src) a tab belongs to: the text after the module name.</summary>
    Public Function CollectionKey() As String
        Select Case GStr_Tab
            Case "Users-General", "Users-Status", "Users-Logon"
                CollectionKey = "General"
            Case "Users-User-Groups", "Users-Group-Members"
                CollectionKey = "Groups"
            Case "Resources-Shares", "Resources-Disks", "Resources-Others"
                CollectionKey = "Resources"
            Case Else
                CollectionKey = Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
        End Select
    End Function

    ''' <summary>Creates an empty Access file; False when it exists already or cannot be made.</summary>
    Private Function CreateMDB(ByVal AStr_Path As String) As Boolean
        On Error GoTo ErrorMessage
        Dim lCatalog As Object
        CreateMDB = True
        lCatalog = CreateObject("ADOX.Catalog")
        lCatalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_Path)
        lCatalog = Nothing
        Exit Function
ErrorMessage:
        CreateMDB = False
    End Function

    ''' <summary>The tables every module file carries: errors, status and comparison.</summary>
    Public Sub MakeDefaultTables(ByRef AObj_Cn As Object)
        AObj_Cn.execute("Create Table [tblError] (Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , adExecuteNoRecords)
        AObj_Cn.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2),[ReportDate] Text(100))", , adExecuteNoRecords)
        AObj_Cn.execute("Create Table [tblComparison] (Category Text(255), Property Text(255), Value1 Memo, Value2 Memo, Value3 Memo, Value4 Memo, Value5 Memo, Value6 Memo, Sno Integer)", , adExecuteNoRecords)
    End Sub

    ''' <summary>True when the Access file holds the table.</summary>
    Private Function TableExists(ByVal Astr_DbPath As String, ByVal Astr_DbTable As String) As Boolean
        Dim lConnection As Object = Nothing
        Dim lCatalog As Object
        TableExists = False
        If Len(Astr_DbPath) = 0 Then Exit Function
        Try
            If Not mGlob.OpenConnection(lConnection, Astr_DbPath) Then Exit Function
            lCatalog = CreateObject("ADOX.Catalog")
            lCatalog.ActiveConnection = lConnection
            For Each lTable As Object In lCatalog.Tables
                If lTable.Type = "TABLE" AndAlso String.Equals(lTable.Name, Astr_DbTable, StringComparison.OrdinalIgnoreCase) Then
                    TableExists = True
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "TableExists")
        Finally
            mGlob.CloseConnection(lConnection)
        End Try
    End Function

    ''' <summary>True when the table of the Access file has the column ([Name] or Name).</summary>
    Private Function FieldExists(ByVal Astr_DbPath As String, ByVal Astr_Table As String, ByVal Astr_Field As String) As Boolean
        Dim lConnection As Object = Nothing
        Dim lRecords As Object = Nothing
        Dim strField As String = Astr_Field.Trim("["c, "]"c)
        FieldExists = False
        Try
            If Not mGlob.OpenConnection(lConnection, Astr_DbPath) Then Exit Function
            If mGlob.OpenRecordSet(lRecords, "Select * from " & Astr_Table & " where 1=0", lConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient) Then
                For Each lField As Object In lRecords.Fields
                    If String.Equals(lField.Name, strField, StringComparison.OrdinalIgnoreCase) Then FieldExists = True
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "FieldExists")
        Finally
            mGlob.CloseRecordset(lRecords, True)
            mGlob.CloseConnection(lConnection)
        End Try
    End Function

    ''' <summary>
    ''' Makes sure the module file has tblPrimaryKeyList (Report Name, Report Category, Key1-Key7)
    ''' and that it is filled.
    ''' </summary>
    Private Sub CheckPrimaryKeyTable(ByRef AObj_Cn As Object)
        Try
            AObj_Cn.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255))", , 128)
        Catch ex As Exception
            ' The table is there already.
        End Try
        FillPrimaryKeyList(AObj_Cn)
    End Sub

    ''' <summary>
    ''' Fills an empty tblPrimaryKeyList of the open module file from the archive's report list
    ''' (Archive.src, seeded by UpdateNewPrimaryKeys), taking as many key columns as it has.
    ''' </summary>
    Private Sub FillPrimaryKeyList(ByRef AObj_Cn As Object)
        Dim lArchive As Object = Nothing
        Dim lSource As Object = Nothing
        Dim lTarget As Object = Nothing
        Try
            If Not mGlob.OpenRecordSet(lTarget, "Select * from tblPrimaryKeyList", AObj_Cn, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient) Then Exit Sub
            If Not (lTarget.EOF And lTarget.BOF) Then Exit Sub
            If Not mGlob.OpenConnection(lArchive, mGlob.CurrentPath("Archive.src", True)) Then Exit Sub
            If mGlob.OpenRecordSet(lSource, "Select * from tblPrimaryKeyList", lArchive, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient) Then
                Do While Not lSource.EOF
                    lTarget.AddNew()
                    For Each lField As Object In lTarget.Fields
                        lField.Value = lSource.Fields(lField.Name).Value
                    Next
                    lTarget.Update()
                    lSource.MoveNext()
                Loop
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "FillPrimaryKeyList")
        Finally
            mGlob.CloseRecordset(lSource, True)
            mGlob.CloseRecordset(lTarget, True)
            mGlob.CloseConnection(lArchive)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the rows of an older table into the table that replaces it, column by column for
    ''' the columns both have. Nothing happens when the older table is not in the file.
    ''' </summary>
    Private Sub MigrateTable(ByVal strDataBasePath As String, ByVal strOldTable As String, ByVal strNewTable As String)
        Dim lConnection As Object = Nothing
        Dim lSource As Object = Nothing
        Dim lTarget As Object = Nothing
        If Not TableExists(strDataBasePath, strOldTable) Then Exit Sub
        Try
            If Not mGlob.OpenConnection(lConnection, strDataBasePath) Then Exit Sub
            If Not mGlob.OpenRecordSet(lSource, "Select * from [" & strOldTable & "]", lConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient) Then Exit Sub
            If Not mGlob.OpenRecordSet(lTarget, "Select * from [" & strNewTable & "]", lConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient) Then Exit Sub
            Dim lSourceNames As New List(Of String)
            For Each lField As Object In lSource.Fields
                lSourceNames.Add(CStr(lField.Name).ToLowerInvariant())
            Next
            Do While Not lSource.EOF
                lTarget.AddNew()
                For Each lField As Object In lTarget.Fields
                    If lSourceNames.Contains(CStr(lField.Name).ToLowerInvariant()) Then lField.Value = lSource.Fields(lField.Name).Value
                Next
                lTarget.Update()
                lSource.MoveNext()
            Loop
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "MigrateTable")
        Finally
            mGlob.CloseRecordset(lSource, True)
            mGlob.CloseRecordset(lTarget, True)
            mGlob.CloseConnection(lConnection)
        End Try
    End Sub

    Private Sub MigrateDomainScanOption(ByVal strDataBasePath As String, ByVal strOldTable As String, ByVal strNewTable As String)
        MigrateTable(strDataBasePath, strOldTable, strNewTable)
    End Sub

    Private Sub MigrateDomainSummaryHostsList(ByVal strDataBasePath As String, ByVal strOldTable As String, ByVal strNewTable As String)
        MigrateTable(strDataBasePath, strOldTable, strNewTable)
    End Sub

    Private Sub MigrateScheduledReports(ByVal strDataBasePath As String, ByVal strOldTable As String, ByVal strNewTable As String)
        MigrateTable(strDataBasePath, strOldTable, strNewTable)
    End Sub

    ''' <summary>Makes sure the criteria tables the relabelling after it updates are in the file.</summary>
    Public Sub UpgradeCriteriaTable(ByVal strDataBasePath As String)
        Dim lConnection As Object = Nothing
        Try
            If Not mGlob.OpenConnection(lConnection, strDataBasePath) Then Exit Sub
            If Not TableExists(strDataBasePath, "tblCriteria1") Then lConnection.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , adExecuteNoRecords)
            If Not TableExists(strDataBasePath, "tblCriteria2") Then lConnection.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , adExecuteNoRecords)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "UpgradeCriteriaTable")
        Finally
            mGlob.CloseConnection(lConnection)
        End Try
    End Sub

End Class
