' Supports a scan-loading form. It checks list entries by lowercase key, adds labelled root nodes
' to trees, and runs a user and group enumeration for one server that has no status record yet. It
' also fills a tree with saved scan profiles and reacts to the enumeration-mode options and the AD
' computer-type checkboxes. Collect checks the status table, then resolves credentials from the
' domain, the server and a session dialog if needed. It then sets up the enumeration object for
' the active back end, runs it, and releases everything in Finally. The checkbox handlers keep the
' IsAD* flags in step with the checkboxes, and the option handler reads those flags back when AD
' mode is chosen.
Imports System.ComponentModel
Imports System.Security.Principal
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.Utilities
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports ComputerBrowser.AppHelpers

Namespace NTFSSuiteDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits Form

    ''' <summary>
    ''' Looks the item up by the lowercased name, so this only matches items whose keys were stored
    ''' in lowercase. An empty name returns False without a lookup. Under On Error Resume Next, a
    ''' lookup that raises an error also leaves the default False.
    ''' </summary>
    Public Function ListItemPresent(ByRef objListView As ListView, ByRef strAccountName As String) As Boolean
        On Error Resume Next
        If Not ISEmpty(strAccountName) Then
            ' Clears any earlier error so that Err.Number reflects only this lookup.
            Err.Clear()
            If Not objListView.Items(LCase(strAccountName)) Is Nothing And Err.Number = 0 Then
                ListItemPresent = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Adds a root node with an empty key and an "Enterprise - " label. Four internal names are
    ''' matched case-insensitively to fixed captions, so "users" gives "Enterprise - USERS AND
    ''' GROUPS". Any other name is uppercased, so "shares" gives "Enterprise - SHARES". Returns
    ''' False when the tree is Nothing, the name is blank or an error is logged.
    ''' </summary>
    Public Function AddRootTreeNode(ByRef objTreeview As TreeView, strInternalResourceName As String, ByRef RootNodeReference As TreeNode, Optional ByVal strNodeImage As Object = "net") As Boolean
        On Error GoTo L1
        ' Reset first so the caller gets Nothing whenever no node is added.
        RootNodeReference = Nothing
        If Not objTreeview Is Nothing And Not ISEmpty(Trim(strInternalResourceName)) Then
            'Add the domain node to the treeview.
            If UCase(strInternalResourceName) = UCase("SystemInfos") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("SystemInfo"), strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Registrys") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Registry"), strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Users") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Users and Groups"), strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Resources") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Shares and Resources"), strNodeImage)
            Else
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase(strInternalResourceName), strNodeImage)
            End If
            AddRootTreeNode = True
        End If
L0:
        Exit Function
L1:
        NTFSSecurityManagementSuiteCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddRootTreeNode")
        AddRootTreeNode = False
        ' Resuming at L0 clears the error state before the function exits with False.
        Resume L0
    End Function
    ''' <summary>
    ''' Queues at most one server, varServers, and only if the status table has no
    ''' "Enumeration-UserGroups" row for it. If such a row exists, iIndex stays -1 and the function
    ''' returns before any enumeration runs.
    ''' </summary>
    Public Function Collect(ByRef varServers As String, ByRef strDomainName As String, ByVal AppDatapath As String, ByVal ErrorLogFilePath As String) As Boolean
        Dim iCount As Short
        Dim iIndex As Short
        Dim objARKInfo As Object
        Dim objConnection As Object = Nothing
        Dim rsAccounts As Object = Nothing
        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing
        Dim strStatusTable As String = String.Empty
        Dim strServers() As String = Nothing
        Dim strPasswords() As String = Nothing
        Dim strUserNames() As String = Nothing
        Try
            Dim strPassword, strUserName As String
            Dim objSession As Object
            Collect = True
            iIndex = -1
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer Then
                ' The SQL Server status table name carries the configured table prefix, while the
                ' Access back end uses a plain table name.
                strStatusTable = "[" & GetSQLTablesName() & "Enumerationtblstatus]"
            Else
                strStatusTable = "[tblstatus]"
            End If
            ' Src is stored with a UNC prefix, so server FS01 is looked for as \\FS01. The
            ' database argument is the enumeration file path for Access or the SQL database name
            ' otherwise.
            If Not HasData("Select [ReportStatus] from " & strStatusTable & " where [Src] = " & Quotes("\\" & varServers) & " And [ReportName] = " & Quotes("Enumeration-UserGroups"), CStr(IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, CurrentPath(ENUMERATION, True), GetSQLDBName()))) Then
                iIndex = iIndex + 1
                ' All three arrays are sized to index 0, so the loop below makes a single
                ' enumeration call with matching server, user and password.
                ReDim strServers(iIndex)
                ReDim strUserNames(iIndex)
                ReDim strPasswords(iIndex)
                strServers(iIndex) = varServers
                strUserName = String.Empty
                strPassword = String.Empty
                ' Domain credentials are tried first. The server's own entry is looked up only
                ' when either the user name or the password comes back empty.
                GetUserNamePasswordForDomain(strDomainName, strUserName, strPassword)
                If String.IsNullOrEmpty(strUserName) Or String.IsNullOrEmpty(strPassword) Then
                    GetUserNamePasswordForDomain(varServers, strUserName, strPassword)
                End If
                Dim dlgResult As DialogResult = Nothing
                ' If the NetBIOS domain name cannot be read with these credentials, a session
                ' dialog created by ProgID asks for the server's logon. Cancel ends Collect with
                ' nothing enumerated.
                If Not NTFSSecurityManagementSuiteCommon.Utilities.GetNetBiosDomainName(varServers, strUserName, strPassword, "", True, Nothing, "") Then
                    objSession = CreateObject("NTFSSECURITYMANAGEMENTSUITE.frmSession")
                    With objSession
                        .lblServerName.Text = varServers
                        dlgResult = .ShowDialog()
                        .Dispose()
                        If dlgResult = DialogResult.Cancel Then
                            Exit Function
                        End If
                        ' Credentials are read again for the server after the dialog closes,
                        ' replacing whatever was resolved before.
                        GetUserNamePasswordForDomain(varServers, strUserName, strPassword)
                    End With
                Else
                    ' The server lookup also runs on success, so its result is the one stored
                    ' whenever it returns values.
                    GetUserNamePasswordForDomain(varServers, strUserName, strPassword)
                End If
                strUserNames(iIndex) = strUserName
                strPasswords(iIndex) = strPassword
            End If
            If iIndex = -1 Then Exit Function
            objARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            objARKInfo.bstrInteractive = "Y"
            ' Errors from the enumeration component go to the suite's common log file.
            objARKInfo.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objARKInfo.IsMDB = True
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer Then
                ' "where 1=2" returns no rows, opening empty recordsets that carry only the table
                ' layout for the component to write into. Any open that fails ends Collect before
                ' enumeration starts.
                If Not GetSQLRecordSet(objConnection, rsAccounts, GetSQLDBName(), "Select * from [" & GetSQLTablesName() & "EnumerationtblAllAccounts] where 1=2") Then Exit Function
                If Not GetSQLRecordSet(objConnection, rsStatus, GetSQLDBName(), "Select * from [" & GetSQLTablesName() & "EnumerationtblStatus] where 1=2") Then Exit Function
                If Not GetSQLRecordSet(objConnection, rsErrorInfo, GetSQLDBName(), "Select * from [" & GetSQLTablesName() & "EnumerationtblError] where 1=2") Then Exit Function
                objARKInfo.IsMDB = False
                objARKInfo.rsSQLConnct = rsAccounts
                objARKInfo.rsStatus = rsStatus
                objARKInfo.rsErrorInfo = rsErrorInfo
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess Then
                objARKInfo.IsMDB = True
            End If
            ' Each server is passed with its own credentials from the same index of the parallel
            ' arrays.
            For iCount = 0 To UBound(strServers)
                objARKInfo.EnumerateObjectsEx(strServers(iCount), "Enumeration-UserGroups", CurrentPath(ENUMERATION, True), strUserNames(iCount), strPasswords(iCount))
            Next
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Collect")
        Finally
            ' Finally also runs on every Exit Function above, so the recordsets and the connection
            ' opened so far are closed on every path.
            objARKInfo = Nothing
            strServers = Nothing
            CloseRecordsetEx(rsAccounts)
            CloseRecordsetEx(rsStatus)
            CloseRecordsetEx(rsErrorInfo)
            CloseDBConnectionEx(objConnection)
        End Try
    End Function
    ''' <summary>
    ''' Builds a "SCAN USER" root holding one child per saved profile. All children share the key
    ''' and tag "UserList", which marks them as profile nodes. When no profile is found, the root
    ''' gets a single placeholder child telling the user to configure profiles instead.
    ''' </summary>
    Private Sub LoadSavedUserProfileNodes(ByRef tvwUserList As TreeView)
        Dim Child_Node As TreeNode
        Dim strProfileName As String
        Dim lstAccountProfiles As New List(Of String)
        ' Restored to the default cursor in Finally, whether loading succeeds or throws.
        Cursor.Current = Cursors.WaitCursor
        Try
            If GetSavedUserProfiles(lstAccountProfiles) = True Then
                If lstAccountProfiles.Count > 0 Then
                    ' The root is created only once, so reloading adds children under the existing
                    ' root.
                    If Not tvwUserList.Nodes.ContainsKey("SCAN USER") Then
                        tvwUserList.Nodes.Add("SCAN USER", "Scan Profiles (Users/Groups)")
                        tvwUserList.Nodes.Item("SCAN USER").ImageKey = "dots"
                        tvwUserList.Nodes.Item("SCAN USER").SelectedImageKey = "dots"
                        tvwUserList.Nodes.Item("SCAN USER").NodeFont = New Drawing.Font("Tahoma", 8, FontStyle.Bold)
                        tvwUserList.Nodes.Item("SCAN USER").Text = tvwUserList.Nodes.Item("SCAN USER").Text & String.Empty
                    End If
                    For Each strProfileName In lstAccountProfiles
                        If tvwUserList.Nodes.ContainsKey("SCAN USER") Then
                            Child_Node = tvwUserList.Nodes.Item("SCAN USER").Nodes.Add("UserList", strProfileName)
                            Child_Node.Tag = "UserList"
                            Child_Node.ImageKey = "unchecked1"
                            Child_Node.SelectedImageKey = "unchecked1"
                        End If
                    Next
                End If
            Else
                Child_Node = tvwUserList.Nodes.Add("SCAN USER", "Scan Profiles (Users/Groups)")
                Child_Node.ImageKey = "dots"
                Child_Node.SelectedImageKey = "dots"
                Child_Node.NodeFont = New Drawing.Font("Tahoma", 8, FontStyle.Bold)
                Child_Node.Text = Child_Node.Text & String.Empty
                Child_Node.NodeFont = New Drawing.Font(Control.DefaultFont, FontStyle.Bold)
                Child_Node.Nodes.Add("User", "<No Users and Groups Profile found. Configure using Scan Profiles Manager.>")
                Child_Node.Nodes.Item("User").ImageKey = "dots"
                Child_Node.Nodes.Item("User").SelectedImageKey = "dots"
            End If
            ' Expands the "SCAN USER" node of the form's tvwUserListServers tree when that tree
            ' has one.
            If tvwUserListServers.Nodes.ContainsKey("SCAN USER") Then tvwUserListServers.Nodes.Item("SCAN USER").Expand()
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExitingUserprofiles")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' The list is cleared before loading, so afterwards it holds only the names from this read.
    ''' Returns True only when at least one profile name was loaded; an exception is logged and
    ''' gives False.
    ''' </summary>
    Public Function GetSavedUserProfiles(ByRef lstAccountProfiles As List(Of String)) As Boolean
        Dim Value1 As Boolean = False
        Dim objUserProfile As UserProfile
        Try
            objUserProfile = New UserProfile
            lstAccountProfiles.Clear()
            objUserProfile.AppPath = NTFSSecurityManagementSuiteCommon.CurrentPath("", False)
            objUserProfile.ErrorLogFileName = NTFSSecurityManagementSuiteCommon.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objUserProfile.GetSavedUserProfile(lstAccountProfiles)
            If lstAccountProfiles.Count > 0 Then
                Value1 = True
            Else
                Value1 = False
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSavedUserProfiles")
        End Try
        Return Value1
    End Function
    ''' <summary>
    ''' Handles both mode options. The server tree is cleared and refilled for whichever option is
    ''' now checked. Net-browser mode disables the AD filters. AD mode re-enables them and restores
    ''' their checked states from the IsAD* flags before switching the enumeration mode.
    ''' </summary>
    Private Sub OnNetBrowserCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAD.CheckedChanged, optNetBrowser.CheckedChanged
        Try
            tvwUserListServers.Nodes.Clear()
            If optNetBrowser.Checked = True Then
                EnumerationMode = ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                chkADDomainControllers.Enabled = False
                chkADServers.Enabled = False
                chkADWorkstations.Enabled = False
                btnAddDomains.Enabled = False
            ElseIf optAD.Checked = True Then
                chkADDomainControllers.Enabled = True
                chkADServers.Enabled = True
                chkADWorkstations.Enabled = True
                btnAddDomains.Enabled = True
                ' Setting Checked raises the checkbox handlers below, which write the same value
                ' back to the flags.
                chkADWorkstations.Checked = IsADWorkstations
                chkADServers.Checked = IsADServers
                chkADDomainControllers.Checked = IsADDomainControllers
                EnumerationMode = ADEnumerationMode.ADModeEnumeration
            End If
            FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
            tvwUserListServers.TopNode.Expand()
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "optNetBrowser_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors the checkbox into IsADDomainControllers so the choice is kept while net-browser mode
    ''' has the checkbox disabled.
    ''' </summary>
    Private Sub OnDomainControllersCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADDomainControllers.CheckedChanged
        If chkADDomainControllers.Checked = True Then
            IsADDomainControllers = True
        Else
            IsADDomainControllers = False
        End If
    End Sub
    ''' <summary>
    ''' Same mirroring for IsADServers.
    ''' </summary>
    Private Sub OnServersCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADServers.CheckedChanged
        If chkADServers.Checked = True Then
            IsADServers = True
        Else
            IsADServers = False
        End If
    End Sub
    ''' <summary>
    ''' Same mirroring for IsADWorkstations.
    ''' </summary>
    Private Sub OnWorkstationsCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADWorkstations.CheckedChanged
        If chkADWorkstations.Checked = True Then
            IsADWorkstations = True
        Else
            IsADWorkstations = False
        End If
    End Sub
    ''' <summary>
    ''' Runs when a node of tvwScanProfiles collapses, setting _isScanning and clearing _isUpdating.
    ''' </summary>
    Private Sub OnTreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
    Handles tvwScanProfiles.AfterCollapse
        _isScanning = True
        _isUpdating = False
    End Sub
End Class
End Namespace
