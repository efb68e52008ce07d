' Drives a folder and share tree in which pressing Enter picks a target path, loads its
' access-control accounts into the user and group grids, and toggles check images that keep a
' running count of checked nodes. Longer work goes through statusupdater: StartProcess with a
' process name raises ProcessStart, and HandleProcessStart routes that name to LoadAccounts,
' EnumerateAccounts or EnableInheritance. EnumerateAccounts reports its outcome through
' IsErrorFreeStatus and ErrorDescription. The key handler reads these as soon as StartProcess
' returns. LoadAccounts fills the tree from file servers, local drives, scan-profile computers and
' saved share profiles. Selecting in the account tree rebuilds either the basic or the advanced
' permission grid.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI
Imports System.IO
Imports System.Security.AccessControl
Imports System.ComponentModel
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles
Imports Pelvera.NTFSSuite.Ribbon
Imports System.Security.Permissions
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

#Region "Declarations"

#End Region

#Region "Statusupdate Properties"

#End Region ' STATUSUPDATE Properties

#Region "Statusupdate Functions"

    ''' <summary>
    ''' Switches the status bar to marquee style, then runs the job named by e.ProcessName; any
    ''' other name only changes the style.
    ''' </summary>
    Private Sub HandleProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles statusupdater.ProcessStart

        statusupdater.MarqueeStyle = True
        Select Case e.ProcessName
            Case "LoadAccounts"
                LoadAccounts()
            Case "EnumerateAccounts"
                ' Reads the SelectedUncPath field, so the caller must set it before starting this
                ' process, as the Enter-key handler does.
                EnumerateAccounts(SelectedUncPath)
            Case "Allowinheritance"
                EnableInheritance(_password)
        End Select

    End Sub

#End Region

