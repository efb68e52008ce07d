' Covers several jobs of the permissions-modifier form: turning a FileSystemRights mask into
' display labels, filling FolderTree with computers, domains, saved share profiles and local
' drives, and collecting chosen accounts into SelectedAccountlist from either a ListView or the
' checked nodes of a TreeView. It also turns inheritance back on for a file or folder, shows a
' folder's owner, toggles two check boxes by hand, and adjusts the form when the settings tab or
' its location changes. Failures on paths are recorded in IsErrorFreeStatus and ErrorDescription,
' and caught exceptions are logged through mGlob.WriteToLog with the Err values. Callers then read
' those fields.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' Form for Modifying Permission for FileStore
''' </summary>
''' <remarks></remarks>
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

	''' <summary>
	''' Each flag group is tested with a masked equality, so a label is added only when every bit of
	''' that group is present. Because FullControl contains all the other groups, a FullControl mask
	''' gets every label. For example, FileSystemRights.Read yields "Read", "List Folder / Read
	''' Data", "Read Attributes", "Read Extended Attributes" and "Read Permissions", but not
	''' "ReadAndExecute", which also needs ExecuteFile. Labels are appended to the form's
	''' _accessLabels field, and that same list is returned, so any entries it already held stay in
	''' the result.
	''' </summary>
	Private Function GetRightsLabels(ByVal RightsPos As System.Security.AccessControl.FileSystemRights) As List(Of String)

        If (RightsPos And FileSystemRights.FullControl) = FileSystemRights.FullControl Then

            _accessLabels.Add("Full Control")

        End If

        If (RightsPos And FileSystemRights.Modify) = FileSystemRights.Modify Then

            _accessLabels.Add("Modify")

        End If

        If (RightsPos And FileSystemRights.Read) = FileSystemRights.Read Then

            _accessLabels.Add("Read")

        End If

        If (RightsPos And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then

            _accessLabels.Add("ReadAndExecute")

        End If

        If (RightsPos And FileSystemRights.Write) = FileSystemRights.Write Then

            _accessLabels.Add("Write")

        End If

        If (RightsPos And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then

            If (RightsPos And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then

                _accessLabels.Add("Traverse Folder / Execute File")

            End If

        End If

        If (RightsPos And FileSystemRights.ReadData) = FileSystemRights.ReadData Then

            If (RightsPos And FileSystemRights.ReadData) = FileSystemRights.ReadData Then

                _accessLabels.Add("List Folder / Read Data")

            End If

        End If

        If (RightsPos And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then

            _accessLabels.Add("Read Attributes")

        End If

        If (RightsPos And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then

            _accessLabels.Add("Read Extended Attributes")

        End If

        If (RightsPos And FileSystemRights.WriteData) = FileSystemRights.WriteData Then

            If (RightsPos And FileSystemRights.WriteData) = FileSystemRights.WriteData Then

                _accessLabels.Add("Create Files / Write Data")

            End If
        End If

        If (RightsPos And FileSystemRights.AppendData) = FileSystemRights.AppendData Then

            If (RightsPos And FileSystemRights.AppendData) = FileSystemRights.AppendData Then

                _accessLabels.Add("Create Folders / Append Data")

            End If

        End If
        If (RightsPos And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then

            _accessLabels.Add("Write Attributes")

        End If
        If (RightsPos And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then

            _accessLabels.Add("Write Extended Attributes")

        End If
        If (RightsPos And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then

            _accessLabels.Add("Delete Subfolders and Files")

        End If
        If (RightsPos And FileSystemRights.Delete) = FileSystemRights.Delete Then

            _accessLabels.Add("Delete")

        End If
        If (RightsPos And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then

            _accessLabels.Add("Read Permissions")

        End If
        If (RightsPos And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then

            _accessLabels.Add("Change Permissions")

        End If
        If (RightsPos And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then

            _accessLabels.Add("Take Ownership")

        End If
        ' These last three tests compare the whole value rather than testing bits. They match only
        ' when RightsPos equals the raw number exactly, with no other bit set.
        If RightsPos = CType(268435456, FileSystemRights) Then

            _accessLabels.Add("Full Control")

        End If
        If RightsPos = CType(-536805376, FileSystemRights) Then

            _accessLabels.Add("Modify")

        End If
        If RightsPos = CType(-1610612736, FileSystemRights) Then

            _accessLabels.Add("ReadAndExecute")

        End If
        Return _accessLabels
    End Function

    ''' <summary>
    ''' Menu click event for adding domain selection.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>While clicking menu it fill the treeview</remarks>
    Private Sub AddDomainNoRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddDomain.Click
        Try
            ' The tree is filled only in AD enumeration mode; otherwise the user just gets the
            ' information box. The tree is not cleared first, so new nodes are appended after any
            ' that already exist.
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                Dim host As String = ""
                Dim fip As Boolean = False
                ADConnectionManager.GetBindingOptions(host, fip, Nothing, True)
                ' The string argument is the only thing that differs between the two branches:
                ' "unchecked" is passed when domain selection is allowed, and "computers" when it
                ' is not.
                If gobjReportInfo.AllowDomainSelection = True Then
                    NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", True, True, False, False, False, False, False)
                    NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                Else
                    NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True, False, False, False, False, False)
                    NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                End If
            Else
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddDomain_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Collects Users and add in listview
    ''' </summary>
    ''' <param name="lvwSelectedAccounts">ListView of Searched User</param>
    ''' <remarks>This Module main purpose to collect Users </remarks>
    Public Sub CollectSelectedUsersfromListview(ByRef lvwSelectedAccounts As ListView)

        SelectedAccountlist.Clear()

        For Each objItem As ListViewItem In lvwSelectedAccounts.Items

            If Not String.IsNullOrEmpty(objItem.Text.Trim()) Then

                If Not SelectedAccountlist.Contains(objItem.Text.Trim()) Then

                    SelectedAccountlist.Add(objItem.Text.Trim())
                End If

            End If

        Next

    End Sub


    ''' <summary>
    ''' Collects Users and add in list
    ''' </summary>
    ''' <param name="trvShareFolder">TreeView of Searched User</param>
    ''' <param name="blnCollect">For collecting Users</param>
    ''' <remarks>This Module main purpose to collect Users</remarks>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        ' Walks the top-level nodes and then hands each one to SearchSharesSubNodesUsers, which
        ' descends the whole tree. SelectedAccountlist is not cleared here, so names are added to
        ' whatever it already holds. If an exception is thrown in this loop body, the remaining
        ' top-level nodes are skipped.
        Try
            Dim strShareName As String = String.Empty
            Dim strSharePath As String = String.Empty
            Dim blnIsScannedNodes As Boolean = False
            Dim intTotFiles As Integer = 0

            For Each objData As System.Windows.Forms.TreeNode In trvShareFolder.Nodes

                If objData IsNot Nothing And objData.ImageKey = "checked1" And Not (objData.Tag = "server" Or objData.Tag = "scanserver") Then

                    strSharePath = objData.Tag

                End If

                ' A node counts as a selected account only when all of these hold: its ImageKey is
                ' "checked1", its Tag is neither "server" nor "scanserver", and the Tag starts
                ' with the "*$^&@" marker. When it qualifies, the node's Text is stored, not its
                ' Tag.
                If objData.ImageKey = "checked1" And Not (objData.Tag = "server" Or objData.Tag = "scanserver") Then

                    strShareName = objData.Tag

                    Dim strServerPath As String = strShareName.Replace("*$^&@", "").Trim

                    If Not blnIsCanelled Then

                        If Not String.IsNullOrEmpty(strShareName) Then

                            If strShareName.StartsWith("*$^&@") Then

                                AddSelectedAccount(objData.Text)

                            End If
                        End If
                    End If
                End If
                ' The recursive call looks at this same node again. Each node is therefore
                ' examined more than once, and it is the Contains check in AddSelectedAccount that
                ' keeps each name in the list only once.
                SearchSharesSubNodesUsers(objData, blnIsCanelled, blnCollect)
            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedUsers")
        End Try
    End Sub



    ''' <summary>
    ''' This is the single place where tree nodes add names, and it ignores a name that is already
    ''' present, which makes the repeated visits during the tree walk harmless.
    ''' </summary>
    Private Sub AddSelectedAccount(ByVal strUserName As String)

        If Not SelectedAccountlist.Contains(strUserName) Then

            SelectedAccountlist.Add(strUserName)

        End If

    End Sub

    Private Sub AddCollectedUsersToListview(ByRef lvwAccounts As ListView, ByRef strServerpath As String, ByRef strPathname As String, ByVal strNodepath As String)
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedUsersToListview")
        End Try
    End Sub
    ''' <summary>
    ''' For collecting Users further
    ''' </summary>
    ''' <param name="PresentNode">TreeNode of Searched User</param>
    ''' <param name="blnCollect">For collecting Users or not</param>
    ''' <remarks>This Module main purpose to collect Users further</remarks>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        ' Checks PresentNode with the same rules as CollectSelectedUsers, then checks each direct
        ' child and recurses into it. Because each recursive call has its own Try, an exception
        ' below one child is logged and its siblings are still processed.
        Try
            Dim strShareName As String = String.Empty
            Dim strSharePath As String = String.Empty
            Dim blnIsScannedNodes As Boolean = False
            Dim intTotFiles As Integer = 0
            With PresentNode

                If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then

                    strSharePath = PresentNode.Tag

                End If

                If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then

                    strShareName = PresentNode.Tag

                End If

                Dim strServerPath As String = strShareName.Replace("*$^&@", "").Trim

                If Not blnIsCancelled Then

                    If Not String.IsNullOrEmpty(strShareName) Then

                        If strShareName.StartsWith("*$^&@") Then

                            AddSelectedAccount(PresentNode.Text)
                        End If

                    End If

                End If

                If PresentNode.Nodes.Count > 0 Then

                    For Each tvNode As System.Windows.Forms.TreeNode In PresentNode.Nodes

                        If tvNode IsNot Nothing Then
                            ' The share variables are reset for each child, so a value left over
                            ' from the previous sibling cannot make the marker test pass.
                            strSharePath = String.Empty
                            strSharePath = tvNode.Tag

                            strShareName = String.Empty
                            If tvNode.ImageKey = "checked1" And Not (tvNode.Tag = "server" Or tvNode.Tag = "scanserver") Then

                                strShareName = tvNode.Tag
                                Dim strNodeServerPath As String = strShareName.Replace("*$^&@", "").Trim
                                If Not blnIsCancelled Then
                                    If Not String.IsNullOrEmpty(strShareName) Then
                                        If strShareName.StartsWith("*$^&@") Then

                                            AddSelectedAccount(tvNode.Text)

                                        End If
                                    End If
                                End If

                            End If
                        End If

                        SearchSharesSubNodesUsers(tvNode, blnIsCancelled, blnCollect)

                    Next

                End If

            End With

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try

    End Sub

