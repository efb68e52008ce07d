' Reloads a saved copy-permissions task into the wizard and writes the user's checked shares and
' accounts back to the database. LoadExistingSearch drives the reload: it fills the profile combo
' boxes from saved report details, runs LoadHostsForEnumeration, fills the source and target grids
' once, then reloads accounts, flags and apply rules. SaveShareIndex and SaveAccountIndex each
' delete the task's saved rows and insert one row per checked item. Every database routine
' branches on ADConnectionManager.BackEndDatabase. The MSAccess branch uses ADODB objects with
' bare table names, and the SQLServer branch uses the Ex helpers with a table-name prefix.
Imports NtfsSecurityReports
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits Form

    ''' <summary>
    ''' Reads the "Hide Identical Permissions" flag for a report, task or both into the ByRef
    ''' argument. When both keys are empty, nothing is queried and the flag stays False. With
    ''' ReportID "R1" and TaskName "T1", the query ends WHERE [ReportID] = 'R1' AND [TaskName] =
    ''' 'T1'. With only TaskName, it ends with the TaskName clause alone.
    ''' </summary>
    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, Optional ByVal strTaskName As String = "")
        ' Any runtime error jumps to L1, which logs it and resumes at L0, so the cleanup block
        ' runs on both success and failure.
        On Error GoTo L1
        Dim strSQLString As String, strWhere As String
        Dim adoReportOptions, cnSecurityManagerDB
        Dim blnSuccess As Boolean
        Dim blnResult As Boolean = False
        blnSuccess = False
        ' Reset first, so the caller gets False whenever there is no row, the connection fails or
        ' an error occurs.
        blnHideIdenticalPermissions = False
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) Or Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strTaskName) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnSecurityManagerDB = CreateObject("ADODB.Connection")
                blnSuccess = ReportHelpers.OpenConnection(cnSecurityManagerDB, strDBFullPath)
                ' Access tables carry no prefix, so the resource name is cleared before it is put
                ' into the table name below.
                strResName = ""
            Else
                blnSuccess = ReportHelpers.OpenDBConnectionEx(cnSecurityManagerDB, strDBFullPath)
            End If
            If blnSuccess Then
                strWhere = Nothing
                ' On SQL Server, strResName is prepended inside the brackets and selects the
                ' prefixed copy of the table.
                strSQLString = "SELECT * FROM [" & strResName & "tblFolderPermReportLevelOptions] "
                ' The ReportID condition always starts the WHERE clause when present, so the
                ' TaskName branch below only needs to know whether it comes second.
                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) Then strWhere = "WHERE [ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID)
                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strTaskName) Then
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strWhere) Then
                        strWhere = strWhere & " AND [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)
                    Else
                        strWhere = " WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)
                    End If
                End If
                strSQLString = strSQLString & strWhere
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    adoReportOptions = CreateObject("ADODB.Recordset")
                    blnResult = ReportHelpers.OpenRecordSet(adoReportOptions, strSQLString, cnSecurityManagerDB, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                Else
                    blnResult = mGlob.OpenRecordsetEx(cnSecurityManagerDB, adoReportOptions, strSQLString)
                End If
                If blnResult Then
                    If Not adoReportOptions.EOF Then
                        ' Only the first matching row is read. A stored "Y" gives True and any
                        ' other value gives False.
                        blnHideIdenticalPermissions = IIf(adoReportOptions("Hide Identical Permissions").Value = "Y", True, False)
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(adoReportOptions, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(adoReportOptions)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(cnSecurityManagerDB)
                Else
                    ReportHelpers.CloseDBConnectionEx(cnSecurityManagerDB)
                End If
            End If
        End If
' L0 is reached both by falling through and from Resume L0 after an error. It closes whatever
' recordset or connection variable is still set.
L0:
        If Not adoReportOptions Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(adoReportOptions, True)
            Else
                ReportHelpers.CloseRecordsetEx(adoReportOptions)
            End If
        End If
        If Not cnSecurityManagerDB Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cnSecurityManagerDB)
            Else
                ReportHelpers.CloseDBConnectionEx(cnSecurityManagerDB)
            End If
        End If
        Exit Sub
L1:
        ' Logs the error number and description, then continues at the shared cleanup label.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        Resume L0
    End Sub


    ''' <summary>
    ''' Restores a saved task by name into every page of the wizard. The order matters: the profile
    ''' text is set before the grids load, the grids load before ReadShareIndexes, and
    ''' FoldersListView is rebuilt before CheckAccountItems marks the saved accounts.
    ''' </summary>
    Public Sub LoadExistingSearch(ByVal strReportName As String)
        Dim listGridAdded As New Dictionary(Of String, List(Of String))()
        Dim listGridAdded2 As New List(Of String)()
        Dim strSavedServerName As String = String.Empty, blnIsTextFilesSupportCreation As Boolean = False

        Dim strProfileName1 As String = String.Empty, strProfileName2 As String = String.Empty
        Dim strHeaderProfileName As String = String.Empty
        Try
            ' The flags list needs Details view to show columns. Its two columns are added only
            ' the first time, so repeated loads don't duplicate them.
            _flagsListView.View = System.Windows.Forms.View.Details

            If _flagsListView.Columns.Count = 0 Then
                _flagsListView.Columns.Add("IFlag")
                _flagsListView.Columns.Add("PFlag")
            End If

            If (_flagsListView.Items.Count <> 0) Then
                _flagsListView.Items.Clear()
            End If
            If (_accountListView2.Items.Count <> 0) Then
                _accountListView2.Items.Clear()
            End If

            SelectAllCheckBox.Checked = False
            ' strProfileName2 is passed before strProfileName1. Below, strProfileName2 feeds the
            ' source combo and strProfileName1 the target combo, so swapping the arguments would
            ' swap the two profiles.
            ReportHelpers.GetReportDetailsforCopy(strReportName, blnIsTextFilesSupportCreation, strProfileName2, strProfileName1, strSavedServerName, IsUser, IsLocalGroup, IsGlobalGroup)
            ' An empty saved profile name falls back to the placeholder text in the combo.
            If strProfileName2 <> "" Then
                SourceDriveComboBox.Text = strProfileName2
            Else
                SourceDriveComboBox.Text = "--Select a Profile--"
            End If
            If strProfileName1 <> "" Then
                TargetDriveComboBox.Text = strProfileName1
            Else
                TargetDriveComboBox.Text = "--Select a Profile--"
            End If

            ' Host enumeration runs before each grid load, so it runs twice per call even when
            ' _isValidating skips both grid loads.
            LoadHostsForEnumeration(strReportName)
            If _isValidating = False Then
                LoadCopySourceFolders(SourceGrid, strReportName, CollectedShares)
            End If

            LoadHostsForEnumeration(strReportName)

            ' _isValidating gates the grid loads. Once the target grid is loaded it becomes True,
            ' so later calls on the same form skip both grid loads but still refresh everything
            ' from ReadShareIndexes onward.
            If _isValidating = False Then
                LoadCopyTargetFolders(TargetGrid, strReportName, CollectedShares)

                _isValidating = True
                CancelButton.Enabled = True
            End If
            ' Runs on every call regardless of _isValidating, against whatever rows SourceGrid
            ' currently holds.
            ReadShareIndexes(SourceGrid, strReportName)

            UpdateWizardButtons()
            UpdateButtonStates()
            ' The lists are cleared again here because LoadSelectedAccounts refills all three from
            ' the saved task.
            FoldersListView.Items.Clear()
            _accountListView2.Items.Clear()
            _flagsListView.Items.Clear()
            ' Checkboxes are off while the columns and items are rebuilt. They are turned back on
            ' before CheckAccountItems so it has boxes to set for the saved accounts.
            FoldersListView.CheckBoxes = False
            FoldersListView.Columns.Clear()
            LoadSelectedAccounts(FoldersListView, _flagsListView, _accountListView2, strReportName)
            FoldersListView.CheckBoxes = True
            CheckAccountItems(FoldersListView, strReportName)
            InitializePermissionApplyRules(strReportName)
            InitializeReportInfo(strReportName, strSavedServerName)
        Catch ex As Exception
            ' Any exception is only logged, so the form can be left partly loaded, with whichever
            ' steps ran before the failure applied.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "LoadExistingSearch")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the saved share selection for a task with the currently checked grid rows. Row 0 is
    ''' never saved because the loop starts at 1. Rows showing the "Click here to add…" prompt are
    ''' skipped, as are rows whose checkbox cell 0 is not True. ServerName and DomainName are always
    ''' written empty.
    ''' </summary>
    Private Sub SaveShareIndex(ByRef grdCheckedItems As DataGridView, ByRef strReportID As String, ByRef strReportName As String, ByRef lstQueryBuiltInTables As Microsoft.VisualBasic.Collection, ByRef strDbName As String, ByVal strResName As String)
        ' With Resume Next, a failing step is skipped and the rest of the routine still runs,
        ' including the inserts and closes.
        On Error Resume Next
        Dim i As Integer, blnOpen As Boolean, blnResult As Boolean, cnShareTree
        Dim adoEveryOneIndex As Object
        cnShareTree = Nothing
        adoEveryOneIndex = Nothing
        Dim strDomainName As String = String.Empty, strServerName As String = String.Empty
        strServerName = String.Empty : strDomainName = String.Empty
        blnOpen = False
        blnResult = False
        If grdCheckedItems Is Nothing Then
            Exit Sub
        End If
        ' A grid holding only row 0 exits here, before the delete, so the task's existing saved
        ' rows are kept.
        If grdCheckedItems.Rows.Count = 1 Then
            Exit Sub
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cnShareTree = CreateObject("ADODB.Connection")
            ' The task's old rows are deleted before the connection opens, so each save fully
            ' replaces the previous selection rather than appending to it.
            ReportHelpers.DeleteTableRows("tblCopyShareIndex", strDbName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName))
            blnOpen = ReportHelpers.OpenConnection(cnShareTree, strDbName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ReportHelpers.ZapSQLTable("[" & strResName & "tblCopyShareIndex]", strDbName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName))
            blnOpen = ReportHelpers.OpenDBConnectionEx(cnShareTree, strDbName)
        End If
        If blnOpen Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoEveryOneIndex = CreateObject("ADODB.Recordset")
                ' The condition 1=2 returns no rows but still gives an updatable recordset with
                ' the table's columns, which AddNew needs.
                blnResult = ReportHelpers.OpenRecordSet(adoEveryOneIndex, "Select * from [tblCopyShareIndex] where 1=2", cnShareTree, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnResult = mGlob.OpenRecordsetEx(cnShareTree, adoEveryOneIndex, "Select * from [" & strResName & "tblCopyShareIndex] where 1=2")
            End If
            If blnResult Then
                ' The loop runs to Rows.Count - 1, so with 4 rows it visits rows 1, 2 and 3.
                For i = 1 To grdCheckedItems.Rows.Count() - 1
                    If Not grdCheckedItems.Rows(i).Cells(1).Value = "Click here to add computer or shared folder" Then
                        If grdCheckedItems.Rows(i).Cells(0).Value = True Then
                            adoEveryOneIndex.AddNew()
                            adoEveryOneIndex("TaskName").Value = strReportName
                            adoEveryOneIndex("ReportID").Value = strReportID
                            adoEveryOneIndex("ServerName").Value = strServerName
                            ' The grid row number itself is stored. If rows 2 and 5 are checked,
                            ' two rows are written with ShareIndex 2 and 5.
                            adoEveryOneIndex("ShareIndex").value = i
                            adoEveryOneIndex("DomainName").Value = strDomainName
                            adoEveryOneIndex.Update()
                        End If
                    End If
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(adoEveryOneIndex, True)
                Else
                    ReportHelpers.CloseRecordsetEx(adoEveryOneIndex)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cnShareTree)
            Else
                ReportHelpers.CloseDBConnectionEx(cnShareTree)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same replace-then-insert pattern as SaveShareIndex, but the saved values are the ListView's
    ''' checked item indexes, stored into the ShareIndex column of tblCopyAccountIndex.
    ''' </summary>
    Private Sub SaveAccountIndex(ByRef grdCheckedItems As ListView.CheckedIndexCollection, ByRef strReportID As String, ByRef strReportName As String, ByRef lstQueryBuiltInTables As Microsoft.VisualBasic.Collection, ByRef strDbName As String, ByVal strResName As String)
        On Error Resume Next
        Dim blnOpen As Boolean, blnResult As Boolean, cnShareTree
        Dim adoEveryOneIndex As Object
        cnShareTree = Nothing
        adoEveryOneIndex = Nothing
        Dim strDomainName As String = String.Empty, strServerName As String = String.Empty
        strServerName = String.Empty : strDomainName = String.Empty
        blnOpen = False
        blnResult = False
        If grdCheckedItems Is Nothing Then
            Exit Sub
        End If
        ' No checked items means an early exit, before the delete, so the previously saved
        ' accounts remain.
        If grdCheckedItems.Count = 0 Then
            Exit Sub
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cnShareTree = CreateObject("ADODB.Connection")
            ReportHelpers.DeleteTableRows("tblCopyAccountIndex", strDbName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName))
            blnOpen = ReportHelpers.OpenConnection(cnShareTree, strDbName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ReportHelpers.ZapSQLTable("[" & strResName & "tblCopyAccountIndex]", strDbName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName))
            blnOpen = ReportHelpers.OpenDBConnectionEx(cnShareTree, strDbName)
        End If
        If blnOpen Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoEveryOneIndex = CreateObject("ADODB.Recordset")
                blnResult = ReportHelpers.OpenRecordSet(adoEveryOneIndex, "Select * from [tblCopyAccountIndex] where 1=2", cnShareTree, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnResult = mGlob.OpenRecordsetEx(cnShareTree, adoEveryOneIndex, "Select * from [" & strResName & "tblCopyAccountIndex] where 1=2")
            End If
            If blnResult Then
                ' Each checked index is stored unchanged. Checked items 0 and 3 produce two rows,
                ' with ShareIndex 0 and 3.
                For Each callStorage As Integer In grdCheckedItems
                    adoEveryOneIndex.AddNew()
                    adoEveryOneIndex("TaskName").Value = strReportName
                    adoEveryOneIndex("ReportID").Value = strReportID
                    adoEveryOneIndex("ServerName").Value = strServerName
                    adoEveryOneIndex("ShareIndex").value = callStorage
                    adoEveryOneIndex("DomainName").Value = strDomainName
                    adoEveryOneIndex.Update()
                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(adoEveryOneIndex, True)
                Else
                    ReportHelpers.CloseRecordsetEx(adoEveryOneIndex)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cnShareTree)
            Else
                ReportHelpers.CloseDBConnectionEx(cnShareTree)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Both profile combos are filled before the base OnLoad raises the Load event, so Load
    ''' handlers see populated lists.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ReportHelpers.LoadSavedShareProfiles(SourceDriveComboBox)
        ReportHelpers.LoadSavedShareProfiles(TargetDriveComboBox)
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Reads the task's saved hosts of type "Reports-Enumeration-Shares", gets credentials for each
    ''' host, and hands the list to the enumerator. It also sets resource and tab values on the
    ''' shared StartupModule.GObj_DataHandler.
    ''' </summary>
    Private Sub LoadHostsForEnumeration(ByRef strReportName As String)
        Dim strServers() As String = Nothing
        Dim strServer As String
        Dim strDomain As String, i As Int16, adoReportEnum, cnSecurityManagerDB
        Dim blnEOF As Boolean, blnSuccess As Boolean
        Dim blnResult As Boolean
        cnSecurityManagerDB = Nothing
        adoReportEnum = Nothing
        Dim list As New List(Of DomainUserNameandPasswordInfo)

        Dim strSavedSearchResName As String, uinfo As DomainUserNameandPasswordInfo
        blnSuccess = False
        blnResult = False

        strSavedSearchResName = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cnSecurityManagerDB = CreateObject("ADODB.Connection")
            ' The host list lives in the "Permission Manager" database. SQL Server resolves its
            ' own database name and table prefix for the same key.
            blnSuccess = ReportHelpers.OpenConnection(cnSecurityManagerDB, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnSuccess = ReportHelpers.OpenDBConnectionEx(cnSecurityManagerDB, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            strSavedSearchResName = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")
        End If
        Dim enumdata As New NTFSChangeAuditorAnalyser.Enumerator()

        If blnSuccess Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoReportEnum = CreateObject("ADODB.Recordset")
                ' 3 is the ADO client-side cursor location, which the SQL Server branch requests
                ' through adUseClient. A client cursor makes recordcount valid for the ReDim
                ' below.
                adoReportEnum.CursorLocation = 3
                blnResult = ReportHelpers.OpenRecordSet(adoReportEnum, "Select * from [tblCopyHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("Reports-Enumeration-Shares"), cnSecurityManagerDB, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnResult = mGlob.OpenRecordsetExWithLocation(cnSecurityManagerDB, adoReportEnum, "Select * from [" & strSavedSearchResName & "tblCopyHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("Reports-Enumeration-Shares"), mGlob.CursorLocationEnum.adUseClient)
            End If

            If blnResult Then
                ' blnEOF is only True when the query succeeded and returned no rows, and that is
                ' the only case that skips CollectFolderWithDictionary at the end.
                blnEOF = adoReportEnum.EOF
                If blnEOF = False Then
                    ' Resource and tab are set on the shared handler before it is given to the
                    ' enumerator and before its Enumerator tables are checked.
                    StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
                    enumdata.GObj_DataHandler = StartupModule.GObj_DataHandler
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        StartupModule.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If
                    ' The array is sized once from recordcount. The loop below fills index 0
                    ' through recordcount - 1 with i starting at -1.
                    ReDim strServers(adoReportEnum.recordcount - 1)
                End If
                i = -1
                Do While Not adoReportEnum.EOF
                    strDomain = String.Empty
                    ' For a stored host "DOM\srv01", strServer becomes "srv01" and strTmpDomain
                    ' "DOM". For "srv01" alone, the server is unchanged and the domain stays
                    ' empty.
                    strServer = CStr(adoReportEnum("Host Name").Value)
                    strDomain = strServer
                    If InStr(strServer, "\") <> 0 Then
                        strServer = Mid(strServer, InStr(strServer, "\") + 1)
                    End If
                    i = i + 1
                    strServers(i) = strServer
                    Dim strTmpDomain As String = String.Empty
                    If InStr(strDomain, "\") <> 0 Then
                        strTmpDomain = Mid(strDomain, 1, InStr(strDomain, "\") - 1)
                    End If
                    uinfo = New DomainUserNameandPasswordInfo()
                    ' The object created on the previous line is replaced by the helper's result,
                    ' which gets the form's window handle and the parsed domain.
                    uinfo = ReportHelpers.GetComputerDomainNameUserNamePasswordList(strServer, Me.Handle.ToInt32(), strTmpDomain)
                    list.Add(uinfo)
                    adoReportEnum.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(adoReportEnum, True)
                Else
                    ReportHelpers.CloseRecordsetEx(adoReportEnum)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cnSecurityManagerDB)
            Else
                ReportHelpers.CloseDBConnectionEx(cnSecurityManagerDB)
            End If
        End If
        ' Enumeration runs after the connection is closed, over the credential list built from
        ' every host row.
        If blnEOF = False Then
            enumdata.CollectFolderWithDictionary(list, False)
        End If
        enumdata = Nothing
        strServers = Nothing
    End Sub

End Class
End Namespace
