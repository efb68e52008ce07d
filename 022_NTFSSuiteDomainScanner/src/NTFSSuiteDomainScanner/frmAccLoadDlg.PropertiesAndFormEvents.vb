' Defines the properties and event handlers of a dialog where the user checks servers in one of
' two tree views and confirms with OK. Expanding a node in tvwUserListServers does most of the
' work. Nodes are told apart by Tag and ImageKey. The server name and a domain taken from an
' ancestor node are passed to Collect, and the result is recorded in ServerName, ReferenceTreeNode
' and ISScanProfile. Then either a status-updater process named AddAllWKAccounts or one of the
' list-view loaders runs. OK saves the enumeration mode chosen by the radio buttons to the
' settings file before closing, Cancel closes without saving, and Load resets two flags and runs
' the network-shares handler.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSAuditor.Analyser.Common
Imports Microsoft.Win32
Imports System.IO
Imports System.Net.NetworkInformation
Imports Pelvera.Windows.Application.UI
Imports System.DirectoryServices
Namespace NTFSSuiteDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared, so one value is common to every instance of the dialog and outlives each one; the
    ''' handlers here do not read it.
    ''' </summary>
    Public Shared blnNotEnumerateProfile As Boolean = False
    ''' <summary>
    ''' Chooses which tree OnOkClicked checks: 0 picks tvwUserListServers, and any other value, for
    ''' example 1, picks tvwScanProfiles.
    ''' </summary>
    Public Property SelectedButtonIndex As Integer

    ''' <summary>
    ''' Stored in _selectedProfile; the expand handler assigns it the text of the server node being
    ''' expanded.
    ''' </summary>
    Public Property ServerName As String
        Get
            Return _selectedProfile
        End Get
        Set(ByVal value As String)
            _selectedProfile = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _rootNode and set by the expand handler to the node just expanded.
    ''' </summary>
    Public Property ReferenceTreeNode As System.Windows.Forms.TreeNode
        Get
            Return _rootNode
        End Get
        Set(ByVal value As System.Windows.Forms.TreeNode)
            _rootNode = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _isCancelled; the expand handler sets it False for share-tagged server nodes and
    ''' True for scanserver nodes.
    ''' </summary>
    Public Property ISScanProfile As Boolean
        Get
            Return _isCancelled
        End Get
        Set(ByVal value As Boolean)
            _isCancelled = value
        End Set
    End Property

    ''' <summary>
    ''' Wrapper over _currentSelection; none of these handlers reads or writes it.
    ''' </summary>
    Public Property SelectedOption As String
        Get
            Return _currentSelection
        End Get
        Set(ByVal value As String)
            _currentSelection = value
        End Set
    End Property

    Private Sub OnOkClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim ssSelectedNodes As TreeView
        ' IIf returns Object, so the assignment to a TreeView relies on late binding; both
        ' arguments are controls, so evaluating both is harmless.
        ssSelectedNodes = IIf(SelectedButtonIndex = 0, tvwUserListServers, tvwScanProfiles)
        If HasCheckedServerNodes(ssSelectedNodes) = True Then
            ' If neither radio button is checked, EnumerationMode keeps its previous value, and
            ' that value is what gets saved below.
            If optNetBrowser.Checked = True Then
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
            ElseIf optAD.Checked = True Then
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
            End If
            ' The settings call comes before DialogResult is set, so the caller sees OK only after
            ' it returns; the file is SQLServerDetails.xml under the Settings folder, and the
            ' remaining values come from ADConnectionManager.
            mGlob.CheckandCreateDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, True)
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        Else
            ' Nothing is saved, and the dialog stays open until a server node is checked or Cancel
            ' is pressed.
            MessageBox.Show("Select at least one user/group account.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub OnCancelClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            _isSearching = False
            _isLoadingProfiles = False
            ' Runs the network-shares click handler with the load's own sender and arguments; any
            ' exception is logged under frmAccLoadDlg_Load instead of stopping the form from
            ' opening.
            OnNetworkSharesClick(sender, e)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmAccLoadDlg_Load")
        End Try

    End Sub

    Private Sub OnTreeViewAfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterCollapse
        ' The collapse and expand handlers set these two flags to opposite values, so after either
        ' event exactly one of them is True.
        _isScanning = True
        _isUpdating = False
    End Sub

    Private Sub OnTreeViewAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim objCurrentNode As System.Windows.Forms.TreeNode
        objCurrentNode = e.Node
        _isScanning = False
        _isUpdating = True
        ' From here on, runtime errors are skipped and execution continues with the following
        ' statement, so a failure such as reading FirstNode on a childless node does not end the
        ' handler before the cursor is reset.
        On Error Resume Next
        Me.Cursor = Cursors.WaitCursor
        ' Nodes with image key net get no further work here, and the wait cursor is undone before
        ' leaving.
        If objCurrentNode.ImageKey = "net" Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        ' A first child with the torch image triggers FillTreeWithComputersEXForShares for this
        ' node; DoEvents then lets the form process pending messages before the check state is
        ' examined.
        If objCurrentNode.FirstNode.ImageKey = "torch" Then
            FillTreeWithComputersEXForShares(tvwUserListServers, objCurrentNode, False, "unchecked", "", True)
            Application.DoEvents()
            ' For a node that was checked, KeyboardInputIgnored is cleared, the check is flipped
            ' to False, and HandleNodeMouseClick is called with a synthetic click (no button, zero
            ' clicks, position 0,0); the inner test is true for either value.
            If objCurrentNode.Checked = True Then
                If objCurrentNode.Checked = True Or objCurrentNode.Checked = False Then
                    KeyboardInputIgnored = False
                    objCurrentNode.Checked = IIf(objCurrentNode.Checked = True, False, True)
                    HandleNodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objCurrentNode, MouseButtons.None, 0, 0, 0))
                End If
            End If
        End If

        ' Server nodes are loaded only while their first child carries SHARE_TAG, and that child
        ' is removed by key first, so this block runs again only if another SHARE_TAG child comes
        ' first.
        If objCurrentNode.Tag = "server" And objCurrentNode.FirstNode.Tag = SHARE_TAG Then
            objCurrentNode.Nodes.RemoveByKey(SHARE_TAG)
            Dim strServername, strDomain, strTemp As String

            ' The domain is the grandparent's text, with the parent being a group tagged DC_KEY,
            ' WK_KEY or SC_KEY. For example, server FS01 under a WK_KEY node under DOMAINA gives
            ' Collect("FS01", "DOMAINA", ...). With no grandparent the domain is empty, and a
            ' parent with any other tag means nothing is collected.
            If objCurrentNode.Tag = "server" Then
                strServername = objCurrentNode.Text
                If objCurrentNode.Parent IsNot Nothing Then
                    If objCurrentNode.Parent.Tag = DC_KEY Then
                        If objCurrentNode.Parent.Parent IsNot Nothing Then
                            strDomain = String.Empty
                            If objCurrentNode.Parent.Parent IsNot Nothing Then
                                strDomain = objCurrentNode.Parent.Parent.Text
                            End If
                            Me.Collect(strServername, strDomain, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = strServername
                            ReferenceTreeNode = objCurrentNode
                            ISScanProfile = False
                            ' The three properties are set before StartProcess receives this form,
                            ' and the work is named by the string AddAllWKAccounts for every
                            ' parent tag, DC_KEY included.
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                        Else
                            strDomain = String.Empty
                            If objCurrentNode.Parent.Parent IsNot Nothing Then
                                strDomain = objCurrentNode.Parent.Parent.Text
                            End If
                            Me.Collect(strServername, strDomain, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = strServername
                            ReferenceTreeNode = objCurrentNode
                            ISScanProfile = False
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                        End If
                    ElseIf objCurrentNode.Parent.Tag = WK_KEY Then
                        strTemp = String.Empty
                        If objCurrentNode.Parent.Parent IsNot Nothing Then
                            strTemp = objCurrentNode.Parent.Parent.Text
                        End If
                        Me.Collect(strServername, strTemp, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = strServername
                        ReferenceTreeNode = objCurrentNode
                        ISScanProfile = False
                        objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                    ElseIf objCurrentNode.Parent.Tag = SC_KEY Then
                        strTemp = String.Empty
                        If objCurrentNode.Parent.Parent IsNot Nothing Then
                            strTemp = objCurrentNode.Parent.Parent.Text
                        End If
                        Me.Collect(strServername, strTemp, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = strServername
                        ReferenceTreeNode = objCurrentNode
                        ISScanProfile = False
                        objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                    End If
                End If
            End If
            Application.DoEvents()
        End If
        ' Scanserver nodes are reloaded on every expand, with no first-child test. Unlike share
        ' servers, the domain comes from the parent node's own text and ISScanProfile is True.
        If objCurrentNode.Tag = "scanserver" Then
            objCurrentNode.Nodes.RemoveByKey(USER_TAG)
            Dim strServerName, strDomainName, strTemp As String
            If objCurrentNode.Tag = "scanserver" Then
                strServerName = objCurrentNode.Text
                If objCurrentNode.Parent IsNot Nothing Then
                    If objCurrentNode.Parent.Tag = DC_KEY Then
                        If objCurrentNode.Parent IsNot Nothing Then
                            strDomainName = objCurrentNode.Parent.Text
                            ServerName = strServerName
                            Me.Collect(strServerName, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ReferenceTreeNode = objCurrentNode
                            ISScanProfile = True
                            ' Parents tagged DC_KEY go to AddDCAllAccountsListToListView and all
                            ' others to AddAllWksAccountsListToListView. The database argument is
                            ' the local ENUMERATION file path when the back end is MS Access, and
                            ' otherwise the SQL database name.
                            AddDCAllAccountsListToListView(objCurrentNode, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName()), True)
                        Else
                            strTemp = String.Empty
                            If objCurrentNode.Parent IsNot Nothing Then
                                strTemp = objCurrentNode.Parent.Text
                            End If
                            Me.Collect(strServerName, strTemp, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = strServerName
                            ReferenceTreeNode = objCurrentNode
                            ISScanProfile = True
                            AddAllWksAccountsListToListView(objCurrentNode, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName()), True)
                        End If
                    ElseIf objCurrentNode.Parent.Tag = WK_KEY Then
                        strTemp = String.Empty
                        If objCurrentNode.Parent IsNot Nothing Then
                            strTemp = objCurrentNode.Parent.Text
                        End If
                        Me.Collect(strServerName, strTemp, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = strServerName
                        ReferenceTreeNode = objCurrentNode
                        ISScanProfile = True
                        AddAllWksAccountsListToListView(objCurrentNode, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName()), True)
                    Else
                        strTemp = String.Empty
                        If objCurrentNode.Parent IsNot Nothing Then
                            strTemp = objCurrentNode.Parent.Text
                        End If
                        Me.Collect(strServerName, strTemp, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = strServerName
                        ReferenceTreeNode = objCurrentNode
                        ISScanProfile = True
                        AddAllWksAccountsListToListView(objCurrentNode, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName()), True)
                    End If
                End If
            End If
            Application.DoEvents()
        End If
        ' Expanding the scan root enumerates users for each server node beneath it.
        If objCurrentNode.Tag = ROOT_SCAN Then
            TraverseEachServerNodeAndEnumerateUsers(objCurrentNode)
        End If
        Me.Cursor = Cursors.Default

    End Sub

End Class
End Namespace