#Region "Toolbar Code"
    ''' <summary>
    ''' Set Image for Toolbar
    ''' </summary>
    ''' <param name="objToolBar">ToolBar of form</param>
    ''' <param name="objImageList">ImageList set for Toolbar</param>
    ''' <remarks>This is for Setting image for toolbar of form</remarks>
    Public Sub SetToolButtonsImage(ByRef objToolBar As System.Windows.Forms.ToolStrip, ByRef objImageList As Object)
        ' With On Error Resume Next, a failure on one item, or on the late-bound ImageList
        ' assignment, moves on to the next statement instead of ending the method.
        On Error Resume Next
        objToolBar.ImageList = objImageList

        For i As Int16 = 0 To objToolBar.Items.Count - 1

            ' Items whose Tag is empty or Nothing compare equal to "" and keep their current
            ' image. For all other items, the Tag is used as the key into the image list.
            If objToolBar.Items(i).Tag <> "" Then

                objToolBar.Items(i).ImageKey = objToolBar.Items(i).Tag

            End If

        Next

    End Sub

#End Region


#Region "SERVER COLLECTED USING SW COMPACT.EXE"


#Region "Properties"

#End Region

#End Region

    Private Sub PopupRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuPopupRefresh.Click
        Try

            ' The tree is emptied before LoadAccounts so reloaded nodes are not added next to the
            ' old ones. AddButton is left disabled, and nothing in this method turns it back on.
            FolderTree.Nodes.Clear()
            AddButton.Enabled = False
            LoadAccounts()
            ResetPanels()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MnuPopupRefresh_Click")
        End Try

    End Sub

    Private Sub RefreshDomain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshDomain.Click
        Try

            FolderTree.Nodes.Clear()
            AddButton.Enabled = False
            LoadAccounts()
            ResetPanels()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRefreshDomain_Click")
        End Try
    End Sub

    ''' <summary>
    ''' EveryTime if User change domain it search for all domain and fill tree
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>If you Change domain it search for domain and fill tree.</remarks>
    Private Sub AddDomain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolButton.Click
        ' Unlike AddDomainNoRefresh_Click, this adds saved share profiles and local drives when
        ' domain selection is allowed, and it calls ResetPanels afterwards. The fill calls append,
        ' so their order decides the order of the groups in the tree.
        Try
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                Dim host As String = ""
                Dim fip As Boolean = False
                ADConnectionManager.GetBindingOptions(host, fip, Nothing, True)
                If gobjReportInfo.AllowDomainSelection = True Then
                    NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", True, True, False, False, False, False, False)
                    LoadSavedShareProfiles(FolderTree, False)
                    NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    LoadLocalDrives(FolderTree)
                Else
                    NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True, False, False, False, False, False)
                    NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                End If
                ResetPanels()
            Else
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddDomain_Click")
        End Try

    End Sub
    ''' <summary>
    ''' Refresh the Domain Search
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>When This button is clicked, it search for domain then fill the tree.</remarks>
    Private Sub RefreshDomainTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolButton.Click
        Try

            FolderTree.Nodes.Clear()
            AddButton.Enabled = False
            LoadAccounts()
            ResetPanels()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRefreshDomain_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Builds one "Local Drives" root, keyed "LOCAL DRIVES", and adds one child for each logical
    ''' drive. Calling this again keeps the single root but appends another set of drive nodes under
    ''' it.
    ''' </summary>
    Private Sub LoadLocalDrives(ByRef tvwTrustee As TreeView)
        Dim myDrives As String()
        Dim Folder As TreeNode

        myDrives = Directory.GetLogicalDrives
        tvwTrustee.Refresh()
        tvwTrustee.ImageList = My.Forms.MainForm.img16by16

        ' The ImageList is assigned before any nodes are added so that the "System" and "RootDir"
        ' image keys resolve.
        If myDrives.Count > 0 Then

            Dim myDrive As String
            If Not tvwTrustee.Nodes.ContainsKey("LOCAL DRIVES") Then

                tvwTrustee.Nodes.Add("LOCAL DRIVES", "Local Drives")
                tvwTrustee.Nodes("LOCAL DRIVES").ImageKey = "System"
                tvwTrustee.Nodes("LOCAL DRIVES").SelectedImageKey = "System"
                tvwTrustee.Nodes("LOCAL DRIVES").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                tvwTrustee.Nodes("LOCAL DRIVES").Text = tvwTrustee.Nodes("LOCAL DRIVES").Text & String.Empty

            End If

            For Each myDrive In myDrives

                Dim nodeLocalItem As TreeNode
                If tvwTrustee.Nodes.ContainsKey("LOCAL DRIVES") Then

                    ' All drive nodes share the key "RootDir"; the drive string, such as "C:\", is
                    ' shown as the node text.
                    nodeLocalItem = tvwTrustee.Nodes("LOCAL DRIVES").Nodes.Add("RootDir", myDrive)
                    nodeLocalItem.ImageKey = "RootDir"

                End If

                ' The "#FOLDER#" child is a placeholder. A node that has a child is drawn with an
                ' expand marker, which lets the drive be expanded before its real contents are
                ' read.
                If Not nodeLocalItem.Nodes.ContainsKey("#FOLDER#") Then

                    Folder = nodeLocalItem.Nodes.Add("#FOLDER#", "Folder")
                    Folder.Tag = "#FOLDER#"

                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Clears the protection flag on the path's access rules. SetAccessRuleProtection(False, …)
    ''' lets rules from the parent apply again, and the explicit rules already on the object are
    ''' kept. Only the Access section is read, so only the DACL is written back. A path that is
    ''' neither a directory nor a file, or any exception, sets IsErrorFreeStatus to False and adds a
    ''' message to ErrorDescription unless that message is already there.
    ''' </summary>
    Private Sub AllowInheritedPermission(ByVal strPath As String)
        Try
            statusupdater.OnProcessStatusUpdate("Allowing inheritance...")
            Dim objFileSecurity As FileSecurity
            ' The directory test runs first; only when no directory exists is the path tried as a
            ' file.
            If Directory.Exists(strPath) Then
                Dim objDirSecurity As DirectorySecurity = Directory.GetAccessControl(strPath, AccessControlSections.Access)
                Dim objDirInfo As New DirectoryInfo(strPath)
                objDirSecurity.SetAccessRuleProtection(False, True)
                Directory.SetAccessControl(strPath, objDirSecurity)
                objDirInfo.SetAccessControl(objDirSecurity)
            ElseIf File.Exists(strPath) Then
                objFileSecurity = File.GetAccessControl(strPath, AccessControlSections.Access)
                Dim objFileInfo As New FileInfo(strPath)
                objFileSecurity.SetAccessRuleProtection(False, True)
                File.SetAccessControl(strPath, objFileSecurity)
                objFileInfo.SetAccessControl(objFileSecurity)
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(strPath & " not found") Then
                    ErrorDescription.Add(strPath & " not found")
                End If
                mGlob.WriteToLog(Err.Number, strPath & " not found", MODULE_NAME, "AllowinheritedpermissionfromParent")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AllowInheritedPermissionfromparent")
        End Try
    End Sub

    ''' <summary>
    ''' This Module shows the information regarding Owner of File or Folder.
    ''' </summary>
    ''' <remarks>File or Folder is selected then it fires the event and use for displaying the owner information</remarks>
    ''' <history>Dec 10,2010</history>
    Private Sub ShowCurrentOwner(ByVal strExtractCurrentItemValue As String)

        ' The label is reset before the ACL is read. This method has no Try, so if reading the ACL
        ' or translating the owner throws, the exception reaches the caller and the label is left
        ' without a name.
        OwnerLabel.Text = "Current owner: "
        Dim strCurAFolder As String
        Dim ACL As System.Security.AccessControl.DirectorySecurity
        Dim OSid As SecurityIdentifier
        Dim dir_info As New System.IO.DirectoryInfo(strExtractCurrentItemValue)
        ACL = dir_info.GetAccessControl

        strCurAFolder = strExtractCurrentItemValue
        Dim strComputerName As String = ""
        ' The computer name is taken from the UNC path so that TranslateAccountSid can resolve the
        ' owner SID against that machine. It is called with strComputerName set to "" before the
        ' call.
        NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strCurAFolder, strComputerName)
        OSid = CType(ACL.GetOwner(GetType(SecurityIdentifier)), SecurityIdentifier)
        OwnerLabel.Text = "Current owner: " & mGlob.TranslateAccountSid(OSid, strComputerName, " ", " ")

    End Sub


    ''' <summary>
    ''' The box does not check itself (AutoCheck is off), so a Space press flips Checked here once,
    ''' on KeyUp, and a click flips it in the MouseClick handler below.
    ''' </summary>
    Private Sub ToggleCheckBoxOnKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ApplyToAllCheckBox.KeyUp

        If e.KeyCode = Keys.Space Then
            If ApplyToAllCheckBox.Checked Then
                ApplyToAllCheckBox.Checked = False
            Else
                ApplyToAllCheckBox.Checked = True
            End If
        End If
    End Sub

    Private Sub ToggleCheckBoxOnMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ApplyToAllCheckBox.MouseClick

        If ApplyToAllCheckBox.Checked Then
            ApplyToAllCheckBox.Checked = False
        Else
            ApplyToAllCheckBox.Checked = True
        End If


    End Sub
    ''' <summary>
    ''' Works the same way as the ApplyToAllCheckBox pair: releasing Space or clicking the box
    ''' inverts Checked once. Assigning Checked raises CheckedChanged whenever the value actually
    ''' changes.
    ''' </summary>
    Private Sub ToggleSecondCheckBoxOnKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles InheritanceCheckBox.KeyUp

        If e.KeyCode = Keys.Space Then
            If InheritanceCheckBox.Checked Then
                InheritanceCheckBox.Checked = False
            Else
                InheritanceCheckBox.Checked = True

            End If
        End If
    End Sub
    Private Sub ToggleSecondCheckBoxOnMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles InheritanceCheckBox.MouseClick

        If InheritanceCheckBox.Checked Then
            InheritanceCheckBox.Checked = False
        Else
            InheritanceCheckBox.Checked = True

        End If
    End Sub
    ''' <summary>
    ''' Event not in need
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnEmptyEvent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmboxRightsOption.SelectedIndexChanged

    End Sub

    Private Sub OnEmptyNotify_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddButton.Click

    End Sub


    ''' <summary>
    ''' Returns the last backslash-separated segment of a UNC path. "\\srv\share\dir" becomes
    ''' "srv\share\dir", is split into "srv", "share" and "dir", and "dir" is returned. A path not
    ''' starting with "\\" returns String.Empty, and a trailing backslash, as in "\\srv\share\",
    ''' also returns String.Empty because the last segment is empty.
    ''' </summary>
    Public Function GetPathNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String

        Dim strremove As String
        Dim strSpliter() As String
        Dim strServerName As String = String.Empty

        Try

            If ShareFolderUNCPath.StartsWith("\\") Then
                strremove = ShareFolderUNCPath.Remove(0, 2)

                strSpliter = Split(strremove, "\")

                strServerName = strSpliter(strSpliter.Count - 1)

            End If


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerNameFromUNCPath")
        End Try

        Return strServerName
    End Function
    Private Sub ApplyEnumerationMode(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsTabs.SelectedIndexChanged
        ' This runs only when the tab at index 1 becomes selected. The enumeration settings are
        ' reloaded first, so the controls reflect the current stored values.
        If SettingsTabs.SelectedIndex = 1 Then
            mGlob.GetEnumSettings()
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                GroupAccountRadio.Checked = True
                OnNetBrowserCheckedChanged(sender, e)
            Else
                ' The three AD flags are copied straight onto AllowCheckBox, DenyCheckBox and
                ' InheritCheckBox. If all three are False, DenyCheckBox is forced on so that at
                ' least one box is checked.
                AllowCheckBox.Checked = ADConnectionManager.IsADDomainControllers
                DenyCheckBox.Checked = ADConnectionManager.IsADServers
                InheritCheckBox.Checked = ADConnectionManager.IsADWorkstations
                UserAccountRadio.Checked = True
                If ADConnectionManager.IsADDomainControllers = False And _
                ADConnectionManager.IsADServers = False And _
                ADConnectionManager.IsADWorkstations = False Then
                    DenyCheckBox.Checked = True
                End If
                ' Setting a radio button's Checked raises CheckedChanged only when the value
                ' changes. Calling OnNetBrowserCheckedChanged directly makes it run even when the
                ' radio was already selected.
                OnNetBrowserCheckedChanged(sender, e)
            End If
            NtfsSecurityReports.ReportHelpers.SetToolBarButtonsImage(MainToolStrip, IconImages)
        End If
    End Sub



    ''' <summary>
    ''' When AppConstants.IsLocationChanged is set, a move makes this form an MDI child of MainForm.
    ''' IsMdiContainer has to be True on MainForm before it is assigned as MdiParent, because
    ''' WinForms throws if the parent is not an MDI container; that is why the flag is set first.
    ''' </summary>
    Private Sub UpdateMdiParentOnMove(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        If NtfsSecurityReports.AppConstants.IsLocationChanged Then
            If IsNothing(Me.MdiParent) Then
                My.Forms.MainForm.IsMdiContainer = True
                Me.MdiParent = My.Forms.MainForm
            End If
            If Me.MdiParent.IsMdiContainer = False Then
                Me.MdiParent.IsMdiContainer = True
            End If
            Me.MdiParent.Refresh()
        End If
    End Sub
End Class
End Namespace