#Region "Form Functions"

    ''' <summary>
    ''' Acts only on Enter. It resolves the selected node's path and enumerates its accounts, then
    ''' toggles the node's check image and adjusts _checkedCount by the node's kind and child count.
    ''' </summary>
    Private Sub HandleTreeKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles FolderTree.KeyPress
        Dim intParentSubNodeCount As Short
        Dim bool_backendcheck As Boolean
        Dim selectedparentnode As TreeNode
        If e.KeyChar = ChrW(Keys.Enter) Then
            ' Marks the key as handled so the TreeView does not also process the Enter press
            ' itself.
            e.Handled = True
            selectedparentnode = FolderTree.SelectedNode
            Dim ComputerName As String = String.Empty
            Dim DomainName As String = String.Empty
            Dim DomainDns As String = String.Empty
            Dim DomainController As Object = Nothing
            Dim UserName As String = ""
            Try
                ' Remembers whether the backend was SQL Server, because it is forced to MSAccess
                ' for the rest of this handler and must be put back afterwards.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bool_backendcheck = True
                End If
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                ' Every action button and the inheritance box stay disabled unless enumeration
                ' below succeeds. A failed path lookup or an empty domain leaves them off without
                ' any message.
                ResetView()
                Me.SeventhActionButton.Enabled = False
                Me.SixthActionButton.Enabled = False
                Me.TenthActionButton.Enabled = False
                Me.EleventhActionButton.Enabled = False
                Me.TwelfthActionButton.Enabled = False
                Me.ThirteenthActionButton.Enabled = False
                Me.NinthActionButton.Enabled = False
                Me.InheritCheckBox.Enabled = False
                Me.InheritCheckBox.Checked = False

                ' A share node that is not tagged ScanShares keeps its path in Text. The
                ' connection argument joins the great-grandparent's text and the parent's text,
                ' for example "DomainA" and "Server1" give "DomainA\Server1".
                If (selectedparentnode.ImageKey = "shares" And Not (selectedparentnode.Tag = "ScanShares")) Then
                    SelectedUncPath = selectedparentnode.Text
                    ProcessshareinputandConnect(selectedparentnode.Parent.Parent.Parent.Text & "\" & selectedparentnode.Parent.Text, True, selectedparentnode, True)
                    ' Enumeration runs only when the computer name parses from the path, the
                    ' domain lookup succeeds and the returned domain name is not empty.
                    If GetComputerNameFromUncPath(SelectedUncPath, ComputerName) Then
                        If GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, DomainName, DomainDns, DomainController) Then
                            If Not ISEmpty(DomainName) Then
                                Me.statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)

                                ' Depends on EnumerateAccounts having set this flag during
                                ' StartProcess. This branch shows a fixed "Access is denied" text
                                ' instead of the stored error.
                                If IsErrorFreeStatus Then
                                    FillAccountGrids(UsersGrid, GroupsGrid)
                                    Me.SeventhActionButton.Enabled = True
                                    GroupsGrid.Show()
                                    UsersGrid.Show()
                                    Me.SixthActionButton.Enabled = True
                                    Me.TenthActionButton.Enabled = True
                                    Me.NinthActionButton.Enabled = True
                                    Me.EleventhActionButton.Enabled = True
                                    Me.TwelfthActionButton.Enabled = True
                                    Me.ThirteenthActionButton.Enabled = True
                                    Me.InheritCheckBox.Enabled = True
                                Else
                                    MsgBox("Access is denied", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    Exit Sub
                                End If

                            End If
                        End If

                    End If
                ElseIf selectedparentnode.ImageKey = "Folder" Or selectedparentnode.ImageKey = "Openfolder" Or selectedparentnode.ImageKey = "File" Or selectedparentnode.Tag = "ScanShares" Then
                    ' Folder, file and ScanShares nodes keep their full path in Name rather than
                    ' Text.
                    SelectedUncPath = selectedparentnode.Name
                    If GetComputerNameFromUncPath(SelectedUncPath, ComputerName) Then
                        If GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, DomainName, DomainDns, DomainController) Then
                            If Not ISEmpty(DomainName) Then
                                Me.statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                                If IsErrorFreeStatus Then
                                    FillAccountGrids(UsersGrid, GroupsGrid)
                                    Me.SeventhActionButton.Enabled = True
                                    Me.SixthActionButton.Enabled = True
                                    Me.TenthActionButton.Enabled = True
                                    Me.EleventhActionButton.Enabled = True
                                    Me.NinthActionButton.Enabled = True
                                    Me.TwelfthActionButton.Enabled = True
                                    Me.ThirteenthActionButton.Enabled = True
                                    Me.InheritCheckBox.Enabled = True
                                Else
                                    ' Shows the first message EnumerateAccounts stored when it
                                    ' caught an exception.
                                    MsgBox(ErrorDescription(0), MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If

                ' Stops before any check-image toggling. Leaving here still reaches the Finally
                ' block, so the backend setting is restored.
                If _checkToggleGuard Then
                    Exit Sub
                End If

                ' For nodes with check images, a pending _expansionComplete or _expandedFlag uses
                ' up this key press: both flags are reset and the image is not toggled.
                If selectedparentnode.ImageKey = "unchecked1" Or selectedparentnode.ImageKey = "checked1" Then
                    If _expansionComplete Then
                        _expansionComplete = False
                        _expandedFlag = False
                        Exit Sub
                    Else
                        If Me._expandedFlag Then
                            _expandedFlag = False
                            _expansionComplete = False
                            Exit Sub
                        End If
                    End If
                End If

                ' Flips between "unchecked1" and "checked1" on both ImageKey and SelectedImageKey,
                ' so the node looks the same while it is selected.
                Me.FolderTree.SelectedNode = selectedparentnode
                If selectedparentnode.ImageKey = "unchecked1" Then
                    Me.FolderTree.SelectedNode.ImageKey = "checked1"
                    Me.FolderTree.SelectedNode.SelectedImageKey = "checked1"
                ElseIf selectedparentnode.ImageKey = "checked1" Then
                    Me.FolderTree.SelectedNode.ImageKey = "unchecked1"
                    Me.FolderTree.SelectedNode.SelectedImageKey = "unchecked1"

                End If

                ' Loads children on demand. A "server" node whose first child is the "#SHARE#"
                ' placeholder, or a checked "scanserver" node whose first child is "#USER_NAME#",
                ' has both placeholders removed and then its shares enumerated.
                If selectedparentnode.Tag = "server" Or (selectedparentnode.Tag = "scanserver" And selectedparentnode.ImageKey = "checked1") Then
                    If selectedparentnode.GetNodeCount(False) > 0 AndAlso (selectedparentnode.Tag = "server" And selectedparentnode.FirstNode.Tag = "#SHARE#") Then
                        If selectedparentnode.Nodes.ContainsKey("#SHARE#") Then
                            selectedparentnode.Nodes("#SHARE#").Remove()
                        End If
                        If selectedparentnode.Nodes.ContainsKey("#USER_NAME#") Then
                            selectedparentnode.Nodes("#USER_NAME#").Remove()
                        End If
                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & selectedparentnode.Text & "' ..."
                        ' Server nodes build the path from the grandparent's text, while
                        ' scanserver nodes below use the parent's text and pass True as the last
                        ' argument.
                        ProcessManualUserServerInput(selectedparentnode.Parent.Parent.Text & "\" & selectedparentnode.Text, False, selectedparentnode, False)
                        ' Lets the status text paint before it is cleared again.
                        Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                    End If
                    ' Reached only when the scanserver node is checked, because the outer
                    ' condition requires "checked1" for that tag.
                    If selectedparentnode.Tag = "scanserver" Then
                        If selectedparentnode.GetNodeCount(False) > 0 AndAlso selectedparentnode.FirstNode.Tag = "#USER_NAME#" Then
                            If selectedparentnode.Nodes.ContainsKey("#SHARE#") Then
                                selectedparentnode.Nodes("#SHARE#").Remove()
                            End If
                            If selectedparentnode.Nodes.ContainsKey("#USER_NAME#") Then
                                selectedparentnode.Nodes("#USER_NAME#").Remove()
                            End If
                            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & selectedparentnode.Text & "' ..."
                            ProcessManualUserServerInput(selectedparentnode.Parent.Text & "\" & selectedparentnode.Text, False, selectedparentnode, True)
                            Application.DoEvents()
                            My.Forms.MainForm.msg.Text = ""
                        End If
                    End If
                End If
                ' Checking a "rootscan" node enumerates shares under each server node beneath it.
                If selectedparentnode.Tag = "rootscan" And selectedparentnode.ImageKey = "checked1" Then
                    TraverseEachServerNodeAndEnumerateShares(selectedparentnode)
                End If

                ' Nodes without check images, other than DC, WKC and scanserver nodes, do not add
                ' by child count. A "greencomputer" node resets the count to 1, and any other such
                ' node lowers it by one. Both then exit early, skipping the panel refresh.
                If selectedparentnode.ImageKey <> "unchecked" And selectedparentnode.ImageKey <> "checked" And selectedparentnode.Tag <> "DC" And selectedparentnode.Tag <> "WKC" And selectedparentnode.Tag <> "scanserver" And selectedparentnode.ImageKey <> "unchecked1" And selectedparentnode.ImageKey <> "checked1" Then

                    If selectedparentnode.ImageKey = "greencomputer" Then
                        _checkedCount = 1
                        Exit Sub
                    Else
                        _checkedCount = _checkedCount - 1
                        Exit Sub
                    End If

                Else

                    ' A leaf node moves the count by exactly one, following its check image or TreeNode.Checked.
                    If (selectedparentnode.GetNodeCount(False) = 0) Then
                        ' When domain selection is allowed, the parent's check image is updated to
                        ' reflect this leaf before the leaf's own state is counted.
                        If gobjReportInfo.AllowDomainSelection Then
                            SetParentNodeChkImage(selectedparentnode)
                        End If
                        If selectedparentnode.Checked = True OrElse selectedparentnode.ImageKey = "checked1" Then
                            _checkedCount = _checkedCount + 1
                        Else
                            _checkedCount = _checkedCount - 1
                        End If

                    Else

                        ' Copies a server or scanserver node's new state to its direct children's
                        ' ImageKey only. Grandchildren and SelectedImageKey are left unchanged.
                        If gobjReportInfo.AllowDomainSelection Then
                            If selectedparentnode.Tag = "server" Or selectedparentnode.Tag = "scanserver" Then
                                If selectedparentnode.ImageKey = "checked1" Then
                                    If selectedparentnode.Nodes.Count > 0 Then
                                        Dim objChildnode As TreeNode
                                        For Each objChildnode In selectedparentnode.Nodes
                                            If objChildnode.ImageKey = "unchecked1" Then
                                                objChildnode.ImageKey = "checked1"
                                            End If
                                        Next
                                    End If
                                ElseIf selectedparentnode.ImageKey = "unchecked1" Then
                                    If selectedparentnode.Nodes.Count > 0 Then
                                        Dim objChildnode As TreeNode
                                        For Each objChildnode In selectedparentnode.Nodes
                                            If objChildnode.ImageKey = "checked1" Then
                                                objChildnode.ImageKey = "unchecked1"
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                        End If

                        ' A parent moves the count by its number of direct children. Checking a
                        ' server with 5 shares adds 5, and unchecking it removes 5. More than
                        ' 32767 children makes CShort throw, and that exception is logged below.
                        intParentSubNodeCount = CShort(selectedparentnode.GetNodeCount(False))
                        If selectedparentnode.Checked = True OrElse selectedparentnode.ImageKey = "checked1" Then
                            _checkedCount = _checkedCount + intParentSubNodeCount
                        Else
                            _checkedCount = _checkedCount - intParentSubNodeCount
                        End If
                    End If

                End If

                MainPanel.Refresh()

                If bool_backendcheck Then
                    ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                End If
            Catch ex As Exception
                ' Failures are only logged, using the Err object's number and description, and the
                ' user sees no message.
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_Keypress")
            Finally
                If bool_backendcheck Then
                    ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                End If
            End Try

        End If
    End Sub

    Private Sub HandleTreeMouseEvent(ByVal sender As Object, ByVal e As MouseEventArgs) Handles FolderTree.MouseClick

    End Sub

    ''' <summary>
    ''' Explains a failed share enumeration for strSharePath. When the domain lookup succeeds with
    ''' an empty domain name, a generic message is shown. When the lookup fails, the text at index 1
    ''' of DomainController is shown if it is present. If the computer name cannot be parsed, or the
    ''' lookup returns a non-empty domain, nothing is shown.
    ''' </summary>
    Private Sub ReportShareEnumerationFailure(ByVal strSharePath As String)
        Dim ComputerName As String = String.Empty
        Dim ErrorMessage As String
        Dim DomainName As String = String.Empty
        Dim DomainDns As String
        DomainDns = String.Empty
        Dim DomainController As Object = Nothing
        ErrorMessage = ""
        If GetComputerNameFromUncPath(strSharePath, ComputerName) Then
            If GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, DomainName, DomainDns, DomainController) Then
                If ISEmpty(DomainName) Then
                    MsgBox("Unable to Enumerate the Share Directory list.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            Else
                ErrorMessage = "An unknown error occurred."
                If Not IsNothing(DomainController) Then
                    ErrorMessage = CStr(DomainController(1))
                    DomainController = Nothing
                End If
                MsgBox("Unable to Enumerate the Shares Folder list." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(ComputerName) & ":" & vbCrLf & ErrorMessage, MsgBoxStyle.Exclamation, GStr_MsgCap)
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets IsErrorFreeStatus and ErrorDescription first, so the caller sees only this run's
    ''' result. A Nothing path leaves the grids and lists untouched and still reports success.
    ''' </summary>
    Private Sub EnumerateAccounts(ByVal s_linknames As String)

        Try
            IsErrorFreeStatus = True
            ErrorDescription.Clear()
            If Not s_linknames Is Nothing Then
                ' Clears the shared share enumeration and the grids, and makes Selectedpath hold
                ' only this path, so results from an earlier target cannot mix in.
                mGlob.shareEnum.Clear()
                Selectedpath.Clear()
                Selectedpath.Add(s_linknames)
                GroupsGrid.Rows.Clear()
                UsersGrid.Rows.Clear()
                Err.Clear()
                ' A directory and a file are loaded by different routines. If the path is neither,
                ' nothing is loaded, but the status still reads as success.
                If Directory.Exists(s_linknames) Then
                    LoadDirectoryAccounts(s_linknames)
                ElseIf File.Exists(s_linknames) Then
                    LoadFileAccounts(s_linknames)
                End If
                Err.Clear()
            End If

        Catch ex As Exception
            ' Sets the failure state that the Enter-key handler checks, and stores the message
            ' that the folder branch shows as ErrorDescription(0).
            IsErrorFreeStatus = False
            ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateAccounts")
        End Try


    End Sub

    ''' <summary>
    ''' Builds the "SCAN SHARE" root from the saved profile names. Each profile gets a "#FOLDER#"
    ''' placeholder child, and an "Add new profile" link node goes after them. If the lookup fails,
    ''' only the root and the link are added. If it succeeds with no names, nothing is added.
    ''' </summary>
    Private Sub LoadSavedShareProfiles(ByRef tvTree As TreeView, Optional ByVal bool_displayfullpath As Boolean = False)
        Dim TempNode, tvRoot As TreeNode
        Dim strKey As String
        Dim strProfileNames As New List(Of String)
        Dim lng_bytessize As Long = 0
        Dim intProfilecounts As Integer = 0

        Cursor.Current = Cursors.WaitCursor
        Try

            If GetSavedShareProfiles(strProfileNames) Then
                If strProfileNames.Count > 0 Then
                    If tvTree.Nodes.ContainsKey("SCAN SHARE") = False Then
                        tvTree.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                        tvTree.Nodes("SCAN SHARE").ImageKey = "dots"
                        tvTree.Nodes("SCAN SHARE").SelectedImageKey = "dots"
                        tvTree.Nodes("SCAN SHARE").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                        tvTree.Nodes("SCAN SHARE").Text &= String.Empty
                    Else
                        ' Existing profile children are cleared only when bool_displayfullpath is
                        ' True. Otherwise new profile nodes are appended to what is already there.
                        If bool_displayfullpath Then
                            tvTree.Nodes("SCAN SHARE").Nodes.Clear()
                        End If
                    End If


                    For Each strKey In strProfileNames
                        If tvTree.Nodes.ContainsKey("SCAN SHARE") Then
                            ' Every profile node gets the same key "ShareList", so a lookup by
                            ' that key finds only the first one.
                            TempNode = tvTree.Nodes("SCAN SHARE").Nodes.Add("ShareList", strKey)
                            TempNode.ImageKey = "ShareList"
                        End If

                        If TempNode.Nodes.ContainsKey("#FOLDER#") = False Then
                            ' The placeholder is tagged "#FOLDER#" so the node shows an expand
                            ' marker before its folders are loaded.
                            tvRoot = TempNode.Nodes.Add("#FOLDER#", "Folder")
                            tvRoot.Tag = "#FOLDER#"
                        End If
                    Next
                    ' Added after the loop so the link always comes last among the profiles.
                    tvTree.Nodes("SCAN SHARE").Nodes.Add("Share", "Add new profile")
                    tvTree.Nodes("SCAN SHARE").Nodes("Share").ForeColor = Color.Blue
                    tvTree.Nodes("SCAN SHARE").Nodes("Share").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)

                    tvTree.Nodes("SCAN SHARE").Nodes("Share").Tag = "Share"
                    tvTree.Nodes("SCAN SHARE").Nodes("Share").ImageKey = "dots"
                    tvTree.Nodes("SCAN SHARE").Nodes("Share").SelectedImageKey = "dots"
                End If
            Else
                TempNode = tvTree.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                TempNode.ImageKey = "dots"
                TempNode.SelectedImageKey = "dots"
                TempNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                TempNode.Text &= String.Empty
                ' This second font assignment replaces the Tahoma font set just above.
                TempNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                TempNode.Nodes.Add("Share", "Add new profile").ForeColor = Color.Blue
                TempNode.Nodes("Share").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                TempNode.Nodes("Share").ImageKey = "dots"
                TempNode.Nodes("Share").SelectedImageKey = "dots"
            End If

            ' Expands the root in FolderTree, whichever tree was passed in as tvTree.
            If FolderTree.Nodes.ContainsKey("SCAN SHARE") Then
                FolderTree.Nodes("SCAN SHARE").Expand()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSavedShareProfiles")
        Finally
            ' Restores the cursor whether or not loading threw.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the scan as a permissions report, then fills FolderTree in a fixed order: file
    ''' servers, local drives, scan-profile computers, saved share profiles. The two branches differ
    ''' only in the third argument and in the image key, "greencomputers" or "computers".
    ''' </summary>
    Private Sub LoadAccounts()

        Dim objScaninfo As New SearchInfo

        ' Marks report input as already given before the tree is filled.
        ReportHelpers.IsInputAlreadyGiven = True
        objScaninfo.IsPermissionsReport = True
        objScaninfo.ReportID = ReportHelpers.REPORT_ID
        objScaninfo.EnableApplyToOption = False
        objScaninfo.OperationMode = True
        objScaninfo.HostSelectionDescriptionType = 2

        My.Forms.MainForm.msg.Text = "Loading available domains..."
        If objScaninfo.AllowDomainSelection Then
            FillFileServerNodes(FolderTree, False)
            PopulateLocalDrives(FolderTree)

            Call FillTreeWithScanProfileComputersWithDomains(FolderTree, objScaninfo.LoadOnlyDomain, False, "greencomputers", False, True, False, True, False, False, False)

            LoadSavedShareProfiles(FolderTree, False)
        Else
            FillFileServerNodes(FolderTree, False)
            PopulateLocalDrives(FolderTree)
            FillTreeWithScanProfileComputersWithDomains(FolderTree, objScaninfo.LoadOnlyDomain, True, "computers", False, True, False, True, False, False, False)
            LoadSavedShareProfiles(FolderTree, False)
        End If


        ' Expects at least two root nodes after loading. With fewer, the index throws inside this
        ' process.
        Me.FolderTree.Nodes(0).Expand()
        Me.FolderTree.Nodes(1).Expand()

    End Sub

    ''' <summary>
    ''' Skips any node with more than one descendant (GetNodeCount(True) counts the whole subtree)
    ''' and the "Advanced Permissions" node. A root node shows the basic grid. A child node shows
    ''' the advanced grid for its account, with its ImageIndex used as the account index.
    ''' </summary>
    Private Sub HandleAccountsAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)

        Dim selectedNode As TreeNode
        selectedNode = e.Node
        Dim strAccountname As String
        Try
            SelectedAccount.Clear()
            If selectedNode.GetNodeCount(True) > 1 Or String.Equals(selectedNode.Text, "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase) Then
                Exit Sub
            End If
            If IsNothing(selectedNode.Parent) Then
                _listItemCounter = selectedNode.ImageIndex
                strAccountname = selectedNode.Text
                lstindex.Clear()
                SelectedAccount.Clear()
                PopulateBasicRights()

            Else
                _listItemCounter = selectedNode.ImageIndex
                strAccountname = selectedNode.Text
                lstindex.Clear()
                ' Only the child branch puts the index into lstindex. The root branch leaves the
                ' list empty.
                lstindex.Add(_listItemCounter)
                SelectedAccount.Clear()
                InitializeAdvancedPermissionGrid()
                ShowShareSecurity(strAccountname, _listItemCounter)

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvAccounts_Afterselect")
        End Try

    End Sub

    ''' <summary>
    ''' Walks shareEnum.Shares from the last entry to the first. Only entries whose account name
    ''' matches exactly (case-sensitive) and whose SID is equal are used. Each match is added to
    ''' lstindex and SelectedAccount and has its rights applied, so the lowest-index match is
    ''' applied last. If nothing matches, the header panel stays as it was.
    ''' </summary>
    Private Sub SelectAccountShares(ByVal strAccountname As String, ByVal SidValue As Security.Principal.SecurityIdentifier)

        Try
            For i As Integer = shareEnum.Shares.Length - 1 To 0 Step -1
                If (String.Equals(strAccountname, shareEnum.Shares(i).AccountName)) = True Then
                    If SidValue = shareEnum.Shares(i).Sidvalue Then
                        lstindex.Add(shareEnum.Shares(i).Index)
                        SelectedAccount.Add(shareEnum.Shares(i).Index, shareEnum.Shares(i).AccountName)
                        Me.HeaderPanel.BringToFront()
                        Me.HeaderPanel.Show()

                        ApplyRightsByTarget(shareEnum.Shares(i).sharepath, shareEnum.Shares(i).Permissions, shareEnum.Shares(i).AccessType, shareEnum.Shares(i).Isinherited, shareEnum.Shares(i).inheritanceflag, shareEnum.Shares(i).Propagationflag)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSecurityinfoBasic")
        End Try

    End Sub

    ''' <summary>
    ''' Used to get Basic file system permissions for SERVER/SHARE pernode check/uncheck
    ''' </summary>
    Private Sub PopulateBasicRights()
        ' Six basic rights. Each row gets the image at index 2 twice and "Uncheck" twice.
        Dim sPermissions As String()
        sPermissions = New String() {"Full Control", "Modify", "Read and Execute (List folder contents)", "Read", "Write", "Special permissions"}
        Me.PermissionsGrid.Rows.Clear()
        With Me.PermissionsGrid
            For Each sperm As String In sPermissions
                ' Every row, including "Special permissions", starts in the same unchecked state.
                .Rows.Add(sperm, IconImageList.Images(2), IconImageList.Images(2), "Uncheck", "Uncheck")
            Next
        End With
    End Sub

    ''' <summary>
    ''' Used to get advance file system permissions for SERVER/SHARE pernode check/uncheck
    ''' </summary>
    Private Sub InitializeAdvancedPermissionGrid()

        ' Nineteen rows: the six basic rights followed by thirteen indented special rights. Only
        ' the "Special permissions" header row is added with its label alone, without images or
        ' "Uncheck" values.
        Dim sPermissions As String()
        sPermissions = New String() {"Full Control", "Modify", "Read and Execute (List folder contents)", "Read", "Write", "Special permissions", "    Traverse Folder/Execute File", "    List Folder/Read Data", "    Read Attributes", "    Read Extended Attributes", "    Create Files/Write Data", "    Create Folders/Append Data", "    Write Attributes", "    Write Extended Attributes", "    Delete Subfolders and Files", "    Delete", "    Read Permissions", "    Change Permissions", "    Take Ownership"}
        Try
            ' The advanced rights are shown in DomainsGrid, not in PermissionsGrid.
            Me.DomainsGrid.Rows.Clear()
            With Me.DomainsGrid
                For Each sperm As String In sPermissions
                    If String.Equals(sperm, "Special permissions", StringComparison.InvariantCultureIgnoreCase) = False Then
                        .Rows.Add(sperm, IconImageList.Images(2), IconImageList.Images(2), "Uncheck", "Uncheck")
                    Else
                        .Rows.Add(sperm)
                    End If
                Next
            End With
            ' Clears the highlight on the first cell. If the grid has no current cell, this
            ' throws, the exception is logged, and the default scope below is not set.
            Me.DomainsGrid.CurrentCell.Selected = False
            ' Sets the default scope shown for the advanced rights.
            cmboxRightsOption.Text = "This folder, subfolders and files"
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InitializeAdvancedPermissionGridview")
        End Try
    End Sub

#End Region

End Class
End Namespace
