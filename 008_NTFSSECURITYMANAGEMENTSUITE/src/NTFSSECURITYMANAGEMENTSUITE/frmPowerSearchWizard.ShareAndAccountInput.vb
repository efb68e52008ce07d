Imports System.IO
Imports System.Data.OleDb
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing.Printing
Imports NTFSSecurityManagementSuiteCommon
Imports System.Data.SqlClient
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits Form

#Region " Private Variables "


#End Region

    ''' <summary>
    ''' To fill Share List 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadSharesIntoListView(ByRef objgrdview As ListView, ByRef strDBName As String, ByRef SharesColl As Collection, ByVal ServerNameList As List(Of String), ByVal strImportedDBName As String)
        On Error Resume Next
        Dim conLocalDB As Object = Nothing
        Dim rsLocalDB As Object = Nothing
        Dim ServerName As String
        Dim strServNameList As String = String.Empty
        If ServerNameList IsNot Nothing Then
            If ServerNameList.Count > 0 Then
                For Each Item As String In ServerNameList
                    ServerName = Item
                    If InStr(ServerName, "\") <> 0 Then
                        ServerName = Mid(ServerName, InStr(ServerName, "\") + 1)
                    End If
                    strServNameList += NTFSSecurityManagementSuiteCommon.mGlob.Quotes(("\\" & ServerName)) & ","
                Next
            End If
        End If
        If Len(strServNameList) <> 0 Then
            strServNameList = "(" & Microsoft.VisualBasic.Left(strServNameList, Len(strServNameList) - 1) & ")"
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conLocalDB = CreateObject("ADODB.Connection")
                If ReportHelpers.OpenConnection(conLocalDB, strDBName) Then
                    rsLocalDB = CreateObject("ADODB.Recordset")
                    If ReportHelpers.OpenRecordSet(rsLocalDB, "Select * from [tblShares] where [ServerName] in " & strServNameList, conLocalDB, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                        While Not rsLocalDB.EOF
                            Call AddShareRow(GridFolderList, rsLocalDB("Share Path").Value, _selectedShares, rsLocalDB("DomainName").value)
                            rsLocalDB.MoveNext()
                        End While
                        Call ReportHelpers.CloseRecordset(rsLocalDB, True)
                    End If
                    Call ReportHelpers.CloseConnection(conLocalDB)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                If ReportHelpers.OpenDBConnectionEx(conLocalDB, strDBName) Then
                    If mGlob.OpenRecordsetEx(conLocalDB, rsLocalDB, ("Select * from [" & ADConnectionManager.GetSQLTablesName & strImportedDBName & "tblShares] where [ServerName] in " & strServNameList)) Then
                        While Not rsLocalDB.EOF
                            Call AddShareRow(GridFolderList, rsLocalDB("Share Path").Value, _selectedShares, rsLocalDB("DomainName").value)
                            rsLocalDB.MoveNext()
                        End While
                        Call ReportHelpers.CloseRecordsetEx(rsLocalDB)
                    End If
                    Call ReportHelpers.CloseDBConnectionEx(conLocalDB)
                End If
            End If
        End If
        If GridFolderList.Rows.Count > 0 Then GridFolderList.Rows(0).Selected = True
    End Sub

#Region "Enterprise Selection"

    ''' <summary>
    ''' Add hosts list to hosts grid 
    ''' </summary>
    Private Sub OnSelectEnterpriseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddServer.Click
        On Error Resume Next
        ReportHelpers.IsInputAlreadyGiven = True
        _searchInfo.IsPermissionsReport = True

        _searchInfo.ReportID = _reportSelection.ReportKey


        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _reportSelection.ReportKey
        _searchInfo.IsSearchReport = True

        _searchInfo.HostSelectionDescriptionType = 2

        If _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report211" Or _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = 1
        Else
            _searchInfo.EnumObjectType = 2
        End If

        Global.My.Forms.frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        Global.My.Forms.frmEnterpriseWithShares.blnNotEnumerateShare = True
        Dim blnResult2 As DialogResult
        blnResult2 = New DialogResult
        blnResult2 = Global.My.Forms.frmEnterpriseWithShares.ShowDialog
        If blnResult2 = DialogResult.OK Then
            CollectSelectedShares(Global.My.Forms.frmEnterpriseWithShares.tvwEnterprise, False, True)
        End If
        Global.My.Forms.frmEnterpriseWithShares = Nothing
        If Not IsInputFromProgram Then
            If _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report223" Or _reportSelection.ReportKey = "Report224" Or _reportSelection.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If
        cmdCancel.Enabled = (GridFolderList.Rows.Count > 0 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(GridFolderList))
        SaveButton.Enabled = GridFolderList.Rows.Count > 0
        UpdateButtonStates()
    End Sub
#End Region

#Region "Share Selection"

    ''' <summary>
    ''' load shares
    ''' </summary>
    Private Sub OnSelectShareFoldersClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim blnSharesFoundForSelectedServers As Boolean = False
        Dim blnResult As DialogResult = New DialogResult
        On Error Resume Next
        _searchInfo.IsPermissionsReport = True
        _searchInfo.IsSearchReport = True
        _searchInfo.ReportID = _reportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _reportKey
        _searchInfo.IsSearchLoaded = IsSearchLoaded
        _searchInfo.ReferenceGridView = GridFolderList
        If IsSearchLoaded = True Then
            _searchInfo.TempReportName = SearchReportName
            _searchInfo.SearchReportName = SearchReportName
        Else
            _searchInfo.TempReportName = TempReportName
        End If

        _searchInfo.EnumObjectType = "Reports-Enumeration-Shares"

        _searchInfo.HostSelectionDescriptionType = 2
        Dim frmShareFolderSelection As frmShareFolderSelection = New frmShareFolderSelection()

        frmShareFolderSelection.OBJReportInfo = _searchInfo
        blnResult = frmShareFolderSelection.ShowDialog()

        If blnResult = DialogResult.OK Then
            Me._selectedShares = frmShareFolderSelection.colSharedFoldersInfo
            GridFolderList.Rows.Clear()
            If _selectedShares.Count = 0 Then
                blnSharesFoundForSelectedServers = True
            Else
                blnSharesFoundForSelectedServers = False
            End If
            Call CollectSelectedShares(frmShareFolderSelection.SharesTree, False, blnSharesFoundForSelectedServers)

            Exit Sub
        ElseIf blnResult = DialogResult.Cancel Then
            If _selectedShares.Count = 0 Then
                blnSharesFoundForSelectedServers = True
            Else
                blnSharesFoundForSelectedServers = False
            End If
            Call CollectSelectedShares(frmShareFolderSelection.SharesTree, True, blnSharesFoundForSelectedServers)
            Me._selectedShares = frmShareFolderSelection.colSharedFoldersInfo

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Process Load Server Path Selection Input
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessServerShareInput()
        Dim intSearchReports As Short
        intSearchReports = Replace(_reportKey, "Report", "", 1)
        If intSearchReports < 220 Then
            Dim List As List(Of String) = New List(Of String)
            Call LoadHostsForTask(_reportKey, List)
            Cursor.Current = Cursors.WaitCursor
            If HasPendingReportStatus(List, "Reports-Enumeration-Shares", _
                                   IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), _
                                   StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                LoadSharesFromPaths(List)
            End If
            UpdateButtonStates()
            cmdCancel.Enabled = (GridFolderList.Rows.Count > 0 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(GridFolderList))
            Cursor.Current = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Process Specific Users Search Steps
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessSpecicUserShareInput()
        If _selectedShares Is Nothing Then _selectedShares = New Collection()
        Dim intSearchReports As Short
        intSearchReports = Replace(_reportKey, "Report", "", 1)
        If intSearchReports > 220 Then

            Dim List As New List(Of String)
            If IsSearchLoaded = False Then
                LoadHostsForTask(TempReportName, List)
            Else
                LoadHostsForTask(SearchReportName, List)
            End If
            Cursor.Current = Cursors.WaitCursor
            If HasPendingReportStatus(List, "Reports-Enumeration-Shares", _
                                   IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), _
                                   StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                LoadSharesFromPaths(List)
            End If
            UpdateButtonStates()
            cmdCancel.Enabled = (GridFolderList.Rows.Count > 0 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(GridFolderList))
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' To Load All Accounts List and Sever Values
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadAllAccountsListToListView(ByVal dcQuery As String, ByRef objgrdview As DataGridView, ByRef ServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim rsACLACCESS As OleDbDataAdapter = Nothing
        Dim conOLEDB As OleDbConnection
        Dim rsOLEDB As OleDbDataAdapter
        Dim cnSql As SqlConnection = Nothing
        Dim rsSql As SqlDataAdapter = Nothing
        Dim rsSQLACL As SqlDataAdapter
        Dim dsALL As DataSet
        Dim strQuery As String = String.Empty
        Dim strData() As String
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter) Then
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(("\\" & ServerName))
            Else
                strData = {"Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = ", NTFSSecurityManagementSuiteCommon.mGlob.Quotes(("\\" & ServerName)), " And [Account Type] in (", strFilter, ") order by [Account Name]"}
                strQuery = String.Concat(strData)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter) Then
                strData = {"Select [Account Name],[Account Type],[ServerName] from [", strDBName, "].dbo.[", ADConnectionManager.GetSQLTablesName, "EnumerationtblAllAccounts] where [ServerName] = ", NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)}
                strQuery = String.Concat(strData)
            Else
                strData = {"Select [Account Name],[Account Type],[ServerName] from [", strDBName, "].dbo.[", ADConnectionManager.GetSQLTablesName, "EnumerationtblAllAccounts] where [ServerName] = ", NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName), " And [Account Type] in (", strFilter, ") order by [Account Name]"}
                strQuery = String.Concat(strData)
            End If
        End If

        conOLEDB = Nothing
        rsOLEDB = Nothing
        rsACLACCESS = Nothing
        cnSql = Nothing
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(conOLEDB, strDBName) Then
                rsOLEDB = New OleDbDataAdapter(strQuery, conOLEDB)
                rsACLACCESS = New OleDbDataAdapter(dcQuery, conOLEDB)
                dsALL = New DataSet()
                rsOLEDB.Fill(dsALL, "ResultTable")
                rsACLACCESS.Fill(dsALL, "ResultTable")
                objgrdview.DataSource = dsALL.Tables("ResultTable")

            End If
            ReportHelpers.CloseOLEDBConnection(conOLEDB)
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If ReportHelpers.OpenSQLConnection(cnSql, "") Then
                    rsSql = New SqlDataAdapter(strQuery, cnSql)
                    rsSQLACL = New SqlDataAdapter(dcQuery, cnSql)
                    dsALL = New DataSet()
                    rsSql.Fill(dsALL, "ResultTable")
                    rsSQLACL.Fill(dsALL, "ResultTable")
                    objgrdview.DataSource = dsALL.Tables("ResultTable")
                    rsSql = Nothing
                End If
                ReportHelpers.CloseSQLConnection(cnSql, False)

            End If
        End If

    End Sub

    Private Sub OnNoOpClick(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Function FindServersWithoutStatus(ByVal ListofServerNames As List(Of String), ByRef strShareName As String, ByRef strDBName As String, ByRef ServerNames As List(Of String), ByVal ImportedDataBaseName As String) As Boolean
        Dim blnValue As Boolean
        Dim Server As String
        Try
            blnValue = False
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ImportedDataBaseName = String.Empty
            End If

            Server = Mid(strShareName, InStr(strShareName, "-") + 1)

            If ListofServerNames.Count > 0 Then

                For Each ServerName As String In ListofServerNames
                    If Not String.IsNullOrEmpty(ServerName) Then
                        Dim strQry As String = "Select * from [" & ADConnectionManager.GetSQLTablesName() & ImportedDataBaseName & "tblStatus] where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
                        strQry = strQry & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(Server)
                        If ReportHelpers.HasData(strQry, strDBName) = False Then
                            blnValue = True

                            If (Not String.IsNullOrEmpty(ServerName)) Then
                                Dim svalue As String = ServerName
                                If Not ServerNames.Contains(svalue) Then
                                    ServerNames.Add(svalue)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "HostSelChangedForObjectEnumeration_Profile")
        End Try
        Return blnValue

    End Function

    Private Sub PrepareServerShares(ByVal ListofServerNames As List(Of String))
        Dim intRowCount As Short
        Dim objEnumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim ServerName As String
        Dim Servername1 As String
        Dim ArryResNames() As String = Nothing
        Servername1 = String.Empty
        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

        objEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
        objEnumerator.GObj_DataHandler = StartupModule.GObj_DataHandler
        intRowCount = 0
        If ListofServerNames.Count > 0 Then
            ReDim ArryResNames(ListofServerNames.Count - 1)
        End If
        For Each Item As String In ListofServerNames
            Servername1 = Item
            ServerName = Servername1
            If InStr(ServerName, "\") <> 0 Then
                ServerName = Mid(ServerName, InStr(ServerName, "\") + 1)
            End If
            ArryResNames(intRowCount) = ServerName
            intRowCount = intRowCount + 1
        Next
        If ListofServerNames.Count > 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If
        objEnumerator = Nothing
        ArryResNames = Nothing
    End Sub

    Private Sub BuildAccountTypeFilter(ByRef objgrdview As DataGridView, ByRef ListofServerNames As List(Of String), ByRef strFilter As String, ByVal bPowerSearchUsers As Boolean, ByVal bPowerSearchLocalGrps As Boolean, ByVal bPowerSearchGlobalGrps As Boolean)
        On Error Resume Next
        Dim strDBName As String = ""
        If bPowerSearchUsers = True Then
            strDBName = strDBName & "'User',"
        End If
        If bPowerSearchLocalGrps = True Then
            strDBName = strDBName & "'Local Group ',"
        End If
        If bPowerSearchGlobalGrps = True Then
            strDBName = strDBName & "'Global Group',"
        End If
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDBName) Then strDBName = Microsoft.VisualBasic.Left(strDBName, Len(strDBName) - 1)

        Call ResetFilterState()
    End Sub

    ''' <summary>
    ''' To Load All Accounts List and Sever Values
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim conOLEDB As OleDbConnection
        Dim rsOLEDB As OleDbDataAdapter
        Dim cnSql As SqlConnection = Nothing
        Dim rsSql As SqlDataAdapter = Nothing
        Dim dsALL As DataSet
        Dim strQuery As String = ""
        Dim strData() As String
        Dim strServerNames As String = String.Empty
        Dim lstServerValues As New List(Of String)
        For Each servername1 As String In Servernames

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strServerNames = strServerNames & "@srv" & lstServerValues.Count & ","
            Else
                strServerNames = strServerNames & "?,"
            End If
            lstServerValues.Add("\\" & servername1)
        Next

        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strServerNames) Then strServerNames = Microsoft.VisualBasic.Left(strServerNames, Len(strServerNames) - 1)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter) Then
                strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strServerNames & ")"
            Else
                strData = {"Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (", strServerNames, ")  And [Account Type] in (", strFilter, ") order by [Account Name]"}
                strQuery = String.Concat(strData)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter) Then
                strData = {"Select distinct [Account Name],[Account Type],[ServerName] from [", strDBName, "].dbo.[", ADConnectionManager.GetSQLTablesName, "EnumerationtblAllAccounts] where [ServerName] in ( ", strServerNames, ")"}
                strQuery = String.Concat(strData)
            Else
                strData = {"Select distinct [Account Name],[Account Type],[ServerName] from [", strDBName, "].dbo.[", ADConnectionManager.GetSQLTablesName, "EnumerationtblAllAccounts] where [ServerName] in (", strServerNames, ")  And [Account Type] in (", strFilter, ") order by [Account Name]"}
                strQuery = String.Concat(strData)
            End If
        End If

        conOLEDB = Nothing
        rsOLEDB = Nothing
        cnSql = Nothing
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(conOLEDB, strDBName) Then
                rsOLEDB = New OleDbDataAdapter(strQuery, conOLEDB)
                For Each strServerValue As String In lstServerValues
                    rsOLEDB.SelectCommand.Parameters.AddWithValue("?", strServerValue)
                Next
                dsALL = New DataSet()
                rsOLEDB.Fill(dsALL, "ResultTable")
                objgrdview.DataSource = dsALL.Tables("ResultTable")

            End If
            ReportHelpers.CloseOLEDBConnection(conOLEDB)
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If ReportHelpers.OpenSQLConnection(cnSql, "") Then
                    rsSql = New SqlDataAdapter(strQuery, cnSql)
                    For intParam As Integer = 0 To lstServerValues.Count - 1
                        rsSql.SelectCommand.Parameters.AddWithValue("@srv" & intParam, lstServerValues(intParam))
                    Next
                    dsALL = New DataSet()
                    rsSql.Fill(dsALL, "ResultTable")
                    objgrdview.DataSource = dsALL.Tables("ResultTable")
                    rsSql = Nothing
                End If
                ReportHelpers.CloseSQLConnection(cnSql, False)

            End If
        End If

    End Sub

    ''' <summary>
    ''' add account in list view
    ''' </summary>
    Private Sub OnAddAccountClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim blnValidAccnt As Boolean
        Dim strAcntName As String
        Dim strAcntName2 As String = String.Empty
        strAcntName = Trim(AccountTextBox.Text)
        If Not String.IsNullOrEmpty(strAcntName) Then
            blnValidAccnt = ReportHelpers.IsValidAccountNameForPermissionReport(strAcntName)
        End If
        If blnValidAccnt Then
            If ReportHelpers.ListItemPresentBR(GridSearchResults, strAcntName) = False Then
                GridSearchResults.Rows.Add(LCase(strAcntName))
                AccountTextBox.Text = String.Empty
            Else
                MessageBox.Show(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strAcntName) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Enter a valid account name in domain \account name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        If GridSearchResults.Rows.Count > 0 Then GridSearchResults.Rows(0).Selected = True
        If AccountTextBox.Enabled Then AccountTextBox.Focus()

        Call ResetFilterState()
        cmdCancel.Enabled = GridSearchResults.Rows.Count > 0
    End Sub
End Class
End Namespace
