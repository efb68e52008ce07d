' Builds and drives the folder tree of the permissions-modifier form. Users add custom folder or
' share paths, and a node's immediate subfolders and files are listed as child nodes, each keyed
' by its full path. Folder and share nodes get a '#FOLDER#' placeholder child so they show as
' expandable before their contents are read. Listing runs through ShowProcessingDialog, which
' hands the form to a progress controller that calls back EnumerateFolders. That callback runs
' GetFolders and then AddFileNodes for _currentPath under _currentNode, and both loops stop when
' the shared report-cancel flag is set. Keyboard handlers turn Enter on a node into account
' enumeration and check-image toggling with a running _checkedCount, with KeyDown deciding through
' _ignoreKeyboardInput whether the later KeyPress stops early.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.Enums
Imports NTFSSecurityManagementSuiteCommon.ModuleDefinitions
Imports System.ComponentModel
Imports NTFSSecurityManagementSuiteCommon
Imports System.DirectoryServices
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE

    Partial Public Class frmPermissionsModifier
        Inherits System.Windows.Forms.Form

#Region "Members"

#End Region
#Region "Variables"
#End Region

        ''' <summary>
        ''' Maps an 'Apply onto' label to PropagationFlags by case-insensitive comparison, and the
        ''' first matching Case wins. The three '... only' choices other than 'This folder only'
        ''' give InheritOnly; every other label, including Nothing or an unknown one, gives None.
        ''' Example: 'FILES ONLY' matches the 'Files only' case, so 0 + InheritOnly returns
        ''' InheritOnly, numerically 2.
        ''' </summary>
        Public Function CollectPropagationflag(SelectedApplyonto As String) As Integer
            ' flags starts at the enum default 0 (None), so each "flags +" adds to zero and the
            ' result is just the matched flag.
            Dim flags As PropagationFlags

            ' Select Case True runs the first Case whose expression evaluates to True.
            Select Case True

                Case String.Equals(SelectedApplyonto, "This folder only", StringComparison.InvariantCultureIgnoreCase)
                    flags = flags + PropagationFlags.None

                Case String.Equals(SelectedApplyonto, "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase)
                    flags = flags + PropagationFlags.None

                Case String.Equals(SelectedApplyonto, "This folder and subfolders", StringComparison.InvariantCultureIgnoreCase)
                    flags = flags + PropagationFlags.None

                Case String.Equals(SelectedApplyonto, "This folder and files", StringComparison.InvariantCultureIgnoreCase)
                    flags = flags + PropagationFlags.None

                Case String.Equals(SelectedApplyonto, "Subfolder and files only", StringComparison.InvariantCultureIgnoreCase)
                    flags = flags + PropagationFlags.InheritOnly

                Case String.Equals(SelectedApplyonto, "Subfolders only", StringComparison.InvariantCultureIgnoreCase)
                    flags = flags + PropagationFlags.InheritOnly

                Case String.Equals(SelectedApplyonto, "Files only", StringComparison.InvariantCultureIgnoreCase)
                    flags = flags + PropagationFlags.InheritOnly

                Case Else
                    flags = flags + PropagationFlags.None

            End Select

            Return flags

        End Function

        ''' <summary>
        ''' Adds the path typed in SearchTextBox under the 'Custom' root of FolderTree. Errors jump
        ''' to ErrHandler and are logged under the name cmdAddFolder_Click.
        ''' </summary>
        Private Sub AddFolderClick(sender As Object, e As EventArgs)
            Dim strshareentry As String
            On Error GoTo ErrHandler
            Dim strComputerName As String = ""
            Dim strFolderPath As String = ""
            Dim strDomainName As String = ""
            Dim objprofilepath As Object = Nothing
            strshareentry = Me.SearchTextBox.Text

            ' Drops one trailing backslash so the node key matches the form without it, e.g.
            ' "\\srv\share\" becomes "\\srv\share".
            If Strings.Right(strshareentry, 1) = "\" Then
                strshareentry = Mid(strshareentry, 1, (Len(strshareentry) - 1))
            End If

            ' Only a '/' as the second character takes this branch. Here the path is checked with
            ' IsValidUNCPath, and when it is valid nothing is added; the handler just reaches the
            ' cleanup.
            If String.Equals(Mid(strshareentry, 2, 1), "/", StringComparison.InvariantCultureIgnoreCase) Then
                If Not ReportHelpers.IsValidUNCPath(strshareentry) Then
                    MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            Else
                ' Resolves the computer part of the path, then its domain and folder path. The
                ' node is added only when both come back non-empty and the path exists as a
                ' directory or a file.
                NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strshareentry, strComputerName)
                NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strFolderPath, objprofilepath)
                If (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFolderPath)) Then
                    ' Directories and files both go through AddCustomFolderNode, so a file path
                    ' also gets the 'Folder' image and a placeholder child.
                    If (Directory.Exists(strshareentry)) Then
                        AddCustomFolderNode(FolderTree, strshareentry)

                    ElseIf File.Exists(strshareentry) Then
                        AddCustomFolderNode(FolderTree, strshareentry)
                    Else
                        MsgBox("The folder UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                        Exit Sub
                    End If

                End If

            End If
            ' Releases the profile-path object filled by GetComputerDomainName before the normal
            ' exit.
            If Not IsNothing(objprofilepath) Then
                objprofilepath = Nothing
            End If
            ' Exit Sub keeps the normal path from falling into ErrHandler.
            Exit Sub
ErrHandler:
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddFolder_Click")
        End Sub

        ''' <summary>
        ''' Adds one share node per wrapper under _currentNode, using its SharePath. An empty list
        ''' adds nothing, and any exception, including one from a Nothing list, is logged rather
        ''' than raised.
        ''' </summary>
        Public Sub AddSharesFromProfile(dctUserAccounts As List(Of ShareDomainWrapper))
            Dim objProfileAccount As ShareDomainWrapper
            Try
                If dctUserAccounts.Count > 0 Then
                    For Each objProfileAccount In dctUserAccounts
                        ' colSharedFoldersInfo is created on first use only; this method makes
                        ' sure it exists but adds nothing to it.
                        If colSharedFoldersInfo Is Nothing Then
                            colSharedFoldersInfo = New Collection
                        End If

                        AddShareNode(objProfileAccount.SharePath)
                    Next
                End If

            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharesFromProfile")
            End Try
        End Sub
        ''' <summary>
        ''' Adds a share as a child of _currentNode, with the share path as both key and text and
        ''' the 'shares' image.
        ''' </summary>
        Private Sub AddShareNode(ByRef strSharepath As String)
            Dim objSharesnode As System.Windows.Forms.TreeNode

            Try
                objSharesnode = _currentNode.Nodes.Add(strSharepath, strSharepath, "shares", "shares")
                ' The 'ScanShares' tag sends Enter on this node through the folder branch of
                ' HandleEnterKeyPress, which reads the node's Name as the path.
                objSharesnode.Tag = "ScanShares"
                ' The '#FOLDER#' placeholder child makes the tree draw the node as expandable
                ' before its folders are read. The key check prevents a second placeholder.
                If Not objSharesnode.Nodes.ContainsKey("#FOLDER#") Then
                    objSharesnode.Nodes.Add("#FOLDER#", "Searching for Folder").Tag = "#FOLDER#"
                    objSharesnode.Nodes("#FOLDER#").ImageKey = "#FOLDER#"
                End If

            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharesfromprofilesintoTreeview")
            End Try
        End Sub
        ''' <summary>
        ''' Adds a folder under a bold 'Custom' root, which is created on the first call, keyed by
        ''' its full path. A path already present shows a message and adds nothing.
        ''' </summary>
        Private Sub AddCustomFolderNode(tvwEnterprise As TreeView, strSelectedFolder As String)
            Dim objFolderNode As System.Windows.Forms.TreeNode
            If Not tvwEnterprise.Nodes.ContainsKey("Custom") Then
                objFolderNode = tvwEnterprise.Nodes.Add("Custom", "Custom")
                objFolderNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
            End If
            If tvwEnterprise.Nodes.ContainsKey("Custom") Then
                If Not tvwEnterprise.Nodes("Custom").Nodes.ContainsKey(strSelectedFolder) Then
                    ' Keying by the full path is what makes the duplicate check above work and
                    ' lets HandleEnterKeyPress use Name as the path.
                    objFolderNode = tvwEnterprise.Nodes("Custom").Nodes.Add(strSelectedFolder, strSelectedFolder, "Folder", "Folder")
                Else
                    MsgBox("The share/folder UNC path is already Exist in the list.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    Exit Sub
                End If

            End If
            ' Unlike the other placeholders, this one has the text 'Folder' and no tag or image
            ' key.
            If Not objFolderNode.Nodes.ContainsKey("#FOLDER#") Then
                objFolderNode.Nodes.Add("#FOLDER#", "Folder")
            End If
        End Sub
        ''' <summary>
        ''' Lists only the immediate subdirectories of objParentPath under objNode, then its files
        ''' via AddFileNodes. objNode is late-bound, so Nodes.Add is resolved at run time. Failures
        ''' such as an unreadable directory are logged.
        ''' </summary>
        Private Sub GetFoldersRecursive(ByVal objNode As Object, ByVal objParentPath As Object)
            Dim strParentPath As String = ""
            Dim strDirectories As String()
            Dim objCurNode As System.Windows.Forms.TreeNode
            Dim objParentDir As System.IO.DirectoryInfo

            Try
                ' The appended backslash turns a bare drive such as "C:" into "C:\", the drive
                ' root rather than the current directory on that drive.
                strDirectories = Directory.GetDirectories(objParentPath & "\")
                If strDirectories.Length > 0 Then
                    For Each strParentPath In strDirectories
                        objParentDir = New System.IO.DirectoryInfo(strParentPath)
                        ' Directories with the System attribute are skipped. The test masks out
                        ' that one bit, so other attributes such as Hidden do not affect it.
                        If Not (objParentDir.Attributes And System.IO.FileAttributes.System) = System.IO.FileAttributes.System Then

                            objCurNode = objNode.Nodes.Add(strParentPath, objParentDir.Name, "Folder", "Folder")
                            If Not objCurNode.Nodes.ContainsKey("#FOLDER#") Then
                                objCurNode.Nodes.Add("#FOLDER#", "Searching for Folder").Tag = "#FOLDER#"
                                objCurNode.Nodes("#FOLDER#").ImageKey = "#FOLDER#"
                            End If
                            ' IsDirectoryEnumerated becomes True once any folder is added and
                            ' False when there are no subdirectories. It is left unchanged when
                            ' every subdirectory is a system one.
                            IsDirectoryEnumerated = True
                        End If
                    Next

                Else
                    IsDirectoryEnumerated = False
                End If
                AddFileNodes(objParentPath, objNode)

            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetFolders")
            End Try
        End Sub

        ''' <summary>
        ''' Sets up a modal progress dialog whose controller calls this form back. The callback is
        ''' given by name, so the string must keep matching the public EnumerateFolders. ShowDialog
        ''' blocks until that dialog closes.
        ''' </summary>
        Private Sub ShowProcessingDialog()
            mobjProcessingDialog = New NtfsSecurityReports.ProgressDialogController
            mobjProcessingDialog.DialogCaption = "Enumerating..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.CALLBACK_PROCEDURE_NAME = "EnumerateFolders"
            mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialog
            mobjProcessingDialog.ShowDialog()
        End Sub
        ''' <summary>
        ''' Callback run by the progress controller. It turns on the cancel button and progress bar,
        ''' describes the path being read, lists it with GetFolders, then closes the dialog. It
        ''' relies on ShowProcessingDialog having set mobjProcessingDialog.
        ''' </summary>
        Public Sub EnumerateFolders()
            If Not mobjProcessingDialog Is Nothing Then
                mobjProcessingDialog.ShowCancelButton(True)
                mobjProcessingDialog.ShowProgressBar(True)
                mobjProcessingDialog.SetReportDescription("Enumerating """ & GetPathNameFromUNCPath(_currentPath) & """subfolders and files. Please wait...")
                GetFolders()
            End If
            mobjProcessingDialog.CloseDialog()
        End Sub

        Public Sub GetFolders()
            Dim strDirectories As String()
            Dim objParentNode As System.Windows.Forms.TreeNode
            Dim lngCount As Integer
            Dim strDirectory As String = ""
            Dim objdirInfo As DirectoryInfo
            Try
                ' One separator after the path: a drive root ("C:\", "/") keeps only its own.
                strDirectories = Directory.GetDirectories(Me._currentPath.TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar)
                ' With no subdirectories the tree is not touched and the flag is cleared; files
                ' are still added below.
                If strDirectories.Length > 0 Then
                    lngCount = 0
                    ' BeginUpdate holds repainting while many nodes are added. Every exit from the
                    ' loop, including cancel and the Catch, reaches an EndUpdate.
                    Me.FolderTree.BeginUpdate()
                    For Each strDirectory In strDirectories
                        objdirInfo = New DirectoryInfo(strDirectory)
                        If Not (objdirInfo.Attributes And FileAttributes.System) = FileAttributes.System Then
                            If Not mobjProcessingDialog Is Nothing Then
                                ' The cancel flag is shared with the progress dialog. Once it is
                                ' set, no more folders are added and the loop stops.
                                If NtfsSecurityReports.ReportHelpers.isReportCancelled = False Then
                                    objParentNode = _currentNode.Nodes.Add(strDirectory, objdirInfo.Name, "Folder", "Folder")
                                    ' Progress counts added folders against all entries, system
                                    ' ones included. So with 10 entries of which 2 are system, the
                                    ' last call is SetProgress(7, 10).
                                    mobjProcessingDialog.SetProgress(lngCount, strDirectories.Length)
                                    lngCount = lngCount + 1
                                Else
                                    Me.FolderTree.EndUpdate()
                                    Exit For
                                End If
                            End If
                            ' Placeholders made here use the 'torch' image; the other paths use
                            ' '#FOLDER#'.
                            If Not objParentNode.Nodes.ContainsKey("#FOLDER#") Then
                                objParentNode.Nodes.Add("#FOLDER#", "Searching for Folder").Tag = "#FOLDER#"
                                objParentNode.Nodes("#FOLDER#").ImageKey = "torch"
                            End If
                            IsDirectoryEnumerated = True
                        End If
                    Next
                    Me.FolderTree.EndUpdate()
                Else
                    IsDirectoryEnumerated = False
                End If
                ' Runs even after a cancel; AddFileNodes checks the same flag and then adds no
                ' file.
                AddFileNodes(Me._currentPath, _currentNode)

            Catch ex As Exception
                Me.FolderTree.EndUpdate()
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetFolders")
            End Try
        End Sub

        ''' <summary>
        ''' Adds each file in strCurDir as a child of currentnode, keyed by full path and shown by
        ''' file name with the 'File' image. Files are added only while a processing dialog exists
        ''' and the cancel flag is clear. Progress is reported as files added out of all files.
        ''' </summary>
        Private Sub AddFileNodes(ByVal strCurDir As String, ByVal currentnode As TreeNode)
            'Searching for Files
            Dim strFiles As String()
            Dim strFile As String = ""
            Dim File As TreeNode
            Dim lngFiles As Integer
            Try

                lngFiles = 0

                strFiles = System.IO.Directory.GetFiles(strCurDir)
                If strFiles.Length > 0 Then
                    FolderTree.BeginUpdate()
                    For Each strFile In strFiles
                        ' The TreeNode built here only carries the display name; the node actually
                        ' added is created by Nodes.Add below.
                        File = New TreeNode
                        File.Text = System.IO.Path.GetFileName(strFile)
                        If Not mobjProcessingDialog Is Nothing Then
                            If NtfsSecurityReports.ReportHelpers.isReportCancelled = False Then
                                currentnode.Nodes.Add(strFile, File.Text, "File", "File")
                                mobjProcessingDialog.SetProgress(lngFiles, strFiles.Length)
                                lngFiles = lngFiles + 1
                            Else
                                FolderTree.EndUpdate()
                                Exit For
                            End If
                        End If
                    Next
                    FolderTree.EndUpdate()
                    ' Any file found marks the node as enumerated, even when no folders were.
                    IsDirectoryEnumerated = True
                ElseIf Not IsDirectoryEnumerated Then
                    IsDirectoryEnumerated = False
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetFiles")
            End Try
        End Sub


#Region "TreeView Events"

        Private Sub NoOpHandler(ByVal sender As Object, ByVal e As EventArgs) Handles FolderTree.Enter
        End Sub

        ''' <summary>
        ''' KeyDown fires before KeyPress, so _ignoreKeyboardInput set here decides whether
        ''' HandleEnterKeyPress stops before its check logic.
        ''' </summary>
        Private Sub ToggleNodeOnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles FolderTree.KeyDown

            Dim KeyCode As Short = e.KeyCode
            Dim Shift As Short = e.KeyData \ &H10000

            _ignoreKeyboardInput = ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)

            If _ignoreKeyboardInput = False AndAlso FolderTree.SelectedNode IsNot Nothing Then
                KeyCode = 0
                ' Checked is flipped, a click with no mouse button is simulated so NodeMouseClick
                ' sees the flipped state, then Checked is flipped back. The node's Checked value
                ' therefore ends as it started.
                FolderTree.SelectedNode.Checked = IIf(FolderTree.SelectedNode.Checked = True, False, True)
                NodeMouseClick(FolderTree, New TreeNodeMouseClickEventArgs(FolderTree.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                FolderTree.SelectedNode.Checked = IIf(FolderTree.SelectedNode.Checked = True, False, True)
            End If

        End Sub
        ''' <summary>
        ''' Reacts only to Enter on the selected node. The first part enumerates accounts for a
        ''' share or folder path; the rest toggles check images, expands server nodes and keeps
        ''' _checkedCount in step. Errors, such as having no selected node, are logged under
        ''' tvwEnterprise_Keypress.
        ''' </summary>
        Private Sub HandleEnterKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FolderTree.KeyPress

            Dim modCount As Short
            Dim objNode As Windows.Forms.TreeNode
            Dim Node As Windows.Forms.TreeNode
            Dim resourceName As String = String.Empty
            Dim storageId As String = String.Empty
            Dim domainName As String = String.Empty
            Dim UNCCollection As Object = Nothing
            If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) Then
                ' Marking the key handled stops the control's default Enter handling.
                e.Handled = True
                objNode = FolderTree.SelectedNode
                Try
                    ' Clears the panels and disables Add, so the grids fill again only if the
                    ' enumeration below succeeds.
                    ResetPanels()
                    AddButton.Enabled = False
                    ApplyToAllCheckBox.Checked = False
                    ' VB's And does not short-circuit, so both comparisons are always evaluated.
                    If objNode.ImageKey = "shares" And Not objNode.Tag = "ScanShares" Then
                        _currentAccount = objNode.Text
                        ' Share nodes take their server path from two ancestors: the
                        ' great-grandparent text, a backslash and the parent text. For example,
                        ' 'DOM' and 'SRV' give 'DOM\SRV'.
                        ProcessshareinputandConnect(objNode.Parent.Parent.Parent.Text + "\" + objNode.Parent.Text, True, objNode, True)
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(_currentAccount, resourceName) Then
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(resourceName, Nothing, Nothing, True, Me.Handle.ToInt32, domainName, storageId, UNCCollection) Then
                                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(domainName) Then
                                    ' The account enumeration is started by name through
                                    ' statusupdater, and IsErrorFreeStatus then tells whether it
                                    ' worked.
                                    statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                                    If Me.IsErrorFreeStatus = True Then
                                        FillAccountGrid(SelectionGrid, SecondaryGrid)
                                        AddButton.Enabled = True
                                        SecondaryGrid.Show()
                                        SelectionGrid.Show()
                                    Else
                                        MsgBox("Access is denied", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                        ' Exit Sub here ends the whole handler, skipping the
                                        ' check-image logic.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    ElseIf (objNode.ImageKey = "Folder" Or objNode.ImageKey = "Openfolder" Or objNode.ImageKey = "File") Or objNode.Tag = "ScanShares" Then
                        ' Folder, file and ScanShares nodes are keyed by their full path, so Name
                        ' rather than Text gives the path to resolve.
                        _currentAccount = objNode.Name
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(_currentAccount, resourceName) Then
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(resourceName, Nothing, Nothing, True, Me.Handle.ToInt32, domainName, storageId, UNCCollection) Then
                                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(domainName) Then
                                    statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                                    If Me.IsErrorFreeStatus = True Then
                                        FillAccountGrid(SelectionGrid, SecondaryGrid)
                                        AddButton.Enabled = True
                                    Else
                                        MsgBox(ErrorDescription(0), MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' This flag is set by ToggleNodeOnKeyDown for the same key; when it is True,
                    ' the handler stops after the account part.
                    If _ignoreKeyboardInput = True Then
                        Exit Sub
                    End If
                    ' For check-image nodes, either suppression flag swallows one Enter: both
                    ' flags are cleared and nothing toggles.
                    If objNode.ImageKey = "unchecked1" Or objNode.ImageKey = "checked1" Then
                        If _ignoreNextCheck Then
                            _ignoreNextCheck = False
                            _checkSuppressed = False
                            Exit Sub
                        End If
                        If _checkSuppressed = True Then
                            _checkSuppressed = False
                            _ignoreNextCheck = False
                            Exit Sub
                        End If
                    End If

                    FolderTree.SelectedNode = objNode
                    ' Both ImageKey and SelectedImageKey are switched, so the node shows its new
                    ' state while still selected.
                    If objNode.ImageKey = "unchecked1" Then
                        FolderTree.SelectedNode.ImageKey = "checked1"
                        FolderTree.SelectedNode.SelectedImageKey = "checked1"
                    ElseIf objNode.ImageKey = "checked1" Then
                        FolderTree.SelectedNode.ImageKey = "unchecked1"
                        FolderTree.SelectedNode.SelectedImageKey = "unchecked1"
                    End If

                    ' Unchecked 'scanserver' nodes skip this block, while 'server' nodes enter it
                    ' whatever their image.
                    If objNode.Tag = "server" Or (objNode.Tag = "scanserver" And objNode.ImageKey = "checked1") Then
                        If objNode.GetNodeCount(False) > 0 Then
                            ' A '#SHARE#' first child marks a server whose shares have not been
                            ' read yet. The placeholders are removed before
                            ' ProcessManualUserServerInput fills in real share nodes.
                            If ((objNode.Tag = "server") And (objNode.FirstNode.Tag = "#SHARE#")) Then
                                If objNode.Nodes.ContainsKey("#SHARE#") Then
                                    objNode.Nodes("#SHARE#").Remove()
                                End If
                                If objNode.Nodes.ContainsKey("#USER_NAME#") Then
                                    objNode.Nodes("#USER_NAME#").Remove()
                                End If

                                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations " & "'" & objNode.Text & "' ..."
                                ' The server path is the grandparent text + '\' + the node text.
                                ' The scanserver case below uses the parent instead and passes
                                ' True as its last argument.
                                ProcessManualUserServerInput(objNode.Parent.Parent.Text + "\" + objNode.Text, False, objNode, False)
                                ' DoEvents lets pending messages, such as the status label
                                ' repaint, run before the text is cleared.
                                Application.DoEvents()
                                My.Forms.MainForm.msg.Text = ""
                            End If
                        End If
                        If objNode.Tag = "scanserver" Then
                            If objNode.GetNodeCount(False) > 0 Then
                                If objNode.FirstNode.Tag = "#USER_NAME#" Then
                                    If objNode.Nodes.ContainsKey("#SHARE#") Then
                                        objNode.Nodes("#SHARE#").Remove()
                                    End If
                                    If objNode.Nodes.ContainsKey("#USER_NAME#") Then
                                        objNode.Nodes("#USER_NAME#").Remove()
                                    End If

                                    My.Forms.MainForm.msg.Text = "Searching shares inWorkstations " & "'" & objNode.Text & "' ..."
                                    ProcessManualUserServerInput(objNode.Parent.Text + "\" + objNode.Text, False, objNode, True)
                                    Application.DoEvents()
                                    My.Forms.MainForm.msg.Text = ""
                                End If
                            End If
                        End If
                    End If

                    ' A checked 'rootscan' node enumerates the shares of all its server nodes.
                    If objNode.Tag = "rootscan" And objNode.ImageKey = "checked1" Then
                        TraverseEachServerNodeAndEnumerateShares(objNode)
                    End If

                    ' Nodes that are neither check-image nodes nor tagged DC, WKC or scanserver
                    ' leave here. A 'greencomputer' node resets _checkedCount to 1, and any other
                    ' lowers it by one.
                    If Not objNode.ImageKey = "unchecked" And Not objNode.ImageKey = "checked" And objNode.Tag <> "DC" And objNode.Tag <> "WKC" And objNode.Tag <> "scanserver" And objNode.ImageKey <> "unchecked1" And objNode.ImageKey <> "checked1" Then
                        If objNode.ImageKey = "greencomputer" Then
                            _checkedCount = 1
                        Else
                            _checkedCount = _checkedCount - 1
                        End If
                        Exit Sub
                    End If
                    ' For a leaf, the count moves by one with the check image or Checked state.
                    If objNode.GetNodeCount(False) = 0 Then
                        ' When domain selection is allowed, the parent's check image is updated
                        ' from this leaf.
                        If gobjReportInfo.AllowDomainSelection Then
                            ReportHelpers.SetParentNodeChkImage(objNode)
                        End If
                        If objNode.Checked = True OrElse objNode.ImageKey = "checked1" Then
                            _checkedCount = _checkedCount + 1
                        Else
                            _checkedCount = _checkedCount - 1
                        End If
                    Else
                        ' For a server or scanserver node, only direct children with the opposite
                        ' image are changed to match; grandchildren are left as they are.
                        If gobjReportInfo.AllowDomainSelection = True Then
                            If objNode.Tag = "server" Or objNode.Tag = "scanserver" Then
                                If objNode.ImageKey = "checked1" Then
                                    If objNode.Nodes.Count > 0 Then
                                        For Each Node In objNode.Nodes
                                            If Node.ImageKey = "unchecked1" Then
                                                Node.ImageKey = "checked1"
                                            End If
                                        Next
                                    End If
                                ElseIf objNode.ImageKey = "unchecked1" Then
                                    If objNode.Nodes.Count > 0 Then
                                        For Each Node In objNode.Nodes
                                            If Node.ImageKey = "checked1" Then
                                                Node.ImageKey = "unchecked1"
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                        ' GetNodeCount(False) counts direct children only, so checking a server
                        ' with 3 children raises _checkedCount by 3 and unchecking lowers it by 3.
                        ' CShort overflows above 32767 children, which ends in the Catch.
                        modCount = CShort(objNode.GetNodeCount(False))
                        If objNode.Checked = True OrElse objNode.ImageKey = "checked1" Then
                            _checkedCount = _checkedCount + modCount
                        Else
                            _checkedCount = _checkedCount - modCount
                        End If

                    End If
                    ' Repaints the content panel so it reflects the new check state.
                    ContentPanel.Refresh()
                Catch ex As Exception
                    WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_Keypress")
                End Try
            End If
        End Sub

        Private Sub NoOpMouseHandler(ByVal sender As Object, ByVal e As MouseEventArgs) Handles FolderTree.MouseClick
        End Sub

        ''' <summary>
        ''' Restores the default cursor once the mouse leaves the tree.
        ''' </summary>
        Private Sub ResetCursorOnMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles FolderTree.MouseLeave
            Try
                FolderTree.Cursor = Cursors.Default
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_MouseLeave")
            End Try
        End Sub

        ''' <summary>
        ''' Shows a hand cursor while the second root node reads 'Add new profile'. With fewer than
        ''' two root nodes the index throws, and each mouse move is logged.
        ''' </summary>
        Private Sub UpdateCursorOnMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles FolderTree.MouseMove
            Try
                If FolderTree.Nodes(1).Text = "Add new profile" Then
                    FolderTree.Cursor = Cursors.Hand
                Else
                    FolderTree.Cursor = Cursors.Default
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_MouseMove")
            End Try
        End Sub

#End Region


    End Class

End Namespace
