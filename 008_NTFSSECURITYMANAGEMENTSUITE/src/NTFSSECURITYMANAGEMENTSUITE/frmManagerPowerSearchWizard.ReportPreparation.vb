' Prepares the Manager Power Search wizard's report inputs. It saves the checked shared folders to
' a working database, checks whether every host of a task has a status row, gathers per-host
' credentials and runs the share enumerator, loads the enumerated shares into the results grid,
' and copies the wizard's selections into _reportSelection before closing with OK. Data access
' uses late-bound ADODB objects through ReportHelpers and branches on
' ADConnectionManager.BackEndDatabase between Access and SQL Server; for SQL Server, table names
' get the prefix returned by GetTableResName. The enumerating methods share
' StartupModule.Gobj_Manager_DataHandler: they set its GStr_Resource and GStr_Tab and check the
' Enumerator tables before calling CollectFolderWithDictionary.
Imports VB = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits Form

    ''' <summary>
    ''' This method is used to save the checked shared folders of the list for the report
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveSharedFolderSelections(ByRef hlview As ListView, ByRef sEnumTaskName As String, ByRef FileColl As Microsoft.VisualBasic.Collection, ByRef tmpDBName As String)
        ' Any failing statement is skipped rather than raised, so the caller is never told of a
        ' failure; a failed open simply leaves the table empty for this task.
        On Error Resume Next

        Dim j As Int16
        Dim ThisFolderInfo As SharedFolderInfo
        Dim objADORecordset As Object = Nothing

        'clean the table
        Call ReportHelpers.DeleteTableRows("tblSharedFoldersList", tmpDBName, "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sEnumTaskName))

        ' The task's earlier rows were deleted just above, so each save replaces the stored folder
        ' list for this ReportID instead of adding to it.
        Dim objADOConnection As Object
        objADOConnection = CreateObject("ADODB.Connection")
        If ReportHelpers.OpenConnection(objADOConnection, tmpDBName) Then
            'open the recordset
            objADORecordset = CreateObject("ADODB.Recordset")
            ' The 1=2 condition matches no rows, so the recordset only supplies the table's
            ' columns for AddNew; an optimistic lock is used because rows are written through it.
            If ReportHelpers.OpenRecordSet(objADORecordset, "Select * from [tblSharedFoldersList] where 1=2", objADOConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then
                Dim sServername As String
                Dim sDomain As String
                For j = 0 To hlview.Items.Count - 1
                    Err.Clear()
                    If hlview.Items(j).Checked Then
                        ' Err is cleared right before the lookup so the check that follows
                        ' reflects only the FileColl.Item call; an item whose text is not a key in
                        ' FileColl raises an error there and is skipped without writing a row.
                        Err.Clear()
                        ThisFolderInfo = CType(FileColl.Item(hlview.Items(j).Text), SharedFolderInfo)
                        If Err.Number = 0 Then
                            objADORecordset.AddNew()
                            ' Takes the text between the leading double backslash and the next
                            ' backslash, e.g. "\\SRV01\Share\Dir" finds the backslash at position
                            ' 8, giving Mid(text, 3, 5) = "SRV01".
                            sServername = Mid(hlview.Items(j).Text, 3, InStr(3, hlview.Items(j).Text, "\") - 3)
                            ' The domain is read from the item's ImageKey, where the list stores
                            ' it alongside the path.
                            sDomain = hlview.Items(j).ImageKey
                            objADORecordset("ServerName") = sServername
                            objADORecordset("Folder Path") = hlview.Items(j).Text
                            objADORecordset("Include subFolders") = ThisFolderInfo.IncludeSubFolders
                            objADORecordset("Folder Level") = ThisFolderInfo.SubFolderLevel
                            objADORecordset("ReportID") = sEnumTaskName
                            objADORecordset("DomainName") = sDomain
                            ' Each checked item is committed as its own row as soon as its fields
                            ' are set.
                            objADORecordset.Update()
                        End If
                    End If
                Next
                ReportHelpers.CloseRecordset(objADORecordset)
            End If
            ReportHelpers.CloseConnection(objADOConnection)
        End If

    End Sub

    ''' <summary>
    ''' This method is used to check whether any host of the task has no status entry for the report
    ''' </summary>
    ''' <param name="sEnumTaskName">Enumerate Task Name</param>
    ''' <param name="sObjectEnumType">Object type</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AnyHostMissingStatus(ByRef sEnumTaskName As String, ByRef sObjectEnumType As String, ByRef tmpDBName As String) As Boolean
        Dim objADOConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        Dim bResult As Boolean = False
        Dim bStatus As Boolean = False
        Dim ret As Boolean = False
        Dim ReadReportName As String
        Dim SQL5 As String
        Dim ResObject As String = String.Empty
        ' Keeps the text after the first hyphen, e.g. "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares"; with no hyphen InStr returns 0, so the whole string is kept.
        ReadReportName = Mid(sObjectEnumType, InStr(sObjectEnumType, "-") + 1)
        'open the connection
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            'open the connection
            objADOConnection = CreateObject("ADODB.Connection")
            bResult = ReportHelpers.OpenConnection(objADOConnection, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            'open the connection
            bResult = ReportHelpers.OpenDBConnectionEx(objADOConnection, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            ' Only the SQL Server path fills ResObject, so under Access the table names in the
            ' queries below stay unprefixed.
            ResObject = StartupModule.Gobj_Manager_DataHandler.GetTableResName("Manager Power Search")
        End If

        If bResult Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objADORecordset = CreateObject("ADODB.Recordset")
                'open the recorset to read the host list
                bStatus = ReportHelpers.OpenRecordSet(objADORecordset, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sEnumTaskName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sObjectEnumType), objADOConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The same host query as the Access branch, but against the prefixed table through
                ' the SQL Server helper.
                bStatus = mGlob.OpenRecordsetEx(objADOConnection, objADORecordset, "Select * from [" & ResObject & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sEnumTaskName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sObjectEnumType))
            End If
            If bStatus Then
                'collect the field value to a variable
                Dim readcomputerfield As String
                ' Stops at the first host that has no status row and returns True; if every host
                ' has one, or the connection or recordset could not be opened, the result stays
                ' False.
                While Not objADORecordset.EOF
                    readcomputerfield = objADORecordset("Host Name").Value
                    If InStr(readcomputerfield, "\") <> 0 Then
                        ' Drops everything up to the first backslash, e.g. "CORP\FS01" becomes
                        ' "FS01".
                        readcomputerfield = Mid(readcomputerfield, InStr(readcomputerfield, "\") + 1)
                    End If
                    ' Status rows identify the host by its "\\name" form, so the bare name is
                    ' prefixed with two backslashes before matching Src.
                    SQL5 = "Select * from [" & ResObject & "tblStatus] where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & readcomputerfield) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReadReportName)
                    ' HasData runs against tmpDBName, not the connection opened here, so the host
                    ' list and the status table are read from separate databases.
                    If ReportHelpers.HasData(SQL5, tmpDBName) Then
                        objADORecordset.MoveNext()
                    Else
                        ret = True
                        Exit While
                    End If
                End While
                ' Each recordset and connection is closed with the helper that matches how it was
                ' opened for the current backend.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objADORecordset)
                Else
                    ReportHelpers.CloseRecordsetEx(objADORecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objADOConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objADOConnection)
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' This method is used to build the account type filter and update the cancel state
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BuildAceTypeFilter(ByVal DBName As String, ByRef FolderGrid As DataGridView, ByRef sFoldersDBName As String, ByRef sExtractFoldersTableCls As String, ByVal bIsUsers As Boolean, ByVal bIsLocalGrp As Boolean, ByVal bISGlobalGrp As Boolean)
        ' Errors are ignored, so the cancel-state refresh at the end runs even if building the
        ' list fails.
        On Error Resume Next
        Dim sWhereCls As String = ""
        If bIsUsers Then
            sWhereCls = sWhereCls + "'User',"
        End If
        If bIsLocalGrp Then
            sWhereCls = sWhereCls + "'Local Group',"
        End If
        If bISGlobalGrp Then
            sWhereCls = sWhereCls + "'Global Group',"
        End If
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(sWhereCls) Then
            ' Removes the trailing comma left by the last entry, e.g. users and global groups give
            ' "'User','Global Group'"; when nothing is selected the string stays empty and is left
            ' as is.
            sWhereCls = VB.Left(sWhereCls, Len(sWhereCls) - 1)
        End If

        ' The cancel button state is refreshed from the current rows after the filter is built.
        EnableCancelIfRows()
    End Sub

    ''' <summary>
    ''' This method is used to collect the shares of the given hosts
    ''' </summary>
    ''' <param name="sSelectedSharedFolders"></param>
    ''' <remarks></remarks>
    Private Sub CollectSharesForHosts(sSelectedSharedFolders As List(Of String))
        Dim Obj_Enumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim ObjFileInfoCollForDict As List(Of DomainUserNameandPasswordInfo)
        Dim ThisFolderinfo() As String = Nothing
        ObjFileInfoCollForDict = New List(Of DomainUserNameandPasswordInfo)()
        ' The resource and tab names are set on the shared handler before the enumerator receives
        ' it.
        StartupModule.Gobj_Manager_DataHandler.GStr_Resource = "Reports"
        StartupModule.Gobj_Manager_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        Obj_Enumerator = New NTFSChangeAuditorAnalyser.Enumerator
        Obj_Enumerator.GObj_DataHandler = StartupModule.Gobj_Manager_DataHandler
        ' A Nothing list skips enumeration entirely; an empty list still checks the tables and
        ' calls the enumerator with an empty collection.
        If Not sSelectedSharedFolders Is Nothing Then
            If sSelectedSharedFolders.Count > 0 Then
                ReDim ThisFolderinfo(sSelectedSharedFolders.Count - 1)
            End If
            Dim i As Integer
            Dim sServerName As String
            Dim mysFolderPath As String
            Dim objinfo As DomainUserNameandPasswordInfo
            Dim tmppath As String
            For i = 0 To sSelectedSharedFolders.Count - 1
                sServerName = String.Empty
                sServerName = sSelectedSharedFolders(i).ToString()
                tmppath = String.Empty
                tmppath = sServerName
                ' An entry like "CORP\FS01" yields server "FS01" and, below, prefix "CORP"; an
                ' entry without a backslash is used whole as the server name with an empty prefix.
                If InStr(sServerName, "\") <> 0 Then
                    sServerName = Mid(sServerName, InStr(sServerName, "\") + 1)
                End If
                ThisFolderinfo(i) = sServerName
                mysFolderPath = String.Empty
                If InStr(tmppath, "\") <> 0 Then
                    mysFolderPath = Mid(tmppath, 1, InStr(tmppath, "\") - 1)
                End If
                objinfo = New DomainUserNameandPasswordInfo()
                ' Credentials are looked up per host using the host name, the form's window handle
                ' and the domain prefix; the instance created on the line above is replaced by the
                ' returned one.
                objinfo = ReportHelpers.GetComputerDomainNameUserNamePasswordList(sServerName, MyBase.Handle.ToInt32(), mysFolderPath)
                ObjFileInfoCollForDict.Add(objinfo)
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The Enumerator tables are checked for the active backend before
                ' CollectFolderWithDictionary writes to them.
                StartupModule.Gobj_Manager_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.Gobj_Manager_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            Obj_Enumerator.CollectFolderWithDictionary(ObjFileInfoCollForDict, False)
        End If
        Obj_Enumerator = Nothing
        ThisFolderinfo = Nothing
    End Sub

    ''' <summary>
    ''' This method is used to gather the host credentials of the task and enumerate their shares
    ''' </summary>
    ''' <param name="sEnumTaskName"></param>
    ''' <remarks></remarks>
    Private Sub LoadHostCredentials(ByRef sEnumTaskName As String)
        Dim Obj_Enumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim sHostNames() As String = Nothing
        Dim objADOConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        ' Starting at True means the enumeration at the end runs only when the recordset opened
        ' and returned at least one host.
        Dim eof_Renamed As Boolean = True
        Dim ScopeName As String
        Dim Hostcounter As Int16
        Dim ObjFileInfoCollForDict As List(Of DomainUserNameandPasswordInfo)
        ObjFileInfoCollForDict = New List(Of DomainUserNameandPasswordInfo)()
        Dim bStatus As Boolean = False
        Dim bResult As Boolean = False
        Dim ResObject As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objADOConnection = CreateObject("ADODB.Connection")
            bResult = ReportHelpers.OpenConnection(objADOConnection, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bResult = ReportHelpers.OpenDBConnectionEx(objADOConnection, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            ResObject = StartupModule.Gobj_Manager_DataHandler.GetTableResName("Manager Power Search")
        End If

        Obj_Enumerator = New NTFSChangeAuditorAnalyser.Enumerator()

        If bResult Then
            'open the recordset
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objADORecordset = CreateObject("ADODB.Recordset")
                ' A client-side cursor makes RecordCount hold the real row count, which sizes
                ' sHostNames below; a forward-only server-side cursor would report -1.
                objADORecordset.CursorLocation = 3 'Client Side cursor
                bStatus = ReportHelpers.OpenRecordSet(objADORecordset, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sEnumTaskName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("Reports-Enumeration-Shares"), objADOConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The SQL Server branch asks for the same client-side cursor through its own
                ' helper, for the same RecordCount reason.
                bStatus = ReportHelpers.OpenRecordsetEx_WithLocation(objADOConnection, objADORecordset, "Select * from [" & ResObject & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sEnumTaskName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("Reports-Enumeration-Shares"), ReportHelpers.CursorLocationEnum.adUseClient)
            End If
            If bStatus Then
                eof_Renamed = objADORecordset.EOF
                If Not eof_Renamed Then
                    'here gather from db
                    StartupModule.Gobj_Manager_DataHandler.GStr_Resource = "Reports"
                    StartupModule.Gobj_Manager_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
                    ' The handler's resource and tab are set before it is passed to the
                    ' enumerator, and only when there is at least one host to process.
                    Obj_Enumerator.GObj_DataHandler = StartupModule.Gobj_Manager_DataHandler
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        StartupModule.Gobj_Manager_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        StartupModule.Gobj_Manager_DataHandler.CheckSQLDBTables("Enumerator")
                    End If

                    ' With N hosts the array gets N slots (0 to N-1), matched by Hostcounter,
                    ' which starts at -1 and is incremented before each write.
                    ReDim sHostNames(objADORecordset.recordcount - 1)
                End If
                Hostcounter = -1
                While Not objADORecordset.EOF
                    Dim objinfo As DomainUserNameandPasswordInfo
                    Dim tmppath As String
                    tmppath = String.Empty
                    ScopeName = objADORecordset("Host Name").Value
                    tmppath = ScopeName
                    ' Same split as in CollectSharesForHosts: the name after the first backslash
                    ' is the host, the text before it is passed as the domain prefix.
                    If InStr(ScopeName, "\") <> 0 Then
                        ScopeName = Mid(ScopeName, InStr(ScopeName, "\") + 1)
                    End If
                    Hostcounter = Hostcounter + 1
                    sHostNames(Hostcounter) = ScopeName

                    Dim mysFolderPath As String
                    mysFolderPath = String.Empty
                    If InStr(tmppath, "\") <> 0 Then
                        mysFolderPath = Mid(tmppath, 1, InStr(tmppath, "\") - 1)
                    End If
                    objinfo = New DomainUserNameandPasswordInfo()
                    ' One credential entry is added per host row, in recordset order.
                    objinfo = ReportHelpers.GetComputerDomainNameUserNamePasswordList(ScopeName, MyBase.Handle.ToInt32(), mysFolderPath)
                    ObjFileInfoCollForDict.Add(objinfo)
                    objADORecordset.MoveNext()
                End While
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objADORecordset)
                Else
                    ReportHelpers.CloseRecordsetEx(objADORecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objADOConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objADOConnection)
            End If
        End If
        ' Enumeration runs after the connection is closed, using only the collected credential
        ' list.
        If Not eof_Renamed Then
            Obj_Enumerator.CollectFolderWithDictionary(ObjFileInfoCollForDict, False)
        End If
        Obj_Enumerator = Nothing
        sHostNames = Nothing
    End Sub

    ''' <summary>
    ''' This method is used to prepare report information before generating the report
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PrepareFolderPermissionsReport(ByRef sTaskName As String, ByRef dgvSharedFolders As DataGridView, ByRef tvFolders As TreeView, ByVal sReportName As String)
        ' Any error is logged and then resumes at Check_Renamed, so the cursor and window-lock
        ' reset still run; DialogResult is left unset if the error happens before it is assigned.
        On Error GoTo Err_Renamed
        Dim aShared() As Object = Nothing
        Dim aSharedCounter As Int32
        Dim MyDomainCounter As Int16

        Dim SelectedAceType As List(Of String) = New List(Of String)()
        Dim SelectedDomains As List(Of String) = New List(Of String)()

        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor
        aSharedCounter = 0
        For MyDomainCounter = 0 To dgvSharedFolders.Rows.Count - 1
            ' The grid's placeholder row is skipped so only real folder paths are collected.
            If Not (dgvSharedFolders.Rows(MyDomainCounter).Cells(0).Value = "Click here to add shared folder") Then
                aSharedCounter = aSharedCounter + 1
                ' The array is kept one slot longer than the count, e.g. two folders give upper
                ' bound 2 with the last slot empty, which is why the count is passed separately as
                ' SharedFolderCounter.
                ReDim Preserve aShared(aSharedCounter)
                aShared(aSharedCounter - 1) = dgvSharedFolders.Rows(MyDomainCounter).Cells(0).Value
            End If
        Next
        For Each MyDomainName_Selected As DataGridViewRow In SummaryGrid.Rows
            ' Accounts from SummaryGrid are trimmed, blank and placeholder rows are skipped, and
            ' Contains keeps each account name only once.
            If Not String.IsNullOrEmpty(MyDomainName_Selected.Cells(0).Value.Trim()) Then
                If Not (MyDomainName_Selected.Cells(0).Value = "Click here to add user or group accounts") Then
                    If SelectedDomains.Contains(MyDomainName_Selected.Cells(0).Value.Trim()) = False Then  ' don't add twice.
                        SelectedDomains.Add(MyDomainName_Selected.Cells(0).Value.Trim())
                    End If
                End If
            End If
        Next
        SelectedAceType = GetSelectedAceType()
        ' Fills BasicPermissions, CommonPermissions and AdvancedPermissions, which are read into
        ' _reportSelection below.
        CollectSelectedPermissions()


        _reportSelection.SharedFolderCounter = (aSharedCounter)
        _reportSelection.GroupsRequired = False


        _reportSelection.SharedFolderList = aShared
        _reportSelection.IsDialogCancelled = False
        _reportSelection.SelectedAceTypes = SelectedAceType
        _reportSelection.BasicPermissions = BasicPermissions
        _reportSelection.CommonPermissions = CommonPermissions
        _reportSelection.AdvancedPermissions = AdvancedPermissions
        _reportSelection.SearchReportName = sReportName
        ' IIf returns a boxed Boolean that is assigned to the selection property; each checkbox
        ' maps to True only when fully Checked.
        _reportSelection.IncludeFiles = IIf(ShowAdvancedCheckBox.CheckState = CheckState.Checked, True, False)
        _reportSelection.ExactPermissions = IIf(ListAllCheckBox.CheckState = CheckState.Checked, True, False)
        _reportSelection.HideIdenticalPermissions = IIf(chkHideIdenticalPermissions.CheckState = CheckState.Checked, True, False)
        _reportSelection.IsDialogCancelled = False

        _reportSelection.SelectedAccounts = SelectedDomains

        ' Folder scope is marked as basic; any other scope choice sets IsBasic to False.
        If ScopeFolderRadioButton.Checked Then
            _reportSelection.IsBasic = True
        Else
            _reportSelection.IsBasic = False
        End If

        ' Inheritance modes are 0 for default, 1 for custom and 2 for none; if no option is
        ' checked, the previous value is kept.
        If ScopeDefaultRadioButton.Checked Then
            _reportSelection.InheritanceMode = 0
        ElseIf ScopeCustomRadioButton.Checked Then
            _reportSelection.InheritanceMode = 1
        ElseIf ScopeNoneRadioButton.Checked Then
            _reportSelection.InheritanceMode = 2
        End If
        _reportSelection.SearchStartStringlist = SearchStartStringlist
        _reportSelection.SearchEndStringlist = SearchEndStringlist

        ReportHelpers.LockWindowUpdate(0)
        ' Setting DialogResult closes the form when it is shown modally, handing _reportSelection
        ' back to the caller.
        Me.DialogResult = DialogResult.OK

Check_Renamed:
        If Not IsNothing(aShared) Then
            aShared = Nothing
        End If
        Cursor.Current = Cursors.Default
        ' Passing 0 releases any window update lock, so painting resumes on both the success and
        ' error paths.
        ReportHelpers.LockWindowUpdate(0)

        Exit Sub
Err_Renamed:
        ' The form and method names are passed so the log entry shows where the failure happened.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "PrepareFolderPermissionsReport")

        Resume Check_Renamed
    End Sub

    ''' <summary>
    ''' This method is used to load the shares of the selected hosts into the grid
    ''' </summary>
    ''' <param name="hLView"></param>
    ''' <param name="sSelectedDomains"></param>
    ''' <param name="tmpDBName"></param>
    ''' <param name="FileColl"></param>
    ''' <param name="ResObject"></param>
    ''' <remarks></remarks>
    Private Sub LoadSharesIntoGrid(ByRef hLView As ListView, ByRef sSelectedDomains As String, ByRef tmpDBName As String, ByRef FileColl As Microsoft.VisualBasic.Collection, ByVal ResObject As String)
        ' Errors are ignored, so a failed lookup or open leaves the grid as it was before the
        ' final row selection.
        On Error Resume Next
        Dim objADORecordset As Object = Nothing
        Dim objADOConnection As Object = Nothing
        Dim bResult As Boolean = False
        Dim bStatus As Boolean = False

        ' The returned host list is spliced directly after IN in the queries below, so it must
        ' already be a parenthesized list; an empty result skips all database work.
        Dim SelectedHostName As String = BuildHostListForEnum(sSelectedDomains)
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(SelectedHostName) Then
            'open the connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objADOConnection = CreateObject("ADODB.Connection")
                bResult = ReportHelpers.OpenConnection(objADOConnection, tmpDBName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bResult = ReportHelpers.OpenDBConnectionEx(objADOConnection, tmpDBName)
            End If

            If bResult Then
                'open the recordset
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objADORecordset = CreateObject("ADODB.Recordset")
                    ' Under Access the query runs against tmpDBName without a table prefix; under
                    ' SQL Server the ResObject passed in by the caller is prepended.
                    bStatus = ReportHelpers.OpenRecordSet(objADORecordset, "Select * from [tblShares] where [ServerName] in " & SelectedHostName, objADOConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bStatus = mGlob.OpenRecordsetEx(objADOConnection, objADORecordset, "Select * from [" & ResObject & "tblShares] where [ServerName] in " & SelectedHostName)
                End If

                If bStatus Then
                    While Not objADORecordset.EOF
                        ' Each share path is added to ResultsGrid together with its domain name,
                        ' and FileColl is passed along with it.
                        AddSharedFolderRow(ResultsGrid, objADORecordset("Share Path").Value, FileColl, objADORecordset("DomainName").value)
                        objADORecordset.MoveNext()
                    End While
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objADORecordset)
                    Else
                        ReportHelpers.CloseRecordsetEx(objADORecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objADOConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objADOConnection)
                End If
            End If
        End If

        ' The first grid row is selected whenever the grid has rows, including rows that were
        ' there before this call.
        If ResultsGrid.Rows.Count > 0 Then
            ResultsGrid.Rows(0).Selected = True
        End If
    End Sub
End Class
End Namespace
