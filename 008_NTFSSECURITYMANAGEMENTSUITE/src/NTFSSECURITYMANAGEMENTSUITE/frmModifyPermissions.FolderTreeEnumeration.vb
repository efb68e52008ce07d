' Fills a folder tree with the subfolders and files of UncPath, and handles node selection and key
' presses by enabling the permission actions and keeping a running count of checked nodes.
' EnumerateFolders sets up the processing dialog and calls GetFolders. GetFolders adds each
' non-system subfolder under ParentNode with a placeholder child, then calls EnumerateFiles for
' the files of the same path. Both loops stop when the report cancel flag is set, and both update
' IsDirectoryEnumerated. OnAfterNodeSelect runs with the backend switched to MS Access, resolves
' the selected node's path and computer, enumerates accounts, toggles check images and adjusts
' _checkedCount. OnNodeKeyDown flips Checked around a direct call to that handler.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits Form

    'Private Variables

#Region "Property procedures"
#End Region


    Public Sub EnumerateFolders()

        ' Enumeration runs only while a processing dialog exists; without one, the tree is left
        ' unchanged.
        If (Me.mobjProcessingDialog IsNot Nothing) Then
            Me.mobjProcessingDialog.ShowCancelButton(True)
            Me.mobjProcessingDialog.ShowProgressBar(True)
            Me.mobjProcessingDialog.SetReportDescription("Enumerating """ & GetPathNameFromUNCPath(UncPath) & """subfolders and files. Please wait...")
            GetFolders()

            ' The dialog closes once GetFolders returns, whether it finished, was cancelled, or
            ' logged an error, because GetFolders catches its own exceptions.
            Me.mobjProcessingDialog.CloseDialog()
        End If

    End Sub

    Public Sub GetFolders()

        Dim arrDirectories() As String
        Dim trvNode As TreeNode = Nothing
        Dim intIndx As Integer
        Dim strDirectory As String
        Dim objDirectory As DirectoryInfo

        Try
            ' One separator after the path: a drive root ("C:\", "/") keeps only its own.
            arrDirectories = Directory.GetDirectories(UncPath.TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar)

            ' With no subfolders the flag starts as False, but EnumerateFiles below still runs and
            ' can set it to True if the folder holds files.
            If arrDirectories.Length > 0 Then
                intIndx = 0
                ' BeginUpdate stops the tree repainting while nodes are added; the cancel path,
                ' the normal path and the Catch each call EndUpdate so drawing resumes.
                FolderTree.BeginUpdate()
                For Each strDirectory In arrDirectories
                    objDirectory = New DirectoryInfo(strDirectory)
                    ' Bitmask test: folders that have the System attribute are skipped and get no
                    ' node.
                    If (objDirectory.Attributes And FileAttributes.System) <> FileAttributes.System Then
                        If (Me.mobjProcessingDialog IsNot Nothing) Then
                            If (NtfsSecurityReports.ReportHelpers.isReportCancelled <> True) Then
                                ' The node key is the full directory path and the text is only the
                                ' folder name. OnAfterNodeSelect later reads the key back through
                                ' Name as SelectedUncPath.
                                trvNode = Me.ParentNode.Nodes.Add(strDirectory, objDirectory.Name, "Folder", "Folder")
                                ' intIndx counts only added folders, while the total includes
                                ' skipped system folders. For example, with 10 entries of which 2
                                ' are system folders, the last call is SetProgress(7, 10).
                                mobjProcessingDialog.SetProgress(intIndx, arrDirectories.Length)
                                intIndx += 1
                            Else
                                FolderTree.EndUpdate()
                                Exit For

                            End If

                        End If

                        ' A keyed placeholder child, added only once, gives the new folder node an
                        ' expand glyph before its own contents are read.
                        If Not trvNode.Nodes.ContainsKey("#FOLDER#") Then
                            trvNode.Nodes.Add("#FOLDER#", "Searching for Folder").Tag = "#FOLDER#"
                            trvNode.Nodes.Item("#FOLDER#").ImageKey = "torch"

                        End If

                        ' Set as soon as one non-system folder has been processed.
                        IsDirectoryEnumerated = True

                    End If
                Next

                FolderTree.EndUpdate()

            Else
                IsDirectoryEnumerated = False

            End If

            ' Files are added after the loop, so under ParentNode all folder nodes come before all
            ' file nodes.
            EnumerateFiles(UncPath, ParentNode)
        Catch pErr As Exception
            FolderTree.EndUpdate()
            ' Logs from the VB Err object under the GetFolders name; the exception itself is not
            ' rethrown.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetFolders")
        End Try

    End Sub

    ''' <summary>
    ''' Adds the top-level files of strFolderPath as children of tvNode. Each node is keyed by the
    ''' full file path, shows only the file name, and uses the "File" image. Cancellation and
    ''' progress work the same way as in GetFolders.
    ''' </summary>
    Private Sub EnumerateFiles(strFolderPath As String, tvNode As TreeNode)

        Dim arrFilePath() As String
        Dim intIndx As Integer
        Dim strFilePath As String
        Dim trvTempNode As TreeNode
        Try
            intIndx = 0
            arrFilePath = Directory.GetFiles(strFolderPath)

            If arrFilePath.Length > 0 Then
                FolderTree.BeginUpdate()
                For Each strFilePath In arrFilePath
                    ' The temporary node only holds the file name for the Add call; it is never
                    ' inserted into the tree.
                    trvTempNode = New TreeNode
                    trvTempNode.Text = Path.GetFileName(strFilePath)
                    If (mobjProcessingDialog IsNot Nothing) Then
                        If (NtfsSecurityReports.ReportHelpers.isReportCancelled <> True) Then
                            tvNode.Nodes.Add(strFilePath, trvTempNode.Text, "File", "File")
                            mobjProcessingDialog.SetProgress(intIndx, arrFilePath.Length)
                            intIndx += 1
                        Else
                            FolderTree.EndUpdate()
                            Exit For

                        End If

                    End If

                Next
                FolderTree.EndUpdate()
                ' Marked True even when cancellation ended the loop early.
                IsDirectoryEnumerated = True

            Else
                ' With no files, the flag keeps the value that GetFolders left.
                If Not (IsDirectoryEnumerated) Then
                    IsDirectoryEnumerated = False

                End If

            End If

        Catch pErr As Exception
            ' Errors are logged under the name "GetFiles" and go no further.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetFiles")
        End Try

    End Sub

    ''' <summary>
    ''' Runs on every selection and also when OnNodeKeyDown calls it directly. It first disables the
    ''' action controls. It then re-enables them only after the selected item's computer, user and
    ''' accounts resolve. After that it toggles check images and updates _checkedCount.
    ''' </summary>
    Private Sub OnAfterNodeSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles FolderTree.AfterSelect

        Dim trvNode As TreeNode

        Dim trvSelectedNode As TreeNode
        Dim strComputerName As String = String.Empty
        Dim strUserName As String
        Dim strDomainname As String = String.Empty
        Dim lngtemp As Object = Nothing
        Dim strTemp As String = ""

        trvSelectedNode = e.Node
        strUserName = String.Empty
        LastSelectedPath = String.Empty
        strDomainname = String.Empty
        Dim blnConnectedtoSQlServer As Boolean
        Dim i As Integer


        Try
            ' Remembers whether SQL Server was the backend, then forces MS Access for the rest of
            ' the handler. The Finally block restores SQL Server even when an Exit Sub leaves
            ' early.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnConnectedtoSQlServer = True
            End If
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess

            ' Every action button and the inherit checkbox start disabled, so a failed lookup
            ' below leaves them disabled.
            ResetView()

            SeventhActionButton.Enabled = False
            SixthActionButton.Enabled = False
            TenthActionButton.Enabled = False
            EleventhActionButton.Enabled = False
            NinthActionButton.Enabled = False
            TwelfthActionButton.Enabled = False
            ThirteenthActionButton.Enabled = False
            InheritCheckBox.Enabled = False
            InheritCheckBox.Checked = False

            RightsLabel.Enabled = False
            RightsLabel.Text = "Current owner:"

            ' Share nodes carry the share path in their Text. Nodes tagged "ScanShares" are
            ' handled in the folder branch instead.
            If (trvSelectedNode.ImageKey = "shares") And Not (trvSelectedNode.Tag = "ScanShares") Then
                SelectedUncPath = trvSelectedNode.Text
                LastSelectedPath = SelectedUncPath

                ' The connect string is a prefix, a backslash and the parent's text. Under
                ' "Configured Servers" the prefix is the parent's Name; otherwise it is the
                ' great-grandparent's text. For example, parent Name A with Text B gives "A\B".
                If String.Equals(trvSelectedNode.Parent.Parent.Text, "Configured Servers", StringComparison.InvariantCultureIgnoreCase) Then
                    ProcessshareinputandConnect(trvSelectedNode.Parent.Name & "\" & trvSelectedNode.Parent.Text, True, trvSelectedNode, True)
                Else
                    ProcessshareinputandConnect(trvSelectedNode.Parent.Parent.Parent.Text & "\" & trvSelectedNode.Parent.Text, True, trvSelectedNode, True)
                End If

                ' The chain is computer name from the UNC path, then the computer's domain and
                ' user, then a non-empty user. If any step fails, the controls stay disabled and
                ' execution falls through to the check-image logic.
                If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(SelectedUncPath, strComputerName)) Then
                    If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strUserName, strDomainname, lngtemp)) Then
                        If (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strUserName)) Then
                            ' Account enumeration runs through the status updater;
                            ' IsErrorFreeStatus then reports whether it succeeded.
                            statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                            If Me.IsErrorFreeStatus Then

                                FillAccountGrids(UsersGrid, GroupsGrid)
                                ShowCurrentOwner(SelectedUncPath)

                                SeventhActionButton.Enabled = True
                                GroupsGrid.Show()

                                UsersGrid.Show()

                                SixthActionButton.Enabled = True
                                TenthActionButton.Enabled = True
                                NinthActionButton.Enabled = True
                                EleventhActionButton.Enabled = True
                                TwelfthActionButton.Enabled = True
                                ThirteenthActionButton.Enabled = True
                                InheritCheckBox.Enabled = True
                                RightsLabel.Enabled = True

                            Else

                                ' On failure this branch warns the user and ends the handler,
                                ' skipping the check toggling below.
                                MsgBox("Access is denied", MsgBoxStyle.Exclamation, GStr_MsgCap)

                                Exit Sub
                            End If

                        End If

                    End If

                End If


            ElseIf trvSelectedNode.ImageKey = "Folder" Or trvSelectedNode.ImageKey = "Openfolder" Or trvSelectedNode.ImageKey = "File" Or (trvSelectedNode.Tag = "ScanShares") Then

                ' Folder and file nodes store their full path in Name, as set by GetFolders and
                ' EnumerateFiles.
                SelectedUncPath = trvSelectedNode.Name
                LastSelectedPath = SelectedUncPath

                If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(SelectedUncPath, strComputerName)) Then
                    If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strUserName, strDomainname, lngtemp)) Then
                        If (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strUserName)) Then
                            statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                            If (Me.IsErrorFreeStatus) Then

                                FillAccountGrids(UsersGrid, GroupsGrid)
                                ShowCurrentOwner(SelectedUncPath)

                                _selectedNodePath = trvSelectedNode.FullPath.ToString

                                ' FullPath joins the node texts from the root, so any node under
                                ' the top-level "Local Drives" node keeps SeventhActionButton
                                ' disabled.
                                If _selectedNodePath.StartsWith("Local Drives") Then
                                    SeventhActionButton.Enabled = False
                                Else
                                    SeventhActionButton.Enabled = True
                                End If

                                SixthActionButton.Enabled = True
                                TenthActionButton.Enabled = True
                                EleventhActionButton.Enabled = True
                                NinthActionButton.Enabled = True
                                TwelfthActionButton.Enabled = True
                                ThirteenthActionButton.Enabled = True
                                InheritCheckBox.Enabled = True
                                RightsLabel.Enabled = True

                            Else

                                ' Unlike the other branches, a failed enumeration here ends the
                                ' handler without a message.
                                Exit Sub
                            End If
                        End If
                    End If
                End If

            ElseIf trvSelectedNode.ImageKey = "System" Or trvSelectedNode.ImageKey = "RootDir" Then
                ' System and root-directory nodes use their Text as the path, as share nodes do.
                SelectedUncPath = trvSelectedNode.Text
                LastSelectedPath = SelectedUncPath

                If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(SelectedUncPath, strComputerName)) Then
                    If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strUserName, strDomainname, lngtemp)) Then
                        If (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strUserName)) Then
                            statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                            If Me.IsErrorFreeStatus Then

                                FillAccountGrids(UsersGrid, GroupsGrid)
                                ShowCurrentOwner(SelectedUncPath)

                                _selectedNodePath = Me.FolderTree.SelectedNode.FullPath.ToString
                                If _selectedNodePath.StartsWith("Local Drives") Then
                                    SeventhActionButton.Enabled = False
                                Else
                                    SeventhActionButton.Enabled = True
                                End If

                                SixthActionButton.Enabled = True
                                TenthActionButton.Enabled = True
                                EleventhActionButton.Enabled = True
                                NinthActionButton.Enabled = True
                                TwelfthActionButton.Enabled = True
                                ThirteenthActionButton.Enabled = True
                                InheritCheckBox.Enabled = True
                                RightsLabel.Enabled = True

                            Else

                                ' Shows only the first recorded error description.
                                MsgBox(ErrorDescription.Item(0), MsgBoxStyle.Exclamation, GStr_MsgCap)
                                Exit Sub

                            End If

                            If trvSelectedNode.ImageKey = "RootDir" Then
                                trvSelectedNode.ImageKey = "RootDir"
                                trvSelectedNode.SelectedImageKey = "RootDir"
                            End If

                        End If
                    End If
                End If

            End If


            ' Set by OnNodeKeyDown for keys that should not toggle. In that case the handler stops
            ' after the button setup, leaving check images and the count unchanged.
            If _checkToggleGuard = True Then
                Exit Sub
            End If


            ' For checkbox-image nodes, either flag being set clears both and ends the handler
            ' without toggling, so each set flag suppresses one toggle.
            If (trvSelectedNode.ImageKey = "unchecked1") Or (trvSelectedNode.ImageKey = "checked1") Then
                If (_expansionComplete = True) Then
                    _expansionComplete = False
                    _expandedFlag = False
                    Exit Sub
                End If
                If _expandedFlag = True Then
                    _expandedFlag = False
                    _expansionComplete = False
                    Exit Sub
                End If

            End If

            ' Re-selecting the node makes FolderTree.SelectedNode refer to it for the image swaps
            ' below.
            FolderTree.SelectedNode = trvSelectedNode


            ' Selecting a checkbox-image node swaps checked1 and unchecked1 for both its normal
            ' and selected image.
            If trvSelectedNode.ImageKey = "unchecked1" Then
                FolderTree.SelectedNode.ImageKey = "checked1"
                FolderTree.SelectedNode.SelectedImageKey = "checked1"
            ElseIf trvSelectedNode.ImageKey = "checked1" Then
                FolderTree.SelectedNode.ImageKey = "unchecked1"
                FolderTree.SelectedNode.SelectedImageKey = "unchecked1"
            End If

            ' Server nodes are processed on every selection; scanserver nodes only when they have
            ' just become checked.
            If trvSelectedNode.Tag = "server" Or (trvSelectedNode.Tag = "scanserver" And trvSelectedNode.ImageKey = "checked1") Then

                If trvSelectedNode.GetNodeCount(False) > 0 Then
                    ' Shares are loaded only while the first child is still the "#SHARE#"
                    ' placeholder. The placeholders are removed first so that
                    ' ProcessManualUserServerInput fills in real children, and later selections
                    ' skip this step.
                    If (trvSelectedNode.Tag = "server") And (trvSelectedNode.FirstNode.Tag = "#SHARE#") Then

                        If trvSelectedNode.Nodes.ContainsKey("#SHARE#") Then
                            trvSelectedNode.Nodes.Item("#SHARE#").Remove()
                        End If
                        If trvSelectedNode.Nodes.ContainsKey("#USER_NAME#") Then
                            trvSelectedNode.Nodes.Item("#USER_NAME#").Remove()
                        End If

                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & trvSelectedNode.Text & "' ..."

                        ' Server nodes use the grandparent's text as the prefix with a final
                        ' False; scanserver nodes below use the parent's text with True.
                        ProcessManualUserServerInput(trvSelectedNode.Parent.Parent.Text & "\" & trvSelectedNode.Text, False, trvSelectedNode, False)

                        ' DoEvents lets the status text repaint before it is cleared.
                        System.Windows.Forms.Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""

                    End If
                    If trvSelectedNode.Tag = "scanserver" Then
                        If trvSelectedNode.GetNodeCount(False) > 0 Then
                            If (trvSelectedNode.FirstNode.Tag = "#USER_NAME#") Then

                                If trvSelectedNode.Nodes.ContainsKey("#SHARE#") Then
                                    trvSelectedNode.Nodes.Item("#SHARE#").Remove()
                                End If
                                If trvSelectedNode.Nodes.ContainsKey("#USER_NAME#") Then
                                    trvSelectedNode.Nodes.Item("#USER_NAME#").Remove()
                                End If

                                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & trvSelectedNode.Text & "' ..."

                                ProcessManualUserServerInput(trvSelectedNode.Parent.Text & "\" & trvSelectedNode.Text, False, trvSelectedNode, True)
                                System.Windows.Forms.Application.DoEvents()
                                My.Forms.MainForm.msg.Text = ""

                            End If
                        End If

                    End If

                End If

            End If


            ' A checked root-scan node has its shares enumerated on every server node beneath it.
            If (trvSelectedNode.Tag = "rootscan") And (trvSelectedNode.ImageKey = "checked1") Then

                TraverseEachServerNodeAndEnumerateShares(trvSelectedNode)
            End If

            ' Nodes that are neither checkbox-style nor DC, WKC or scanserver end here. A
            ' greencomputer node resets the count to 1; any other such node lowers it by one, for
            ' example from 3 to 2.
            If trvSelectedNode.ImageKey <> "unchecked" And trvSelectedNode.ImageKey <> "checked" And trvSelectedNode.Tag <> "DC" And trvSelectedNode.Tag <> "WKC" And trvSelectedNode.Tag <> "scanserver" And trvSelectedNode.ImageKey <> "unchecked1" And trvSelectedNode.ImageKey <> "checked1" Then

                If (trvSelectedNode.ImageKey = "greencomputer") Then
                    _checkedCount = 1
                Else
                    _checkedCount = _checkedCount - 1

                End If

                Exit Sub

            End If

            ' A leaf node changes the checked count by exactly one, in the direction of its
            ' check image or Checked value.
            If trvSelectedNode.GetNodeCount(False) = 0 Then

                'if node contains no child node
                If (gobjReportInfo.AllowDomainSelection) Then
                    If (gobjReportInfo.AllowDomainSelection = True) Then
                        ' When domain selection is allowed, the parent's check image is updated to
                        ' match this leaf.
                        ReportHelpers.SetParentNodeChkImage(trvSelectedNode)
                    End If
                End If


                If trvSelectedNode.Checked = True OrElse trvSelectedNode.ImageKey = "checked1" Then
                    _checkedCount = _checkedCount + 1

                Else
                    _checkedCount = _checkedCount - 1

                End If


            Else


                If (gobjReportInfo.AllowDomainSelection) Then
                    If (gobjReportInfo.AllowDomainSelection = True) Then
                        ' A server or scanserver node pushes its new state to its direct children,
                        ' changing only those in the opposite state.
                        If ((trvSelectedNode.Tag = "server") Or (trvSelectedNode.Tag = "scanserver")) Then


                            If trvSelectedNode.ImageKey = "checked1" Then
                                If (trvSelectedNode.Nodes.Count > 0) Then
                                    For Each trvNode In trvSelectedNode.Nodes
                                        If trvNode.ImageKey = "unchecked1" Then
                                            trvNode.ImageKey = "checked1"
                                        End If
                                    Next
                                End If
                            ElseIf (trvSelectedNode.ImageKey = "unchecked1") Then

                                If trvSelectedNode.Nodes.Count > 0 Then
                                    For Each trvNode In trvSelectedNode.Nodes
                                        If (trvNode.ImageKey = "checked1") Then
                                            trvNode.ImageKey = "unchecked1"
                                        End If
                                    Next
                                End If

                            End If
                        End If
                    End If

                End If

                ' A parent moves the count by its number of direct children. For example, checking
                ' a server with 4 shares takes the count from 1 to 5, and unchecking it brings it
                ' back to 1.
                i = trvSelectedNode.GetNodeCount(False)
                If (trvSelectedNode.Checked = True) OrElse trvSelectedNode.ImageKey = "checked1" Then

                    _checkedCount = _checkedCount + i

                Else
                    _checkedCount = _checkedCount - i

                End If

            End If
            ' Repaints the panel so the grids and control states shown match the new selection.
            MainPanel.Refresh()

            If blnConnectedtoSQlServer Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer

        Catch pErr As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AfterNodeSelect")
        Finally
            If blnConnectedtoSQlServer Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End Try
    End Sub

    Private Sub OnNoOpEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles FolderTree.Enter

    End Sub

#Region "Check-Uncheck Events for Shares selection to Add/Remove access"

    ''' <summary>
    ''' Space-like toggling from the keyboard. ReportHelpers decides which keys are ignored, and the
    ''' guard it sets also stops the next OnAfterNodeSelect from toggling.
    ''' </summary>
    Private Sub OnNodeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FolderTree.KeyDown

        Dim KeyCode As Short
        Dim Shift As Short

        KeyCode = CShort(e.KeyCode)
        ' Modifier flags live above bit 16 of KeyData, so integer division by &H10000 moves them
        ' down. For example, Shift+A is &H10041, which gives 1.
        Shift = CShort(e.KeyData \ &H10000)

        _checkToggleGuard = ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)

        If Not _checkToggleGuard AndAlso FolderTree.SelectedNode IsNot Nothing Then
            KeyCode = 0
            ' Checked is flipped before the direct call so the handler's count logic sees the
            ' toggled value. The next line flips it back, leaving Checked as it was.
            FolderTree.SelectedNode.Checked = IIf(FolderTree.SelectedNode.Checked = True, False, True)
            OnAfterNodeSelect(FolderTree, New TreeViewEventArgs(FolderTree.SelectedNode, TreeViewAction.Unknown))
            FolderTree.SelectedNode.Checked = IIf(FolderTree.SelectedNode.Checked = True, False, True)
        End If

    End Sub

#End Region

End Class
End Namespace
