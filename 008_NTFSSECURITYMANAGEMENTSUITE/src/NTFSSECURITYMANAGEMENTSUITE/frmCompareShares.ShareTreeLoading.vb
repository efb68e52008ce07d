' Fills the share comparison form's tree views on demand and loads saved share lists from the
' Access or SQL Server back end. Nodes start with placeholder children keyed "#FOLDER#", "#SHARE#"
' or "#USER_NAME#", or with a "torch" first child. The expand handler reads each node's ImageKey
' and Tag, strips those placeholders and replaces them with real computers, shares or folders.
' Form fields carry state between handlers: the collapse and expand handlers set _isBusy and
' _isCheckChangePending, and folder enumeration uses _currentNode, _currentFolderName, _lastPath
' and _folderListingFailed. The file also has the add-domain dialog, share profile defaults and
' the tree's cursor handling.
#Region "Imports"
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Permissions
Imports System.ServiceModel
Imports System.Security.Principal
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports NTFSSECURITYMANAGEMENTSUITE
Imports System.Activities
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSuiteDomainScanner
Imports NtfsSecurityReports


#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs opposite to expanding a "Shares" node, which sets _isBusy False and
    ''' _isCheckChangePending True; any collapse marks the form busy and drops a pending check
    ''' change.
    ''' </summary>
    Private Sub OnReportTreeAfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ReportTree.AfterCollapse
        _isBusy = True
        _isCheckChangePending = False
    End Sub


    ''' <summary>
    ''' Builds an SQL IN list of quoted UNC server names and passes each matching tblShares row to
    ''' AddShareToDomainNode with the caller's check state and scan flag. Exceptions are logged and
    ''' the function still returns.
    ''' </summary>
    Private Function LoadSharesToTreeView(ByVal lstServerNames As List(Of String), ByVal objParentNode As TreeNode, ByVal strDatabasePath As String, ByVal strTablePrefix As String, ByVal blnCheckState As Boolean, ByVal blnIsScan As Boolean) As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strServerName As String = String.Empty
        Dim strServerList As String = String.Empty
        Dim strItem As String
        Try
            If lstServerNames IsNot Nothing AndAlso lstServerNames.Count > 0 Then
                For Each strItem In lstServerNames
                    strServerName = strItem
                    ' Only the text after the first backslash is kept, so "CORP\FS01" becomes
                    ' "FS01" and then "\\FS01" before quoting; a name with no backslash is used as
                    ' it is.
                    If InStr(strServerName, "\") <> 0 Then
                        strServerName = Mid(strServerName, InStr(strServerName, "\") + 1)
                    End If
                    strServerList = strServerList & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName) & ","
                Next
            End If
            ' A null or empty server list leaves strServerList empty, so no database is opened and
            ' colSharedFoldersInfo keeps its earlier contents.
            If Len(strServerList) <> 0 Then
                ' Each entry is added with a trailing comma, so two servers give "a,b," and this
                ' removes the last comma to leave "a,b".
                If strServerList.EndsWith(",") Then
                    strServerList = strServerList.Remove(Len(strServerList) - 1, 1)
                End If
                ' The collection is reset here, after the list is known to be non-empty and before
                ' either back end is queried.
                colSharedFoldersInfo = New Collection()
                ' The Access path reads the unprefixed [tblShares]. The SQL Server path builds the
                ' table name from GetSQLTablesName plus strTablePrefix. Both use late-bound ADODB
                ' objects created from ProgIDs.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objConnection = CreateObject("ADODB.Connection")
                    If ReportHelpers.OpenConnection(objConnection, strDatabasePath) Then
                        objRecordset = CreateObject("ADODB.Recordset")
                        ' The cursor is forward-only and read-only, which is enough for a single
                        ' pass that moves to the next record after each row.
                        If ReportHelpers.OpenRecordSet(objRecordset, "Select * from [tblShares] where [ServerName] in (" & strServerList & ")", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                            Do While Not objRecordset.EOF
                                ' Each column value is converted with CStr before the call.
                                AddShareToDomainNode(CStr(objRecordset("DomainName").Value), CStr(objRecordset("ServerName").Value), CStr(objRecordset("Share Path").Value), objParentNode, blnCheckState, blnIsScan)
                                objRecordset.MoveNext()
                            Loop
                            ReportHelpers.CloseRecordset(objRecordset, True)
                        End If
                        ReportHelpers.CloseConnection(objConnection)
                    End If
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer AndAlso ReportHelpers.OpenDBConnectionEx(objConnection, strDatabasePath) Then
                    If mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTablePrefix & "tblShares] where [ServerName] in (" & strServerList & ")") Then
                        Do While Not objRecordset.EOF
                            AddShareToDomainNode(CStr(objRecordset("DomainName").Value), CStr(objRecordset("ServerName").Value), CStr(objRecordset("Share Path").Value), objParentNode, blnCheckState, blnIsScan)
                            objRecordset.MoveNext()
                        Loop
                        ReportHelpers.CloseRecordsetEx(objRecordset)
                    End If
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "LoadSharesToTreeView")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Handles lazy loading of the node that was just expanded. The checks run in order, and each
    ''' one matches on ImageKey, Tag or the first child's marker, so a single expand can trigger
    ''' more than one branch.
    ''' </summary>
    Private Sub OnReportTreeAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ReportTree.AfterExpand
        _currentNode = e.Node
        Dim strSelectedComputerName As String = String.Empty
        _lastPath = String.Empty
        Dim strComputerName As String = ""
        Dim strServerDomainName As String = ""
        Dim strUserName As String = ""
        Dim objOwner As Object = Nothing
        Dim strDomainName As String

        ' Removes one trailing backslash, so "\\FS01\" becomes "\\FS01". Only the ScanShares
        ' branch reads this value, when it parses the UNC path.
        strDomainName = Trim(_currentNode.Text)
        If Strings.Right(strDomainName, 1) = "\" Then
            strDomainName = Mid(strDomainName, 1, Len(strDomainName) - 1)
        End If
        If _currentNode.ImageKey = "Shares" Then
            _isCheckChangePending = True
            _isBusy = False
        End If
        ' Nodes with the "net" image are never populated.
        If _currentNode.ImageKey = "net" Then
            Exit Sub
        End If

        ' A "torch" first child marks a domain whose computers have not been listed yet.
        ' _fillUnchecked chooses between unchecked computer nodes and checked "greencomputer"
        ' nodes.
        If _currentNode.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" & _currentNode.Text & "' domain..."
            If _fillUnchecked Then
                ReportHelpers.FillTreeWithComputersEXForShares(ReportTree, _currentNode, False, "unchecked", "", True, True, False)
            Else
                ReportHelpers.FillTreeWithComputersEXForShares(ReportTree, _currentNode, True, "greencomputer", "", True, True, False)
            End If
            ' DoEvents lets the status text paint before it is cleared.
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""

            ' When this branch runs, the node's check state is flipped and passed through
            ' HandleNodeMouseClick as a synthetic click with no mouse button. _hostCheckPending is
            ' cleared first.
            If _currentNode.Checked AndAlso
          _currentNode.Checked Or Not _currentNode.Checked Then
                _hostCheckPending = False
                _currentNode.Checked = IIf(_currentNode.Checked = True, False, True)
                HandleNodeMouseClick(ReportTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(_currentNode, MouseButtons.None, 0, 0, 0))

            End If


        End If

        ' VB's And evaluates both operands. The FirstNode tag is therefore read for every
        ' ShareList node, even when the first check fails.
        If _currentNode.ImageKey = "ShareList" And
           _currentNode.FirstNode.Tag = "#FOLDER#" Then
            If _currentNode.Nodes.ContainsKey("#FOLDER#") = True Then _currentNode.Nodes("#FOLDER#").Remove()
            strSelectedComputerName = _currentNode.Text


            ' A "torch" marker is shown while saved shares for the computer are read through
            ' GetSavedShareFolders and added by AddSharesFromProfile.
            If _currentNode.Nodes.ContainsKey("Searching shares...") = False Then
                _currentNode.Nodes.Add("Searching shares...", "Searching shares...", "torch", "torch")
            End If
            If Not String.Equals(strSelectedComputerName, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                Dim objCollectionToAppendShares As List(Of ShareDomainWrapper) = New List(Of ShareDomainWrapper)()
                ReportHelpers.GetSavedShareFolders(strSelectedComputerName, objCollectionToAppendShares)
                AddSharesFromProfile(objCollectionToAppendShares)

            End If
            ' The marker is removed only if it is still the first child with the "torch" image, so
            ' a node placed ahead of it stops the removal.
            If _currentNode.Nodes.Item(0).Text = "Searching shares..." And _currentNode.Nodes.Item(0).ImageKey = "torch" Then
                _currentNode.Nodes.Item(0).Remove()
            End If

        End If

        ' The enumeration dialog runs only while the placeholder is present, with the node Name as
        ' the folder path. The icon changes only if enumeration succeeded, and the placeholder
        ' stays when listing the folder failed, so a later expand tries again. Exit Sub keeps
        ' folder nodes out of the server checks below.
        If _currentNode.ImageKey = "Folder" Or _currentNode.ImageKey = "File" Then
            If _currentNode.Nodes.ContainsKey("#FOLDER#") = True Then
                _currentFolderName = _currentNode.Name
                _lastPath = _currentFolderName
                _folderListingFailed = False
                ShowEnumerationDialog()
                If IsDirectoryEnumerated = True Then
                    _currentNode.ImageKey = "Openfolder"
                    _currentNode.SelectedImageKey = "Openfolder"
                End If

                If Not _folderListingFailed Then _currentNode.Nodes.Item("#FOLDER#").Remove()
            Else
                ' A folder with no placeholder has already been listed, so only its icon changes.
                _currentNode.ImageKey = "Openfolder"
                _currentNode.SelectedImageKey = "Openfolder"
            End If
            Exit Sub
        End If
        ' ScanShares nodes hold a UNC path in their text. Shares are enumerated only when a
        ' computer name can be taken from that path and a non-empty domain is resolved for it. The
        ' form's window handle is passed to the domain lookup.
        If _currentNode.Tag = "ScanShares" AndAlso _
                 _currentNode.FirstNode.Tag = "#FOLDER#" Then
            If _currentNode.Nodes.ContainsKey("#FOLDER#") = True Then _currentNode.Nodes("#FOLDER#").Remove()
            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strDomainName, strComputerName) = True Then
                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, _
                                           Nothing, Nothing, True, Me.Handle.ToInt32(), strServerDomainName, strUserName, objOwner) = True AndAlso Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strServerDomainName) Then
                    _currentFolderName = _currentNode.Text
                    ShowEnumerationDialog()
                    Application.DoEvents()
                    My.Forms.MainForm.msg.Text = ""
                    ' Stops here when the enumeration dialog left the node with no children, so
                    ' the server checks below never see an empty node.
                    If IsNothing(_currentNode.FirstNode) Then Exit Sub
                End If
            End If
        End If
        ' Server nodes sit two levels under their domain, so the grandparent's text forms the
        ' "DOMAIN\server" key, for example "CORP" and "FS01" give "CORP\FS01". Both placeholders
        ' are removed before the lookup, so a later expand does not repeat it.
        If _currentNode.Tag = "server" AndAlso _currentNode.FirstNode.Tag = "#SHARE#" Then
            If _currentNode.Nodes.ContainsKey("#SHARE#") = True Then _currentNode.Nodes("#SHARE#").Remove()
            If _currentNode.Nodes.ContainsKey("#USER_NAME#") = True Then _currentNode.Nodes("#USER_NAME#").Remove()
            My.Forms.MainForm.msg.Text = "Searching shares in" & "Workstations " & "'" & _currentNode.Text & "' ..."
            ProcessManualUserServerInput(_currentNode.Parent.Parent.Text & "\" & _currentNode.Text, True, _currentNode, False)
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If

        ' Scan-server nodes take their prefix from the direct parent and pass True as the last
        ' argument, where the server branch above passes False. Unlike that branch, this one does
        ' not require a placeholder to be present.
        If _currentNode.Tag = "scanserver" Then
            If _currentNode.Nodes.ContainsKey("#SHARE#") = True Then _currentNode.Nodes("#SHARE#").Remove()
            If _currentNode.Nodes.ContainsKey("#USER_NAME#") = True Then _currentNode.Nodes("#USER_NAME#").Remove()
            My.Forms.MainForm.msg.Text = "Searching shares in" & "Workstations " & "'" & _currentNode.Text & "' ..."
            ProcessManualUserServerInput(_currentNode.Parent.Text & "\" & _currentNode.Text, True, _currentNode, True)
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If



        ' Expanding a scan root walks every descendant and enumerates shares for each scan-server
        ' node it finds.
        If _currentNode.Tag = "rootscan" And _currentNode.ImageKey = "Shares" Then
            Call TraverseEachServerNodeAndEnumerateShares(_currentNode)
        End If

    End Sub

    ''' <summary>
    ''' Goes through the root's direct children. Each "scanserver" child has its placeholders
    ''' removed and its shares enumerated, and then every child is handed to
    ''' TraverseSubNodeAndEnumerateShares to handle its whole subtree. Errors are logged and end the
    ''' walk.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateShares(ByRef RootNode As TreeNode)
        Dim TreeNode As TreeNode
        Try
            If RootNode.Nodes.Count > 0 Then
                For Each TreeNode In RootNode.Nodes
                    If TreeNode.Tag = "scanserver" Then
                        If TreeNode.Nodes.ContainsKey("#SHARE#") = True Then TreeNode.Nodes("#SHARE#").Remove()
                        If TreeNode.Nodes.ContainsKey("#USER_NAME#") = True Then TreeNode.Nodes("#USER_NAME#").Remove()
                        My.Forms.MainForm.msg.Text = "Searching shares in" & "Workstations " & "'" & TreeNode.Text & "' ..."
                        ProcessManualUserServerInput(TreeNode.Parent.Text & "\" & TreeNode.Text, True, TreeNode, True)
                        Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""

                    End If
                    Call TraverseSubNodeAndEnumerateShares(TreeNode)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "LoadSharesToTreeView")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first recursion: the node itself is handled first, then each child in turn, so the
    ''' recursion depth equals the subtree's depth. Shares are loaded before the loop over children
    ''' begins.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateShares(ByRef SubNode As TreeNode)

        If SubNode.Tag = "scanserver" Then
            If SubNode.Nodes.ContainsKey("#SHARE#") = True Then SubNode.Nodes("#SHARE#").Remove()

            If SubNode.Nodes.ContainsKey("#USER_NAME#") = True Then SubNode.Nodes("#USER_NAME#").Remove()
            My.Forms.MainForm.msg.Text = "Searching shares in" & "Workstations " & "'" & SubNode.Text & "' ..."
            ' The key is the parent's text, a backslash and this node's text, the same form the
            ' scan-server branch of the expand handler builds.
            ProcessManualUserServerInput(SubNode.Parent.Text & "\" & SubNode.Text, True, SubNode, True)
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""

        End If
        Dim TreeNode As TreeNode
        If SubNode.Nodes.Count > 0 Then
            For Each TreeNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateShares(TreeNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reuses the enumeration dialog in Create mode to add a domain. Saved connections are reloaded
    ''' into the configuration grid only when the dialog returns OK, but the domain tree is rebuilt
    ''' in every case.
    ''' </summary>
    Private Sub OnAddDomainClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Try
            Dim frmAddNewDomain As New NTFSSecurityManagementSuiteCommon.frmEnumeration
            frmAddNewDomain.Text = "Add domain"
            frmAddNewDomain.lblDescription.Text = "The Domain name will be used to retrieve computers present in a domain. Enter domain name and user account to connect to the domain."
            frmAddNewDomain.lblDomainName.Text = "      Domain Name: "
            frmAddNewDomain.lblDomainName.Location = New System.Drawing.Point(25, 64)

            frmAddNewDomain.OperationMode = NTFSSecurityManagementSuiteCommon.frmEnumeration.Mode.Create
            If frmAddNewDomain.ShowDialog() = DialogResult.OK Then

                NTFSSecurityManagementSuiteCommon.ADConnectionManager.LoadExistingConnection(frmConfigurationSettings.PermissionsGrid)
            End If

            Call ReportHelpers.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, False, False, "unchecked", False)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The parameter is ByRef, so when Nothing is passed the caller gets back the new instance
    ''' created here, with its defaults filled in.
    ''' </summary>
    Public Sub ResetPreviousItems(ByRef objUserProfileInfoObject As ShareProfileInfo)
        Try
            If IsNothing(objUserProfileInfoObject) = True Then
                objUserProfileInfoObject = New ShareProfileInfo
            End If
            objUserProfileInfoObject.OperationMode = 0
            objUserProfileInfoObject.ProfileName = String.Empty
            objUserProfileInfoObject.ErrorLogFile = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objUserProfileInfoObject.AppPath = mGlob.CurrentPath("", False)
            ' DatabasePath points to the local SavedShareProfile.dat for Access and to the SQL
            ' database name otherwise. MDBDatabasePath always points to the local file, whichever
            ' back end is in use.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objUserProfileInfoObject.DatabasePath = System.IO.Path.Combine(mGlob.CurrentPath("", False), "SavedShareProfile.dat")
            Else
                objUserProfileInfoObject.DatabasePath = ADConnectionManager.GetSQLDBName()
            End If

            objUserProfileInfoObject.MDBDatabasePath = System.IO.Path.Combine(mGlob.CurrentPath("", False), "SavedShareProfile.dat")
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "ResetPreviousItems")
        End Try
    End Sub
    ''' <summary>
    ''' Restores the default cursor when the pointer leaves the tree.
    ''' </summary>
    Private Sub OnScanProfilesMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportTree.MouseLeave

        Try
            ReportTree.Cursor = Cursors.Default
        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "tvwScanProfiles_MouseLeave")
        End Try

    End Sub

    Private Sub OnScanProfilesMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ReportTree.MouseMove

        Try
            ' Only the text of the second root node is checked, not the node under the pointer. If
            ' the tree has fewer than two root nodes, the exception is caught and logged and the
            ' cursor stays as it was.
            If ReportTree.Nodes.Item(1).Text = "Add new profile" Then
                ReportTree.Cursor = Cursors.Hand
            Else
                ReportTree.Cursor = Cursors.Default
            End If
        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "tvwScanProfiles_MouseMove")
        End Try

    End Sub

End Class
End Namespace
