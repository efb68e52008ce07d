Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    Private Sub FillShareGrid(ByRef objgrd As DataGridView, ByRef strDBName As String, ByRef ColLegendList As Collection, ByVal ServerList As List(Of String))

        On Error Resume Next
        Dim rs As Object = Nothing
        Dim cn As Object = Nothing
        Dim strServerName As String
        Dim strFilter As String = ""
        Dim SearchServerName As String

        If ServerList IsNot Nothing Then
            If ServerList.Count > 0 Then
                For Each strServerName In ServerList
                    SearchServerName = strServerName
                    If InStr(SearchServerName, "\") <> 0 Then
                        SearchServerName = Mid(SearchServerName, InStr(SearchServerName, "\") + 1)
                    End If
                    strFilter = strFilter & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & SearchServerName) & ","
                Next
            End If
        End If
        If Len(strFilter) Then
            strFilter = "(" & Microsoft.VisualBasic.Left(strFilter, Len(strFilter) - 1) & ")"
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cn = CreateObject("ADODB.Connection")
                If ReportHelpers.OpenConnection(cn, strDBName) Then
                    rs = CreateObject("ADODB.Recordset")
                    If ReportHelpers.OpenRecordSet(rs, "Select * from [tblShares] where [ServerName] in " & strFilter, cn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) = True Then
                        Do While Not rs.EOF
                            AddSharedFolderRow(FolderGrid, rs("Share Path").Value, _sharedFoldersCollection, rs("DomainName").value)
                            rs.MoveNext
                        Loop
                        ReportHelpers.CloseRecordset(rs, True)
                    End If
                    ReportHelpers.CloseConnection(cn)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If ReportHelpers.OpenDBConnectionEx(cn, strDBName) Then
                    If mGlob.OpenRecordsetEx(cn, rs, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblShares] where [ServerName] in " & strFilter) = True Then
                        Do While Not rs.eof
                            AddSharedFolderRow(FolderGrid, rs("Share Path").Value, _sharedFoldersCollection, rs("DomainName").value)
                            rs.MoveNext
                        Loop
                        ReportHelpers.CloseRecordsetEx(rs)
                    End If
                    ReportHelpers.CloseDBConnectionEx(cn)
                End If
            End If
        End If
        If FolderGrid.Rows.Count > 0 Then FolderGrid.Rows(0).Selected = True
    End Sub
    Private Sub OnSelectSharesClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddServer.Click

        On Error Resume Next
        ReportHelpers.IsInputAlreadyGiven = True
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _reportSelection.ReportKey
        _searchInfo.EnableApplyToOption = False

        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _reportSelection.ReportKey
        _searchInfo.HostSelectionDescriptionType = NTFSSecurityManagementSuiteCommon.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection
        If _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report211" Or _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = CStr(1)
        Else
            _searchInfo.EnumObjectType = CStr(2)
        End If

        Global.My.Forms.frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        Dim dlgResult As DialogResult
        dlgResult = Nothing
        dlgResult = Global.My.Forms.frmEnterpriseWithShares.ShowDialog()
        If dlgResult = Windows.Forms.DialogResult.OK Then
            CollectSelectedShares(Global.My.Forms.frmEnterpriseWithShares.tvwEnterprise, False, True)
        End If
        Global.My.Forms.frmEnterpriseWithShares = Nothing

        If Not (IsInputFromProgram) Then
            If (_reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report223" Or _reportSelection.ReportKey = "Report224" Or _reportSelection.ReportKey = "Report225" Or _reportSelection.ReportKey = "Report226" Or _reportSelection.ReportKey = "Report216" Or _reportSelection.ReportKey = "Report217" Or _reportSelection.ReportKey = "Report218") Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If
        _cmdEditSecurity.Enabled = FolderGrid.Rows.Count > 1
    End Sub
    Public Sub ProcessServerShareInput()
        Dim SelectedCriteria As Short
        Dim strServerList As List(Of String)
        SelectedCriteria = Replace(_reportSelection.ReportKey, "Report", "")
        If SelectedCriteria < 220 Then
            strServerList = New List(Of String)
            LoadHostsForReport(_reportSelection.ReportKey, strServerList)
            Cursor.Current = Cursors.WaitCursor
            If HasMissingReportStatus(strServerList, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                CollectSharesForServers(strServerList)
            End If
            FillShareGrid(FolderGrid, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), _sharedFoldersCollection, strServerList)
            UpdateShareButtonStates()
            cmdCancel.Enabled = ReportHelpers.IsAnySharedFolderSelectedInListviewBR(FolderGrid)
            Cursor.Current = Cursors.Default
        End If
    End Sub
    Public Sub ProcessSpecicUserShareInput()
        Dim SelectedCriteria As Short
        Dim strServerList As List(Of String)
        SelectedCriteria = Replace(_reportSelection.ReportKey, "Report", "")
        strServerList = New List(Of String)
        LoadHostsForReport(_reportSelection.ReportKey, strServerList)

        Cursor.Current = Cursors.WaitCursor
        If HasMissingReportStatus(strServerList, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
            CollectSharesForServers(strServerList)
        End If
        FillShareGrid(FolderGrid, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), _sharedFoldersCollection, strServerList)
        UpdateShareButtonStates()
        cmdCancel.Enabled = ReportHelpers.IsAnySharedFolderSelectedInListviewBR(FolderGrid)
        Cursor.Current = Cursors.Default
    End Sub

    Public Sub LoadAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)

        On Error Resume Next

        Dim strSQL As String = String.Empty
        Dim rs As OleDb.OleDbDataAdapter
        Dim cn As OleDb.OleDbConnection
        Dim scn As SqlClient.SqlConnection
        Dim ds As DataSet
        Dim sda As SqlClient.SqlDataAdapter
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter) Then
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
            Else
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter) Then
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
            Else
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If
        cn = Nothing : rs = Nothing : scn = Nothing
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(cn, strDBName) Then
                rs = New OleDb.OleDbDataAdapter(strSQL, cn)
                ds = New DataSet()
                rs.Fill(ds, "ResultTable")
                objgrdview.DataSource = ds.Tables("ResultTable")
            End If
            ReportHelpers.CloseOLEDBConnection(cn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenSQLConnection(scn, "") Then
                sda = New SqlClient.SqlDataAdapter(strSQL, scn)
                ds = New DataSet()
                sda.Fill(ds, "ResultTable")
                objgrdview.DataSource = ds.Tables("ResultTable")
                sda = Nothing
            End If
            ReportHelpers.CloseSQLConnection(scn, False)
        End If
    End Sub

    Private Sub HandleNoOp(sender As Object, e As EventArgs) Handles RadioOptionOne.CheckedChanged

    End Sub

    Private Sub UpdateControlStates(sender As Object, e As EventArgs) Handles RadioOptionOne.CheckedChanged, RadioOptionTwo.CheckedChanged, RadioOptionThree.CheckedChanged
        tvwUserListServers.Enabled = RadioOptionTwo.Checked
        CmbSharePermission.Enabled = RadioOptionOne.Checked
        _cmdNext.Enabled = RadioOptionOne.Checked
        _cmdBack.Enabled = RadioOptionOne.Checked
        CmbAccountType.Enabled = RadioOptionThree.Checked
        _cmdSkip.Enabled = RadioOptionThree.Checked
        _cmdRetry.Enabled = RadioOptionThree.Checked
        If RadioOptionTwo.Checked = True Then
            If Not (tvwUserListServers.SelectedNode Is Nothing) Then
                cmdCancel.Enabled = HasCheckedNode(tvwUserListServers)
            End If
        End If
        UpdateCancelEnabled(sender, e)
        UpdateCancelState(sender, e)
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration And RadioOptionTwo.Checked = True Then
            ToolBarSave.Enabled = True
        Else
            ToolBarSave.Enabled = False
        End If
    End Sub


    Private Sub OnNewProfileClick(sender As Object, e As EventArgs) Handles _cmdNext.Click
        Dim NewProfileName As String = String.Empty
        Dim strProfileName As String = String.Empty
        Try
            If CmbSharePermission.Items.Count > 0 Then
                If CmbSharePermission.SelectedIndex >= 0 Then
                    strProfileName = Support.GetItemString(CmbSharePermission, CmbSharePermission.SelectedIndex)

                    ReportHelpers.InvokeScanProfileDialog(CmbSharePermission, strProfileName, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, NewProfileName, 1)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "Newprofile_Click_1")
        End Try
    End Sub

    Private Sub OnEditProfileClick2(sender As Object, e As EventArgs) Handles _cmdBack.Click
        Dim NewProfileName As String = String.Empty
        Dim strProfileName As String = String.Empty
        Try
            If CmbSharePermission.Items.Count > 0 Then
                If CmbSharePermission.SelectedIndex >= 0 Then
                    If Support.GetItemData(CmbSharePermission, CmbSharePermission.SelectedIndex) <> -1 Then
                        strProfileName = Support.GetItemString(CmbSharePermission, CmbSharePermission.SelectedIndex)
                        ReportHelpers.InvokeScanProfileDialog(CmbSharePermission, strProfileName, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, NewProfileName, 1)
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "Editprofile_Click")
        End Try

    End Sub

    Private Sub UpdateCancelEnabled(sender As Object, e As EventArgs) Handles CmbSharePermission.SelectedIndexChanged
        If RadioOptionOne.Checked = True Then
            If CmbSharePermission.Items.Count > 0 Then
                If CmbSharePermission.SelectedItem IsNot Nothing AndAlso CmbSharePermission.SelectedItem.ToString() <> "--Select a Profile--" AndAlso CmbSharePermission.SelectedItem.ToString() <> "" Then
                    cmdCancel.Enabled = True
                Else
                    cmdCancel.Enabled = False
                End If
            End If
        End If
    End Sub

    Private Function FindMissingStatusHosts(HostList As List(Of String), ByRef strProfileName As String, ByRef strDBname As String, ByRef InvalidHostList As List(Of String)) As Boolean

        Dim strSQL As String
        Dim strHostName As String
        Dim ReportName As String
        Dim strTag As String = String.Empty
        Try
            FindMissingStatusHosts = False
            ReportName = Mid(strProfileName, InStr(strProfileName, "-") + 1)
            If HostList.Count > 0 Then
                For Each strHostName In HostList
                    If Not (String.IsNullOrEmpty(strHostName)) Then
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            strTag = ""
                        Else
                            strTag = "BR"
                        End If
                        strSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName & strTag & "tblStatus] where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strHostName) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName)
                        If Not (ReportHelpers.HasData(strSQL, strDBname)) Then
                            FindMissingStatusHosts = True
                            If Not (String.IsNullOrEmpty(strHostName)) Then
                                If Not (InvalidHostList.Contains(strHostName)) Then
                                    InvalidHostList.Add(strHostName)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "HostSelChangedForObjectEnumeration_Profile")
        End Try
    End Function
    Private Sub PrepareUserGroupEnumeration(ServerList As List(Of String))

        Dim objEnum As NTFSChangeAuditorAnalyser.Enumerator
        Dim strAllServerList() As String = Nothing
        Dim strServer As String
        Dim strServerName As String = String.Empty
        Dim intAllServers As Short

        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        'Collection will only contains the objects to be enumerated.
        objEnum = New NTFSChangeAuditorAnalyser.Enumerator
        objEnum.GObj_DataHandler = StartupModule.GObj_DataHandler

        intAllServers = 0
        If ServerList.Count > 0 Then ReDim strAllServerList(ServerList.Count - 1)
        If ServerList.Count > 0 Then
            For Each strServer In ServerList
                strServerName = strServer
                Dim strEnumServerName = strServerName
                If InStr(strEnumServerName, "\") <> 0 Then
                    strEnumServerName = Mid(strEnumServerName, InStr(strEnumServerName, "\") + 1)
                End If
                strAllServerList(intAllServers) = strEnumServerName
                intAllServers += 1
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If
        objEnum = Nothing
        strAllServerList = Nothing

    End Sub

    Private Sub BuildAccountTypeFilter(ByRef objectListView As ListView, ByRef strCollection As List(Of String), ByRef strServerName As String)

        On Error Resume Next
        Dim strFilter As String = ""
        If chkUser.CheckState = CheckState.Checked Then
            strFilter = strFilter & "'User',"
        End If
        If chkGlobalGroup.CheckState = CheckState.Checked Then
            strFilter = strFilter & "" + "'" & chkGlobalGroup.Text & "',"
        End If
        If chkLocalGroup.CheckState = CheckState.Checked Then
            strFilter = strFilter & "" + "'" & chkLocalGroup.Text & "',"
        End If
        If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter)) Then strFilter = Microsoft.VisualBasic.Left(strFilter, Len(strFilter) - 1)
        UpdateAccountListButtons()
    End Sub

End Class
End Namespace
