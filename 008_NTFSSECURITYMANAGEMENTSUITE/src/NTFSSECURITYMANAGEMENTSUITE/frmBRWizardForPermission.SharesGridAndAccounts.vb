' Part of the permission wizard form: it fills the share grid for the chosen servers from the
' enumeration database, loads account lists, switches controls between the three source options
' and opens the scan-profile dialog. Clicking AddServer sets up the shared _searchInfo and shows
' the share-selection dialog. On OK, the chosen shares are collected, and one of the two Process
' routines, picked by report key, may gather missing share data before FillSharesGrid reads
' tblShares into grdFolders. Each database routine branches on ADConnectionManager.BackEndDatabase
' into an Access path or a SQL Server path. cmdCancel's Enabled state is written by several
' handlers, so whichever runs last decides it.
Option Strict Off
Option Explicit On

Imports NtfsSecurityReports
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads share rows for the given servers and adds each row to grdFolders through AddShareRow,
    ''' passing the share path, _selectedShares and the row's domain name. Rows go to grdFolders
    ''' itself rather than to objgrdview.
    ''' </summary>
    Private Sub FillSharesGrid(ByRef objgrdview As DataGridView, ByRef strConstDBPath As String,
                                            ByRef CollCol As Collection, ByVal listServers As List(Of String))
        ' Any runtime error moves on to the next statement. A failed open or read therefore leaves
        ' the grid with whatever rows were added so far.
        On Error Resume Next
        Dim DBCon As Object = Nothing
        Dim DbaRes As Object = Nothing
        Dim strServer As String
        Dim strSrcs As String = ""
        If listServers IsNot Nothing Then
            If listServers.Count > 0 Then
                For Each strServer In listServers
                    strServer = strServer
                    ' Only the part after the first backslash is kept, so "CORP\FS01" becomes
                    ' "FS01" and "FS01" stays unchanged. The name is then prefixed with "\\" to
                    ' match the ServerName column.
                    If InStr(strServer, "\") <> 0 Then
                        strServer = Mid(strServer, InStr(strServer, "\") + 1)
                    End If
                    strSrcs = strSrcs & (NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServer)) & ","
                Next
            End If
        End If
        If Len(strSrcs) <> 0 Then
            ' The trailing comma is removed and the list is wrapped for the IN clause, for example
            ' ("\\FS01","\\FS02") in whatever form mGlob.Quotes produces. With no servers,
            ' no query runs.
            strSrcs = "(" & Strings.Left(strSrcs, Len(strSrcs) - 1) & ")"
            ' The Access path uses late-bound ADODB objects. The SQL Server path uses the Ex
            ' helpers and a table name prefixed by GetSQLTablesName.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ' If ACCESS DB backend
                DBCon = CreateObject("ADODB.Connection")
                If ReportHelpers.OpenConnection(DBCon, strConstDBPath) = True Then
                    DbaRes = CreateObject("ADODB.Recordset")
                    ' The recordset is forward-only and read-only, so the loop below walks the
                    ' rows once, in order, and cannot go back.
                    If ReportHelpers.OpenRecordSet(DbaRes, "Select * from [tblShares] where [ServerName] in " & strSrcs & "", DBCon, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                        While Not DbaRes.EOF
                            AddShareRow(grdFolders, DbaRes.Fields("Share Path").Value, _selectedShares, DbaRes!DomainName.value)

                            DbaRes.MoveNext()
                        End While
                        ReportHelpers.CloseRecordset(DbaRes, True)
                    End If

                    ' The connection is closed only inside the successful-open branch. The
                    ' recordset is closed before it.
                    ReportHelpers.CloseConnection(DBCon)
                End If
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then ' If MSSQL DB backend
                If ReportHelpers.OpenDBConnectionEx(DBCon, strConstDBPath) = True Then
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(DBCon, DbaRes, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "EnumerationtblShares] where [ServerName] in " & strSrcs & "") = True Then
                        While Not DbaRes.EOF
                            AddShareRow(grdFolders, DbaRes.Fields("Share Path").Value, _selectedShares, DbaRes!DomainName.value)
                            DbaRes.MoveNext()
                        End While
                        ReportHelpers.CloseRecordsetEx(DbaRes)
                    End If
                    ReportHelpers.CloseDBConnectionEx(DBCon)
                End If
            End If
        End If

        ' Selecting the first row gives the grid a current row after a fill. An empty grid is left
        ' with no selection.
        If grdFolders.Rows.Count > 0 Then
            grdFolders.Rows(0).Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Fills _searchInfo for a shared-folder selection and shows frmEnterpriseWithShares as a modal
    ''' dialog. The user's choice is read from its tree only when the dialog returns OK.
    ''' </summary>
    Private Sub ConfirmReportSelection(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddServer.Click
        On Error Resume Next
        ReportHelpers.IsInputAlreadyGiven = True
        'Display the Share Selection form
        'Use this variable within the common form
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _reportSelection.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _reportSelection.ReportKey
        _searchInfo.HostSelectionDescriptionType = NTFSSecurityManagementSuiteCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' Reports 211, 213, 214 and 222 use enumeration object type "1". Every other report uses
        ' "2".
        If _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report211" Or _reportSelection.ReportKey = "Report213" _
       Or _reportSelection.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = CStr(1)
        Else
            _searchInfo.EnumObjectType = CStr(2)
        End If
        My.Forms.frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        ' This is set before the dialog is shown.
        frmShareSelection.blnNotEnumerateShare = True
        Dim blnReturn As DialogResult = DialogResult.None
        blnReturn = My.Forms.frmEnterpriseWithShares.ShowDialog()
        If blnReturn = Windows.Forms.DialogResult.OK Then
            CollectSelectedShares(My.Forms.frmEnterpriseWithShares.tvwEnterprise, False, True)
        End If
        ' Setting the My.Forms default instance to Nothing disposes it. The next ShowDialog
        ' therefore builds a fresh form.
        My.Forms.frmEnterpriseWithShares = Nothing
        ' When the input comes from the program rather than the user, no share data is gathered
        ' here and the grid keeps its rows. FinishButton is still refreshed below.
        If Not IsInputFromProgram Then
            ' Reports 222 to 225 take the per-user path. All other reports take the server path.
            If _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report223" Or _reportSelection.ReportKey = "Report224" Or _reportSelection.ReportKey = "Report225" Then

                Call ProcessSpecicUserShareInput()
            Else
                Call ProcessServerShareInput()
            End If
        End If
        ' Finish is available only while the grid holds at least one share row.
        FinishButton.Enabled = (grdFolders.Rows.Count > 0)
    End Sub
    ''' <summary>
    ''' Handles report numbers below 220. It loads the hosts for the report and gathers share paths
    ''' only when the status check says a source is missing. Then it fills the grid and refreshes
    ''' the button states.
    ''' </summary>
    Sub ProcessServerShareInput()
        Dim IReportID As Short
        ' The numeric part of the key is used, so "Report213" gives 213. A key whose remainder is
        ' not a number makes CShort throw.
        IReportID = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
        If IReportID < 220 Then
            Dim objCol As New List(Of String)
            LoadHostNamesForReport(_reportSelection.ReportKey, objCol)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' The database argument is the Access file name from DbName on the Access backend, or
            ' the SQL database name from SingleSQLDbName otherwise. The same choice is repeated
            ' for FillSharesGrid below.
            If AnySourceMissingStatus(objCol, "Reports-Enumeration-Shares", IIf((NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess), StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                ' Collection runs only after a positive status check, and always before the grid
                ' is filled from the Enumerator database.
                Call CollectSharePaths(objCol)
            End If
            Call FillSharesGrid(grdFolders, IIf((NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess), StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), _selectedShares, objCol)
            Call UpdateControlStates()
            ' cmdCancel's Enabled state follows whether any shared folder in the grid is selected.
            ' This overrides whatever UpdateControlStates set for it.
            cmdCancel.Enabled = ReportHelpers.IsAnySharedFolderSelectedInListviewBR(grdFolders)
            ' The wait cursor set above is reset here. It is only reset when the report-number
            ' test passed.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Mirrors ProcessServerShareInput for report numbers above 220. A key of exactly "Report220"
    ''' runs neither routine's body.
    ''' </summary>
    Sub ProcessSpecicUserShareInput()
        Dim IReportID As Short
        IReportID = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
        If IReportID > 220 Then
            Dim objCol As New List(Of String)
            LoadHostNamesForReport(_reportSelection.ReportKey, objCol)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If AnySourceMissingStatus(objCol, "Reports-Enumeration-Shares", IIf((NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess), StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                Call CollectSharePaths(objCol)
            End If
            Call FillSharesGrid(grdFolders, IIf((NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess), StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), _selectedShares, objCol)
            Call UpdateControlStates()
            cmdCancel.Enabled = ReportHelpers.IsAnySharedFolderSelectedInListviewBR(grdFolders)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Binds the accounts of one server to the grid, optionally limited to the account types in
    ''' strFilter. On the Access backend strDBName is the database path. On SQL Server it qualifies
    ''' the table as [strDBName].dbo.
    ''' </summary>
    Sub LoadAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next

        Dim strSQL As String = String.Empty
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' With an empty filter the query has no type condition and no ORDER BY. With a filter,
            ' rows are limited by the IN list and sorted by Account Name.
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter) Then
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName) ' added [Account Type] @ the time of filtering according to the running user definition
            Else
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter) Then
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
            Else
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If

        Dim DBCon As System.Data.OleDb.OleDbConnection = Nothing
        Dim ADA As System.Data.OleDb.OleDbDataAdapter = Nothing
        Dim DBConSQL As System.Data.SqlClient.SqlConnection = Nothing
        Dim dsData As DataSet

        Dim aSDA As System.Data.SqlClient.SqlDataAdapter
        ' The old binding is dropped first, so a failed open leaves the grid empty instead of
        ' showing a previous server's accounts.
        objgrdview.DataSource = Nothing

        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ' If ACCESS DB backend
            If ReportHelpers.OpenOLEDBConnection(DBCon, strDBName) = True Then
                ADA = New System.Data.OleDb.OleDbDataAdapter(strSQL, DBCon)

                'Pupulate a DataSet
                dsData = New DataSet
                ' The adapter opens and uses the connection already opened, and fills a table
                ' named "ResultTable". The grid binds to that table by the same name.
                ADA.Fill(dsData, "ResultTable")

                'Bind the listview to DataSet
                objgrdview.DataSource = dsData.Tables("ResultTable")
            End If
            ' The close call sits outside the open check, so it also runs when the open failed.
            ReportHelpers.CloseOLEDBConnection(DBCon)
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then ' If MSSQL DB backend
            ' The SQL connection is opened with an empty second argument. The database is chosen
            ' by the qualified table name in strSQL.
            If ReportHelpers.OpenSQLConnection(DBConSQL, "") = True Then
                aSDA = New System.Data.SqlClient.SqlDataAdapter(strSQL, DBConSQL)
                ' Populate a DataSet
                dsData = New DataSet

                aSDA.Fill(dsData, "ResultTable")
                'Bind the list view to DataSet
                objgrdview.DataSource = dsData.Tables("ResultTable")
                aSDA = Nothing

            End If
            ReportHelpers.CloseSQLConnection(DBConSQL, False)
        End If
    End Sub

    Private Sub HandleNoAction(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AllAccountsRadio.CheckedChanged

    End Sub

    ''' <summary>
    ''' Runs for each of the three radios. Switching options fires CheckedChanged on both the radio
    ''' being cleared and the one being set, so this runs twice. Both runs give the same result
    ''' because all three states are read each time.
    ''' </summary>
    Private Sub OnSourceOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AllAccountsRadio.CheckedChanged, FolderModeRadio.CheckedChanged, InheritRadio.CheckedChanged

        ' The server tree is used only in folder mode. The profile combo and its two buttons are
        ' used only with AllAccountsRadio. The permission combo and Back/Next are used only with
        ' InheritRadio.
        tvwUserListServers.Enabled = FolderModeRadio.Checked
        SettingsComboBox.Enabled = AllAccountsRadio.Checked
        SaveSettingsButton.Enabled = AllAccountsRadio.Checked
        BrowseFolderButton.Enabled = AllAccountsRadio.Checked

        PermissionComboBox.Enabled = InheritRadio.Checked
        BackButton.Enabled = InheritRadio.Checked
        NextButton.Enabled = InheritRadio.Checked
        If FolderModeRadio.Checked = True Then
            ' In folder mode cmdCancel follows whether any tree node is checked. This happens only
            ' when the tree has a selected node.
            If Not tvwUserListServers.SelectedNode Is Nothing Then
                Me.cmdCancel.Enabled = Me.HasCheckedNodes(tvwUserListServers)
            End If
        End If
        ' Both calls below may set cmdCancel again, so their results win over the tree check
        ' above.
        Call UpdateProfileState(eventSender, eventArgs)
        Call UpdateCancelButtonState(eventSender, eventArgs)
        ' Refresh is offered only when EnumerationMode is 1 and folder mode is on.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = 1 And FolderModeRadio.Checked = True Then

            RefreshToolButton.Enabled = True
        Else
            RefreshToolButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the scan-profile dialog in create-new mode, starting from the selected profile's text.
    ''' Nothing happens when the combo is empty or has no selection. Errors are logged rather than
    ''' shown.
    ''' </summary>
    Private Sub CreateProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SaveSettingsButton.Click
        Dim IProfile As String
        Dim strDefaultProfile As String
        IProfile = String.Empty
        strDefaultProfile = String.Empty
        Try
            If SettingsComboBox.Items.Count > 0 Then
                If SettingsComboBox.SelectedIndex >= 0 Then
                    IProfile = VB6.GetItemString(SettingsComboBox, SettingsComboBox.SelectedIndex)
                    ReportHelpers.InvokeScanProfileDialog(SettingsComboBox, IProfile, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, strDefaultProfile, 1)
                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception, so the log
            ' records that exception.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "Newprofile_Click_1")
        End Try
    End Sub

    ''' <summary>
    ''' Same as CreateProfile but in edit-existing mode. Entries whose item data is -1 are skipped
    ''' and open no dialog.
    ''' </summary>
    Private Sub EditProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BrowseFolderButton.Click
        Dim IProfile As String
        Dim strDefaultProfile As String
        IProfile = String.Empty
        strDefaultProfile = String.Empty
        Try
            If SettingsComboBox.Items.Count > 0 Then
                If SettingsComboBox.SelectedIndex >= 0 Then
                    If VB6.GetItemData(SettingsComboBox, SettingsComboBox.SelectedIndex) <> -1 Then
                        IProfile = VB6.GetItemString(SettingsComboBox, SettingsComboBox.SelectedIndex)
                        ReportHelpers.InvokeScanProfileDialog(SettingsComboBox, IProfile, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, strDefaultProfile, 1)
                    End If
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "Editprofile_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Also called from OnSourceOptionChanged, so profile selection can enable or disable cmdCancel
    ''' after a radio change.
    ''' </summary>
    Private Sub UpdateProfileState(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SettingsComboBox.SelectedIndexChanged

        If AllAccountsRadio.Checked = True Then
            If SettingsComboBox.Items.Count > 0 Then
                ' No selection, the placeholder text and an empty entry all count as no profile.
                ' With no radio checked here or no items, cmdCancel is left as it was.
                If Me.SettingsComboBox.SelectedItem IsNot Nothing AndAlso Me.SettingsComboBox.SelectedItem.ToString <> "--Select a Profile--" AndAlso Not Me.SettingsComboBox.SelectedItem.ToString = "" Then
                    cmdCancel.Enabled = True
                Else
                    cmdCancel.Enabled = False
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Validate the selected Hosts contains which selected shares are not scanproffile enumerated.
    ''' </summary>
    ''' <param name="objShares">Input to be filled with not scanprofile enumerated shares if any</param>
    Private Function FindUnreportedHosts(ByVal objCol As List(Of String), ByRef strReport As String, ByRef strDbPath As String, ByRef objShares As List(Of String)) As Boolean
        Dim blnVal As Boolean = False
        Dim strSID As String
        Dim strSQL As String
        Dim strTableFolder As String = String.Empty
        Dim arrHstArr As String
        Try
            FindUnreportedHosts = False
            ' Everything after the first "-" is kept, so "A-B-C" gives "B-C". With no "-", InStr
            ' returns 0, so Mid starts at 1 and the whole string is kept.
            strSID = Mid(strReport, InStr(strReport, "-") + 1) 'Strsid contains the report Id for querying the tabel for status
            If objCol.Count > 0 Then
                For Each arrHstArr In objCol
                    If Not String.IsNullOrEmpty(arrHstArr) Then
                        'Query the (BRtblStatus) for data
                        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ' Access uses prefix & "tblStatus". SQL Server uses prefix &
                            ' "BRtblStatus", both with the GetSQLTablesName prefix.
                            strTableFolder = ""
                        Else
                            strTableFolder = "BR"
                        End If
                        strSQL = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTableFolder & "tblStatus] where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & arrHstArr) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strSID)
                        If ReportHelpers.HasData(strSQL, strDbPath) = False Then
                            FindUnreportedHosts = True
                            If Not String.IsNullOrEmpty(arrHstArr) Then
                                If Not objShares.Contains(arrHstArr) Then objShares.Add(arrHstArr)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "HostSelChangedForObjectEnumeration_Profile")
        End Try
    End Function
    ''' <summary>
    ''' Points the shared data handler at the Reports resource and the user-groups enumeration tab.
    ''' With at least one host, it also checks the Enumerator database or SQL tables for the active
    ''' backend. An empty list changes only the handler settings.
    ''' </summary>
    Private Sub PrepareEnumerationTables(ByVal objCol As List(Of String))
        Dim intIndex As Short
        Dim strSrvArr() As String = Nothing
        Dim strSrv As String = String.Empty
        Dim strSrvName As String
        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        Dim objTempEnum As New NTFSChangeAuditorAnalyser.Enumerator
        ' The temporary Enumerator shares StartupModule's data handler object, so the tab set
        ' above is the one it sees.
        objTempEnum.GObj_DataHandler = StartupModule.GObj_DataHandler
        intIndex = 0
        If objCol.Count > 0 Then
            ReDim strSrvArr(objCol.Count - 1)
        End If
        If objCol.Count > 0 Then
            Dim arrHstArr As String
            For Each arrHstArr In objCol
                strSrv = arrHstArr
                strSrvName = strSrv
                ' Host names lose any domain prefix the same way as in FillSharesGrid, so
                ' "CORP\FS01" is stored as "FS01".
                If InStr(strSrvName, "\") <> 0 Then
                    strSrvName = Mid(strSrvName, InStr(strSrvName, "\") + 1)
                End If
                strSrvArr(intIndex) = strSrvName
                intIndex = intIndex + 1
            Next
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If
        objTempEnum = Nothing
        strSrvArr = Nothing
    End Sub

    ''' <summary>
    ''' Builds the quoted, comma-separated account-type list used in the IN clause of
    ''' LoadAllAccountsListToListView. The global and local group values come from the check boxes'
    ''' display text.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef Listvw As ListView, ByRef objList As List(Of String), ByRef strFilter As String)

        On Error Resume Next
        strFilter = vbNullString
        If chkUser.CheckState = CheckState.Checked Then
            ' With User and a global-group box captioned "Global Group" checked, the list reads
            ' "'User','Global Group',". The check below removes the final comma.
            strFilter = strFilter & "'User',"
        End If
        If chkGlobalGroup.CheckState = CheckState.Checked Then
            strFilter = strFilter & "'" & chkGlobalGroup.Text & "'" & ","
        End If
        If chkLocalGroup.CheckState = CheckState.Checked Then
            strFilter = strFilter & "'" & chkLocalGroup.Text & "'" & ","
        End If
        ' No box checked leaves strFilter empty, which makes the account query drop its type
        ' condition.
        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter) = False Then
            strFilter = Strings.Left(strFilter, Len(strFilter) - 1)
        End If
        UpdateRemoveButtonState()
    End Sub

End Class
End Namespace
