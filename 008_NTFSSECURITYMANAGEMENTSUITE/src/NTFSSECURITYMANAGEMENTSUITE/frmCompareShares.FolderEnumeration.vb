' Handles the share-comparison tree and fills each node's children only when the user selects it.
' A selected node's image key or tag decides what loads: servers under a domain, saved shares
' under a share list, subfolders and files under a folder, shares under a server, or every server
' under a root scan node. Placeholder children keyed "#FOLDER#", "#SHARE#" or "#USER_NAME#" mark a
' node as not yet loaded and are removed once it is filled. Folder listing runs while a progress
' dialog is open: ShowEnumerationDialog sets the dialog up, and EnumerateFolders calls GetFolders,
' which calls AddFileNodes. These methods share _currentNode, _currentFolderName,
' IsDirectoryEnumerated and _folderListingFailed. The mouse-down and key-down handlers set
' _hostCheckPending, which the click handler reads to decide whether to skip its check-count work.
Imports Microsoft.VisualBasic.PowerPacks
Imports System.IO
Imports System.ServiceModel.Channels

Imports System.DirectoryServices

Imports System.Globalization.NumberFormatInfo
Imports System.Globalization.CultureInfo
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form

    '--------------------

    '---For Folder Enumeration---
    Private _folderListingFailed As Boolean
    '-----------------------

    Private Sub OnTreeNodeSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' _currentNode must be set first because GetFolders and AddFileNodes add their children to
        ' it while the enumeration dialog is open.
        _currentNode = e.Node
        Dim szSharePath As String = String.Empty
        _lastPath = String.Empty
        Dim pszServerName As String = ""
        Dim pszRetServerName As String
        Dim pszRetDomainName As String = ""
        pszRetServerName = ""
        '-----------------------------
        Dim szPathToBeProcessed As String
        Dim objObject As Object = Nothing
        '------

        szPathToBeProcessed = Trim(_currentNode.Text)
        ' A trailing backslash is dropped, so "\\srv\share\" becomes "\\srv\share". Only the
        ' ScanShares branch uses this trimmed path, to pull out the server name.
        If Microsoft.VisualBasic.Strings.Right(szPathToBeProcessed, 1) = "\" Then
            szPathToBeProcessed = Microsoft.VisualBasic.Strings.Mid(szPathToBeProcessed, 1, Microsoft.VisualBasic.Strings.Len(szPathToBeProcessed) - 1)

        End If

        '---SkipForSharesinFiles---
        If _currentNode.ImageKey = "Shares" Then
            ' After a share node is selected, the next OnTreeNodeMouseClick on a Shares node sees
            ' this flag, clears both flags and returns without changing the check count.
            _isCheckChangePending = True
            _isBusy = False
        End If
        ' "net" nodes load nothing, so every later branch is skipped.
        If _currentNode.ImageKey = "net" Then
            Exit Sub
        End If
        '--------------------
        '---Populate Servers---
        If Not _currentNode.FirstNode Is Nothing AndAlso _currentNode.FirstNode.ImageKey = "torch" Then

            ' A first child with the "torch" image is a placeholder meaning this domain's servers
            ' have not been loaded yet.
            My.Forms.MainForm.msg.Text = "Searching servers in '" & _currentNode.Text & "' domain..."
            ' _fillUnchecked decides whether servers are added with the "unchecked" image and a
            ' False flag, or with "greencomputer" and True.
            If _fillUnchecked Then
                ReportHelpers.FillTreeWithComputersEXForShares(Me.tvwEnterprise, _currentNode, False, "unchecked", "", True, True, False)
            Else
                ReportHelpers.FillTreeWithComputersEXForShares(Me.tvwEnterprise, _currentNode, True, "greencomputer", "", True, True, False)
            End If
            ' DoEvents lets the status text repaint before it is cleared.
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
            If _currentNode.Checked = True AndAlso (_currentNode.Checked = True Or _currentNode.Checked = False) Then

                _hostCheckPending = False
                _currentNode.Checked = CBool(IIf(_currentNode.Checked = True, False, True))
                Call HandleNodeMouseClick2(tvwEnterprise, New TreeNodeMouseClickEventArgs(_currentNode, MouseButtons.None, 0, 0, 0))
            End If
        End If
        '---Populating Shares
        If _currentNode.ImageKey = "ShareList" AndAlso _currentNode.FirstNode.Tag = "#FOLDER#" Then
            ' The "#FOLDER#" placeholder is swapped for a temporary "Searching shares..." torch
            ' node while the saved shares are read.
            If _currentNode.Nodes.ContainsKey("#FOLDER#") = True Then
                _currentNode.Nodes.Item("#FOLDER#").Remove()
            End If
            szSharePath = _currentNode.Text
            If _currentNode.Nodes.ContainsKey("Searching shares...") = False Then
                _currentNode.Nodes.Add("Searching shares...", "Searching shares...", "torch", "torch")
            End If
            '----For saved DC, WSK---
            If Not (String.Equals(szSharePath, String.Empty, StringComparison.InvariantCultureIgnoreCase)) Then
                Dim colShareFolders As New List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)
                ' GetSavedShareFolders fills the list for this path, and AddSharesFromProfile adds
                ' those entries under the current node.
                ReportHelpers.GetSavedShareFolders(szSharePath, colShareFolders)
                AddSharesFromProfile(colShareFolders)
            End If
            '---------
            If _currentNode.Nodes(0).Text = "Searching shares..." And _currentNode.Nodes(0).ImageKey = "torch" Then
                _currentNode.Nodes(0).Remove()
            End If
        End If
        '---To Enumerate Folders---
        If _currentNode.ImageKey = "Folder" Or _currentNode.ImageKey = "File" Then
            ' If the placeholder is still there, this folder has not been listed yet. The node's
            ' Name holds its full path because GetFolders uses the path as the node key.
            If _currentNode.Nodes.ContainsKey("#FOLDER#") = True Then
                _currentFolderName = _currentNode.Name
                _lastPath = _currentFolderName
                ' Reset so that a failure inside GetFolders, which sets this flag, can be detected
                ' after the dialog closes.
                _folderListingFailed = False
                ShowEnumerationDialog()
                ' GetFolders and AddFileNodes set IsDirectoryEnumerated when they found at least
                ' one non-system folder or any file.
                If IsDirectoryEnumerated Then
                    _currentNode.ImageKey = "Openfolder"
                    _currentNode.SelectedImageKey = "Openfolder"
                End If
                ' If the listing failed, the placeholder stays, so selecting the node again
                ' retries the enumeration.
                If Not _folderListingFailed Then _currentNode.Nodes.Item("#FOLDER#").Remove()
            Else
                ' Nodes already listed only switch to the open-folder icon.
                _currentNode.ImageKey = "Openfolder"
                _currentNode.SelectedImageKey = "Openfolder"
            End If
            Exit Sub
        End If
        '----
        If _currentNode.Tag = "ScanShares" And _currentNode.FirstNode.Tag = "#FOLDER#" Then
            If _currentNode.Nodes.ContainsKey("#FOLDER#") = True Then
                _currentNode.Nodes.Item("#FOLDER#").Remove()
            End If

            '---Populate Share from UNC---
            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(szPathToBeProcessed, pszServerName) = True Then
                ' The domain lookup must succeed and return a non-empty domain before the UNC path
                ' is listed as a folder.
                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(pszServerName, Nothing, Nothing, True, Me.Handle.ToInt32, pszRetDomainName, pszRetServerName, objObject) = True Then
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pszRetDomainName) = False Then
                        ' ScanShares nodes hold their UNC path in Text, unlike folder nodes, which
                        ' keep it in Name.
                        _currentFolderName = _currentNode.Text
                        Call ShowEnumerationDialog()
                        Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                        ' The handler stops here when the listing added no children.
                        If IsNothing(_currentNode.FirstNode) Then
                            Exit Sub
                        End If
                    End If
                End If
            End If
            '-------
        End If
        '--------------------------

        '--------------For Workstations-------------
        If _currentNode.Tag = "server" And _currentNode.FirstNode.Tag = "#SHARE#" Then
            ' The placeholder children are removed before shares are loaded so they do not remain
            ' next to the real entries.
            If _currentNode.Nodes.ContainsKey("#SHARE#") = True Then
                _currentNode.Nodes.Item("#SHARE#").Remove()
            End If
            If _currentNode.Nodes.ContainsKey("#USER_NAME#") = True Then
                _currentNode.Nodes.Item("#USER_NAME#").Remove()
            End If
            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & _currentNode.Text & "' ..."
            ' The path is the grandparent's text and this node's text, joined by a backslash. For
            ' example, "CORP" and "PC1" give "CORP\PC1". The last argument is False for this kind
            ' of node.
            Call ProcessManualUserServerInput(_currentNode.Parent.Parent.Text & "\" & _currentNode.Text, True, _currentNode, False)
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""

        End If
        ' Unlike the server branch, scanserver nodes reload on every selection, whatever their
        ' first child is.
        If _currentNode.Tag = "scanserver" Then

            If _currentNode.Nodes.ContainsKey("#SHARE#") = True Then
                _currentNode.Nodes.Item("#SHARE#").Remove()
            End If
            If _currentNode.Nodes.ContainsKey("#USER_NAME#") = True Then
                _currentNode.Nodes.Item("#USER_NAME#").Remove()
            End If
            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & _currentNode.Text & "' ..."

            ' A scanserver's prefix comes from its direct parent rather than its grandparent, and
            ' the last argument is True.
            Call ProcessManualUserServerInput(_currentNode.Parent.Text & "\" & _currentNode.Text, True, _currentNode, True)
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""

        End If
        '-------------------------------------------
        If _currentNode.Tag = "rootscan" And _currentNode.ImageKey = "Shares" Then
            ' A root scan node that shows the Shares image enumerates shares for every server node
            ' beneath it.
            Call TraverseEachServerNodeAndEnumerateShares(_currentNode)
        End If
        '------
    End Sub

    ''' <summary>
    ''' When IgnoreKeyboardInputForNodeSelection returns False, the checkbox is flipped, a no-button
    ''' click is passed to HandleNodeMouseClick2, and the box is flipped back. The handler therefore
    ''' sees the toggled state, but the node ends as it began.
    ''' </summary>
    Private Sub OnTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = e.KeyCode
        _hostCheckPending = ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)
        If _hostCheckPending = False Then
            KeyCode = 0
            tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked = True, False, True)
            Call HandleNodeMouseClick2(tvwEnterprise, New TreeNodeMouseClickEventArgs(Me.tvwEnterprise.SelectedNode, MouseButtons.None, 0, 0, 0))
            tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked = True, False, True)
        End If
    End Sub

    Private Sub OnTreeMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' MouseButtons values are flags: Left is &H100000, Right &H200000 and Middle &H400000.
        ' Integer division by &H100000 gives 1, 2 or 4.
        Dim Button As Short = e.Button \ &H100000
        '---Right button
        If Button = 2 Then
            ' A right-click sets _hostCheckPending, so the OnTreeNodeMouseClick that follows
            ' returns at once without touching selection or counts.
            _hostCheckPending = True
        Else
            _hostCheckPending = False
        End If
    End Sub

    Private Sub OnTreeNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        ' Button is 1 for a left click and 0 for None. It is later added to or subtracted from the
        ' check count.
        Dim Button As Short = e.Button \ &H100000
        Dim nNodeToCheck As TreeNode = e.Node
        '--
        On Error Resume Next

        If _hostCheckPending = True Then
            Exit Sub
        End If

        ' On a Shares node, the first click after a selection or busy state is swallowed; it only
        ' resets the two flags.
        If nNodeToCheck.ImageKey = "Shares" Then
            If _isCheckChangePending Then
                _isCheckChangePending = False
                _isBusy = False
                Exit Sub
            End If
            '--
            If _isBusy Then
                _isBusy = False
                _isCheckChangePending = False
                Exit Sub
            End If
        End If

        tvwEnterprise.SelectedNode = nNodeToCheck
        If nNodeToCheck.ImageKey = "Shares" Then
            tvwEnterprise.SelectedNode.ImageKey = "Shares"
            tvwEnterprise.SelectedNode.SelectedImageKey = "Shares"
        End If
        If nNodeToCheck.ImageKey = "File" Then
            tvwEnterprise.SelectedNode.ImageKey = "File"
            tvwEnterprise.SelectedNode.SelectedImageKey = "File"
        End If
        If nNodeToCheck.ImageKey = "Folder" Then
            tvwEnterprise.SelectedNode.ImageKey = "Folder"
            tvwEnterprise.SelectedNode.SelectedImageKey = "Folder"

        End If
        ' And binds tighter than Or, so this reads as: server, or (scanserver with the "checked1"
        ' image).
        If nNodeToCheck.Tag = "server" Or nNodeToCheck.Tag = "scanserver" And nNodeToCheck.ImageKey = "checked1" Then

            ' A server still holding its "#SHARE#" placeholder loads its shares here, just as it
            ' would on selection.
            If nNodeToCheck.Tag = "server" AndAlso Not nNodeToCheck.FirstNode Is Nothing AndAlso nNodeToCheck.FirstNode.Tag = "#SHARE#" Then
                If nNodeToCheck.Nodes.ContainsKey("#SHARE#") = True Then
                    nNodeToCheck.Nodes.Item("#SHARE#").Remove()
                End If
                If nNodeToCheck.Nodes.ContainsKey("#USER_NAME#") = True Then
                    nNodeToCheck.Nodes.Item("#USER_NAME#").Remove()
                End If
                My.Forms.MainForm.msg.Text = "Searching shares in" & "Workstations '" & nNodeToCheck.Text & "' ..."

                Call ProcessManualUserServerInput(nNodeToCheck.Parent.Parent.Text & "\" & nNodeToCheck.Text, True, nNodeToCheck, False)
                Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If
            ' A scanserver is reloaded only while its first child is the "#USER_NAME#"
            ' placeholder.
            If nNodeToCheck.Tag = "scanserver" AndAlso Not nNodeToCheck.FirstNode Is Nothing AndAlso nNodeToCheck.FirstNode.Tag = "#USER_NAME#" Then
                If nNodeToCheck.Nodes.ContainsKey("#SHARE#") = True Then
                    nNodeToCheck.Nodes.Item("#SHARE#").Remove()
                End If
                If nNodeToCheck.Nodes.ContainsKey("#USER_NAME#") = True Then
                    nNodeToCheck.Nodes.Item("#USER_NAME#").Remove()
                End If
                My.Forms.MainForm.msg.Text = "Searching shares in" & "Workstations '" & nNodeToCheck.Text & "' ..."

                Call ProcessManualUserServerInput(nNodeToCheck.Parent.Text & "\" & nNodeToCheck.Text, True, nNodeToCheck, True)
                Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If
        End If
        If nNodeToCheck.Tag = "rootscan" And (nNodeToCheck.ImageKey = "Shares") Then
            Call TraverseEachServerNodeAndEnumerateShares(nNodeToCheck)
        End If

        ' OK is enabled only while the clicked node is a share.
        If nNodeToCheck.ImageKey = "Shares" Then
            cmdOK.Enabled = True
        Else
            cmdOK.Enabled = False
        End If

        '---For Others
        If (Not (nNodeToCheck.ImageKey = "Shares")) And ((nNodeToCheck.Tag <> "DC") And (nNodeToCheck.Tag <> "WKC")) And nNodeToCheck.Tag <> "scanserver" Then
            ' A "greencomputer" node resets the count to exactly 1. Any other node that is not a
            ' share, DC, WKC or scanserver decrements it.
            If nNodeToCheck.ImageKey = "greencomputer" Then
                _checkedNodeCount = 1
                Exit Sub

            End If
            '---
            _checkedNodeCount = _checkedNodeCount - 1
            Exit Sub
        End If

        ' Leaf nodes adjust the count by one, whatever the mouse button.
        If nNodeToCheck.GetNodeCount(False) = 0 Then
            If nNodeToCheck.Checked = True Then
                _checkedNodeCount = _checkedNodeCount + 1
            Else
                _checkedNodeCount = _checkedNodeCount - 1

            End If
            Exit Sub
        End If
        '---
        If gobjReportInfo.AllowDomainSelection Then
            ' When domain selection is allowed, the children of a server node shown as Shares take
            ' the Shares image too.
            If nNodeToCheck.Tag = "server" Or nNodeToCheck.Tag = "scanserver" Then
                If nNodeToCheck.ImageKey = "Shares" Then
                    If nNodeToCheck.Nodes.Count > 0 Then
                        Dim nd As TreeNode

                        For Each nd In nNodeToCheck.Nodes
                            nd.ImageKey = "Shares"
                        Next nd
                    End If
                End If
            End If
        End If

        '-------
        If nNodeToCheck.Checked Then
            ' The count moves by Button. A left click adds 1, while a synthetic click with
            ' MouseButtons.None gives 0 and leaves the count unchanged.
            _checkedNodeCount = _checkedNodeCount + Button
        Else
            _checkedNodeCount = _checkedNodeCount - Button
        End If

    End Sub

    Private Sub ShowEnumerationDialog()
        Try

            ' Each call builds a new controller and stores it in mobjProcessingDialog.
            ' EnumerateFolders, GetFolders and AddFileNodes check that field before reporting
            ' progress.
            mobjProcessingDialog = New ProgressDialogController
            '---

            mobjProcessingDialog.DialogCaption = "Enumerating..."
            ' The form itself is handed to the controller as its data collector, and the dialog is
            ' shown modally.
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialog
            mobjProcessingDialog.ShowDialog()
            '----
        Catch ex As Exception
            ' Failures while showing the dialog are logged and not rethrown, so OnTreeNodeSelected
            ' carries on with the current flag values.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "EnumFolderswithStatus")
        End Try
    End Sub

    '---Enumerate Folders---
    Public Sub EnumerateFolders()

        '------
        If Not (mobjProcessingDialog Is Nothing) Then
            ' The cancel button and progress bar are shown before listing starts. Cancelling is
            ' seen through ReportHelpers.isReportCancelled inside the loops.
            Call mobjProcessingDialog.ShowCancelButton(True)
            Call mobjProcessingDialog.ShowProgressBar(True)
            ' Only the last path segment appears in the message.
            Call mobjProcessingDialog.SetReportDescription("Enumerating " & Chr(34) & GetPathNameFromUNCPath(_currentFolderName) & Chr(34) & "subfolders and files. Please wait...")
            Call GetFolders()

        End If
        ' The dialog is closed after GetFolders returns, whether or not folders or files were
        ' found.
        Call mobjProcessingDialog.CloseDialog()
    End Sub
    '-----------------------------------------------------------
    Public Function GetPathNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim nStartPath As String = String.Empty
        Try

            ' For example, "\\srv\share\dir" becomes "srv\share\dir", which splits into three
            ' parts and returns "dir". A path that does not start with "\\" returns an empty
            ' string.
            If ShareFolderUNCPath.StartsWith("\\") Then
                nStartPath = ShareFolderUNCPath.Remove(0, 2)
                Dim arrPath() As String
                arrPath = Split(nStartPath, "\")
                nStartPath = arrPath(arrPath.Count - 1)
            End If
        Catch ex As Exception
            ' On error, the form's error status is set to False, and each distinct description is
            ' recorded only once.
            IsErrorFreeStatus = False
            If (ErrorDescription.Contains(Err.Description) = False) Then ErrorDescription.Add(Err.Description)
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "GetServerNameFromUNCPath")
        End Try

        Return nStartPath
    End Function
    '--------------------------------------------------------------------
    Public Sub GetFolders()

        Dim aryDirectories As String()
        Dim pnewSubFolderNode As TreeNode = Nothing
        Dim pintDirecLoop As Integer
        Dim pszDirectory As String
        Dim pdObject As DirectoryInfo

        Try

            ' A backslash is appended to the folder path, and GetDirectories returns full paths,
            ' which become the child node keys.
            aryDirectories = Directory.GetDirectories(_currentFolderName & "\")

            If aryDirectories.Length > 0 Then
                pintDirecLoop = 0
                tvwEnterprise.BeginUpdate()

                For Each pszDirectory In aryDirectories
                    pdObject = New DirectoryInfo(pszDirectory)
                    ' Folders with the System attribute are skipped entirely.
                    If (pdObject.Attributes And FileAttributes.System) <> FileAttributes.System Then
                        If Not mobjProcessingDialog Is Nothing Then
                            If NtfsSecurityReports.ReportHelpers.isReportCancelled = False Then
                                ' The full path is used as the key, so selecting this node later
                                ' sets _currentFolderName from its Name.
                                pnewSubFolderNode = _currentNode.Nodes.Add(pszDirectory, pdObject.Name, "Folder", "Folder")
                                ' Progress counts only folders actually added. For example, with 5
                                ' entries of which one is a system folder, the last call is
                                ' SetProgress(3, 5).
                                mobjProcessingDialog.SetProgress(pintDirecLoop, aryDirectories.Length)

                                pintDirecLoop = pintDirecLoop + 1
                            Else
                                ' On cancel, updating stops and the loop ends. Files are still
                                ' listed afterwards by AddFileNodes.
                                tvwEnterprise.EndUpdate()
                                Exit For
                            End If
                        End If
                        ' Each new folder gets a "#FOLDER#" placeholder, so it shows as expandable
                        ' and OnTreeNodeSelected knows to list it when selected.
                        If pnewSubFolderNode.Nodes.ContainsKey("#FOLDER#") = False Then
                            pnewSubFolderNode.Nodes.Add("#FOLDER#", "Searching for Folder").Tag = "#FOLDER#"
                            pnewSubFolderNode.Nodes.Item("#FOLDER#").ImageKey = "Folder"
                        End If

                        ' The flag becomes True once any non-system folder is seen.
                        IsDirectoryEnumerated = True
                    End If
                Next
                tvwEnterprise.EndUpdate()
            Else
                ' When there are no folders the flag is False, but AddFileNodes can still set it
                ' to True if files exist.
                IsDirectoryEnumerated = False
            End If
            '---FILES
            AddFileNodes(_currentFolderName, _currentNode)
        Catch ex As Exception
            ' A folder-listing failure sets _folderListingFailed, which makes OnTreeNodeSelected
            ' keep the placeholder so the node can be retried.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "GetFolders")
            tvwEnterprise.EndUpdate()
            _folderListingFailed = True
        End Try
    End Sub
    '----------------------------------
    Private Sub AddFileNodes(ByVal szCurrentPath As String, ByVal NodeFileEmp As TreeNode)
        Dim pintloop As Integer
        Dim paryFiles As String()
        Dim pszFileName As String
        Dim pndNewSubFolderNode As TreeNode
        Try
            pintloop = 0
            ' GetFiles returns full paths. Each becomes the node key, while the node text is only
            ' the file name.
            paryFiles = Directory.GetFiles(szCurrentPath)
            If paryFiles.Length > 0 Then
                tvwEnterprise.BeginUpdate()
                For Each pszFileName In paryFiles
                    pndNewSubFolderNode = New TreeNode
                    pndNewSubFolderNode.Text = Path.GetFileName(pszFileName)
                    If Not mobjProcessingDialog Is Nothing Then
                        If NtfsSecurityReports.ReportHelpers.isReportCancelled = False Then
                            NodeFileEmp.Nodes.Add(pszFileName, pndNewSubFolderNode.Text, "File", "File")
                            mobjProcessingDialog.SetProgress(pintloop, paryFiles.Length)
                            pintloop = pintloop + 1
                        Else
                            tvwEnterprise.EndUpdate()
                            Exit For
                        End If
                    End If
                Next
                tvwEnterprise.EndUpdate()
                ' Any files at all mark the directory as enumerated.
                IsDirectoryEnumerated = True
            Else
                ' When there are no files, the flag keeps the value GetFolders set.
                If IsDirectoryEnumerated = False Then
                    IsDirectoryEnumerated = False
                End If
            End If
        Catch ex As Exception
            ' File-listing errors are logged but do not set _folderListingFailed, so the caller
            ' still removes the placeholder.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "GetFiles")
            tvwEnterprise.EndUpdate()
        End Try
    End Sub
    '----------------
    Private Sub ExpandNodeByText(ByRef szParameter As String, Optional ByRef blnNodeCheck As Boolean = False)
        ' The search walks only the top-level nodes, from Nodes(0) through NextNode, and acts on
        ' the first node whose text matches exactly. In the default mode it expands that node;
        ' otherwise it unchecks and rechecks it and passes a no-button click to
        ' HandleNodeMouseClick2.
        Dim bSearchFlag As Boolean
        Dim pnFolders As TreeNode

        '----------
        pnFolders = tvwEnterprise.Nodes(0)
        bSearchFlag = True

        Do While (bSearchFlag And Not (pnFolders Is Nothing))
            If pnFolders.Text = szParameter Then
                If blnNodeCheck = False Then
                    pnFolders.Expand()
                Else
                    ' Setting False and then True leaves the node checked before the synthetic
                    ' click is handled.
                    pnFolders.Checked = False
                    pnFolders.Checked = True
                    Call HandleNodeMouseClick2(tvwEnterprise, New TreeNodeMouseClickEventArgs(pnFolders, MouseButtons.None, 0, 0, 0))
                End If

                bSearchFlag = False
            End If
            pnFolders = pnFolders.NextNode
        Loop

    End Sub
    '---------------------------

    Private Sub CheckNodeByText(ByRef szParameter As String, Optional ByRef blnNodeCheck As Boolean = False)
        ' This works like ExpandNodeByText, except that the default mode both expands the matching
        ' top-level node and checks it.
        Dim bSearchFlag As Boolean
        Dim pnFolders As TreeNode

        '----------
        pnFolders = tvwEnterprise.Nodes(0)
        bSearchFlag = True

        Do While (bSearchFlag And Not (pnFolders Is Nothing))
            If pnFolders.Text = szParameter Then
                If blnNodeCheck = False Then
                    pnFolders.Expand()
                    pnFolders.Checked = True
                Else
                    pnFolders.Checked = False
                    pnFolders.Checked = True
                    Call HandleNodeMouseClick2(tvwEnterprise, New TreeNodeMouseClickEventArgs(pnFolders, MouseButtons.None, 0, 0, 0))
                End If

                bSearchFlag = False
            End If
            pnFolders = pnFolders.NextNode
        Loop

    End Sub

End Class
End Namespace
