' Loads the accounts and permissions shown for whatever is picked in FolderTree, and builds that
' tree's server, drive and share-profile branches. A left click in NodeMouseClick stores the
' picked path in _currentAccount and resolves its computer and domain controller. It then asks
' statusupdater to start "EnumerateAccounts"; HandleProcessStart routes that name to
' EnumerateAccounts, which fills SelectionGrid and SecondaryGrid. EnumerateAccounts reports its
' outcome through IsErrorFreeStatus and ErrorDescription, and the click handler checks these right
' after calling StartProcess. The click handler also keeps the checkbox images and the running
' _checkedCount in step, and fills server nodes on demand by replacing their placeholder children.
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Management
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSuiteDomainScanner
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.IO
Imports System.Security.Principal
Imports Pelvera.NTFSChangeAuditor.Analyser
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPermissionsModifier
    Inherits Form
#Region "Global Declaration"

#End Region

#Region "Subs and Functions"




#Region "change checkbox state based on child nodes"

    ''' <summary>
    ''' Only left clicks do anything. The handler runs in stages: the "add" link nodes first, then a
    ''' reset of the detail panels, then one of three path-loading branches chosen by the node's
    ''' image. After that come the checkbox image toggle, on-demand share loading, and the
    ''' _checkedCount update.
    ''' </summary>
    Private Sub NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles FolderTree.NodeMouseClick

        Dim lv_Count As Short
        Dim lv_Notesel As TreeNode
        Dim lv_Outpath As String
        Dim lv_Share As String
        Dim lv_Sharedescription As String
        Dim lv_Domainctrl As String
        Dim lv_Objsd As String
        Dim lv_ErrorInfo As Object
        If e.Button = MouseButtons.Left Then
            lv_Notesel = e.Node
            _groupFilter = String.Empty
            lv_Outpath = String.Empty
            lv_Domainctrl = String.Empty
            lv_Objsd = String.Empty
            lv_Share = ""
            lv_Sharedescription = ""
            lv_ErrorInfo = Nothing
            Try

                ' This link only opens the action pane. It does not exit, so the rest of the
                ' handler still runs for this node.
                If lv_Notesel.Text = "Click here to add servers" Then
                    _actionPaneVisible = True
                    fraActionPane.Visible = True
                    ' A collapsed pane is reopened at 300 pixels, and DetailPanel is widened by
                    ' the same 300 beyond the tool strip.
                    If fraActionPane.Width = 0 Then fraActionPane.Width = 300
                    DetailPanel.Width = ActionToolStrip.Width + 300
                End If

                ' ShareProfObject is reset before being handed to the profile dialog. On OK the
                ' share-profile branch is rebuilt with flagupdate True, which clears its old
                ' children first. On Cancel the handler falls through to the code below.
                If lv_Notesel.Text = "Add new profile" And lv_Notesel.Tag = "Share" Then
                    Dim lv_new_profile As New NTFSSuiteDomainScanner.frmShareProfile

                    'Reset the current object ( to add some some informations in the object)
                    ResetPreviousItems(ShareProfObject)
                    lv_new_profile = New NTFSSuiteDomainScanner.frmShareProfile(ShareProfObject)
                    lv_new_profile.ShowDialog()
                    If lv_new_profile.DialogResult = Windows.Forms.DialogResult.OK Then
                        MessageBox.Show("Profile created successfully.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        LoadSavedShareProfiles(FolderTree, True)
                        Exit Sub
                    End If
                End If
                ' The file-server-profile link only refreshes the scan profile tree and stops.
                If lv_Notesel.Text = "Add new profile" And lv_Notesel.Tag = "File Server Profile" Then
                    RefreshScanProfileTree()
                    Exit Sub
                End If


                ' The panels and controls are reset before any branch runs. A node whose path or
                ' domain can't be resolved therefore leaves Add disabled and the owner label
                ' greyed.
                ResetPanels()
                AddButton.Enabled = False
                ApplyToAllCheckBox.Enabled = False
                ApplyToAllCheckBox.Checked = False
                OwnerLabel.Text = "Current owner:"
                OwnerLabel.Enabled = False

                ' A share node's path is its Text. The server path passed to
                ' ProcessshareinputandConnect depends on the grandparent. Under "Configured
                ' Servers" it is the parent's Name and Text, for example "CORP\FS01". Otherwise it
                ' is the great-grandparent's Text and the parent's Text. Shares tagged
                ' "ScanShares" are excluded here and handled by the folder branch.
                If lv_Notesel.ImageKey = "shares" And Not lv_Notesel.Tag = "ScanShares" Then
                    _currentAccount = lv_Notesel.Text
                    _groupFilter = _currentAccount
                    If String.Equals(lv_Notesel.Parent.Parent.Text, "Configured Servers", StringComparison.InvariantCultureIgnoreCase) Then
                        ProcessshareinputandConnect(lv_Notesel.Parent.Name & "\" & lv_Notesel.Parent.Text, True, lv_Notesel, True)
                    Else
                        ProcessshareinputandConnect(lv_Notesel.Parent.Parent.Parent.Text & "\" & lv_Notesel.Parent.Text, True, lv_Notesel, True)
                    End If

                    ' This chain repeats in all three branches: UNC path to computer name, then
                    ' GetUserNamePasswordForDomain fills lv_Share and lv_Sharedescription.
                    ' GetComputerDomainName then receives both and returns the domain controller.
                    ' Accounts are loaded only when every step succeeds and the controller is not
                    ' empty; otherwise the panels stay as they were reset.
                    If mGlob.GetComputerNameFromUncPath(_currentAccount, lv_Outpath) Then
                        GetUserNamePasswordForDomain(lv_Outpath, lv_Share, lv_Sharedescription)
                        If mGlob.GetComputerDomainName(lv_Outpath, lv_Share, lv_Sharedescription, True, Me.Handle.ToInt32, lv_Domainctrl, lv_Objsd, lv_ErrorInfo) Then
                            If Not mGlob.ISEmpty(lv_Domainctrl) Then
                                ' _currentAccount must be set before this call, because
                                ' HandleProcessStart passes it to EnumerateAccounts rather than
                                ' taking an argument from here.
                                statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                                If IsErrorFreeStatus Then
                                    Call FillAccountGrid(SelectionGrid, SecondaryGrid)
                                    ShowCurrentOwner(_currentAccount)
                                    AddButton.Enabled = True
                                    SecondaryGrid.Show()
                                    SelectionGrid.Show()
                                    OwnerLabel.Enabled = True
                                Else
                                    ' This branch shows a fixed message and ignores the text
                                    ' collected in ErrorDescription.
                                    MsgBox("Access is denied", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                ElseIf lv_Notesel.ImageKey = "Folder" Or _
                    lv_Notesel.ImageKey = "Openfolder" Or _
                    lv_Notesel.ImageKey = "File" Or lv_Notesel.Tag = "ScanShares" Then
                    ' Folder, file and scan-share nodes use Name rather than Text as the path.
                    _currentAccount = lv_Notesel.Name
                    _groupFilter = _currentAccount
                    If mGlob.GetComputerNameFromUncPath(_currentAccount, lv_Outpath) Then
                        GetUserNamePasswordForDomain(lv_Outpath, lv_Share, lv_Sharedescription)
                        If mGlob.GetComputerDomainName(lv_Outpath, lv_Share, lv_Sharedescription, True, Me.Handle.ToInt32, lv_Domainctrl, lv_Objsd, lv_ErrorInfo) Then
                            If Not mGlob.ISEmpty(lv_Domainctrl) Then
                                statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                                If IsErrorFreeStatus Then
                                    Call FillAccountGrid(SelectionGrid, SecondaryGrid)
                                    ShowCurrentOwner(_currentAccount)
                                    _searchText = lv_Notesel.FullPath.ToString
                                    ' Paths under the "Local Drives" root load their accounts but
                                    ' keep Add disabled.
                                    If _searchText.StartsWith("Local Drives") Then
                                        AddButton.Enabled = False
                                    Else
                                        AddButton.Enabled = True
                                    End If
                                    OwnerLabel.Enabled = True
                                Else
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                ElseIf lv_Notesel.ImageKey = "System" Or lv_Notesel.ImageKey = "RootDir" Then
                    ' System and root-directory nodes use their Text as the path.
                    _currentAccount = lv_Notesel.Text
                    _groupFilter = _currentAccount
                    If mGlob.GetComputerNameFromUncPath(_currentAccount, lv_Outpath) Then

                        GetUserNamePasswordForDomain(lv_Outpath, lv_Share, lv_Sharedescription)
                        If mGlob.GetComputerDomainName(lv_Outpath, lv_Share, lv_Sharedescription, True, Me.Handle.ToInt32, lv_Domainctrl, lv_Objsd, lv_ErrorInfo) Then
                            If Not mGlob.ISEmpty(lv_Domainctrl) Then
                                statusupdater.StartProcess(Nothing, "EnumerateAccounts", Nothing)
                                If IsErrorFreeStatus Then
                                    Call FillAccountGrid(SelectionGrid, SecondaryGrid)
                                    ShowCurrentOwner(_currentAccount)
                                    _searchText = lv_Notesel.FullPath.ToString

                                    If _searchText.StartsWith("Local Drives") Then
                                        AddButton.Enabled = False
                                    Else
                                        AddButton.Enabled = True
                                    End If
                                    OwnerLabel.Enabled = True
                                Else

                                    ' The first message gathered by EnumerateAccounts is shown.
                                    ' ErrorDescription is filled only when an exception was
                                    ' caught, so it has at least one entry whenever
                                    ' IsErrorFreeStatus is False.
                                    MsgBox(ErrorDescription(0), MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    Exit Sub
                                End If

                                If lv_Notesel.ImageKey = "RootDir" Then
                                    lv_Notesel.ImageKey = "RootDir"
                                    lv_Notesel.SelectedImageKey = "RootDir"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Once set, this flag stops the handler after the panels load, so no checkbox
                ' toggling or counting happens.
                If _ignoreKeyboardInput Then Exit Sub
                ' Each flag swallows exactly one click on a checkbox-image node. Both flags are
                ' cleared together, so the next click is processed normally.
                If lv_Notesel.ImageKey = "unchecked1" Or _
                    lv_Notesel.ImageKey = "checked1" Then
                    If _ignoreNextCheck Then
                        _ignoreNextCheck = False
                        _checkSuppressed = False
                        Exit Sub
                    End If
                    If _checkSuppressed Then
                        _checkSuppressed = False
                        _ignoreNextCheck = False
                        Exit Sub


                    End If
                End If
                ' The node is selected before its image is swapped. ImageKey and SelectedImageKey
                ' change together so the selected node doesn't keep showing the old state.
                FolderTree.SelectedNode = lv_Notesel
                If lv_Notesel.ImageKey = "unchecked1" Then
                    FolderTree.SelectedNode.ImageKey = "checked1"
                    FolderTree.SelectedNode.SelectedImageKey = "checked1"
                ElseIf lv_Notesel.ImageKey = "checked1" Then
                    FolderTree.SelectedNode.ImageKey = "unchecked1"
                    FolderTree.SelectedNode.SelectedImageKey = "unchecked1"
                End If

                ' The state tested here is the one just toggled. A "scanserver" node is therefore
                ' filled only when the click checks it, while a "server" node is filled on any
                ' click.
                If lv_Notesel.Tag = "server" Or (lv_Notesel.Tag = "scanserver" And lv_Notesel.ImageKey = "checked1") Then
                    If lv_Notesel.GetNodeCount(False) > 0 Then
                        ' A first child tagged "#SHARE#" marks a server whose shares were not
                        ' loaded yet. GetNodeCount(False) > 0 guarantees FirstNode exists.
                        If lv_Notesel.Tag = "server" And _
                            lv_Notesel.FirstNode.Tag = "#SHARE#" Then

                            ' Both placeholder keys are removed before real shares are added, so
                            ' they don't stay among the loaded children.
                            If lv_Notesel.Nodes.ContainsKey("#SHARE#") Then
                                lv_Notesel.Nodes("#SHARE#").Remove()
                            End If
                            If lv_Notesel.Nodes.ContainsKey("#USER_NAME#") Then
                                lv_Notesel.Nodes("#USER_NAME#").Remove()
                            End If
                            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & lv_Notesel.Text & "' ..."

                            ' A server node's path is built from its grandparent's Text and its
                            ' own Text. DoEvents lets the status label repaint before it is
                            ' cleared.
                            ProcessManualUserServerInput(lv_Notesel.Parent.Parent.Text & "\" & lv_Notesel.Text, False, lv_Notesel, False)
                            System.Windows.Forms.Application.DoEvents()
                            My.Forms.MainForm.msg.Text = ""
                        End If
                    End If
                    ' Scan servers mark their unloaded state with a "#USER_NAME#" first child.
                    ' Their path is built from the parent's Text instead of the grandparent's, and
                    ' True is passed as the final argument.
                    If lv_Notesel.Tag = "scanserver" AndAlso lv_Notesel.GetNodeCount(False) > 0 AndAlso lv_Notesel.FirstNode.Tag = "#USER_NAME#" Then
                        If lv_Notesel.Nodes.ContainsKey("#SHARE#") Then
                            lv_Notesel.Nodes("#SHARE#").Remove()
                        End If
                        If lv_Notesel.Nodes.ContainsKey("#USER_NAME#") Then
                            lv_Notesel.Nodes("#USER_NAME#").Remove()
                        End If
                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & lv_Notesel.Text & "' ..."
                        ProcessManualUserServerInput(lv_Notesel.Parent.Text & "\" & lv_Notesel.Text, False, lv_Notesel, True)
                        System.Windows.Forms.Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                    End If
                End If
                ' Checking the scan root enumerates shares for all its server nodes at once.
                If lv_Notesel.Tag = "rootscan" And lv_Notesel.ImageKey = "checked1" Then

                    TraverseEachServerNodeAndEnumerateShares(lv_Notesel)
                End If


                ' Nodes that are neither checkbox nodes nor tagged DC, WKC or scanserver don't
                ' affect the count normally. A "greencomputer" node resets _checkedCount to 1, and
                ' any other such node decrements it. Both exit before ContentPanel.Refresh.
                If lv_Notesel.ImageKey <> "unchecked" And _
                    lv_Notesel.ImageKey <> "checked" And _
                    lv_Notesel.Tag <> "DC" And _
                    lv_Notesel.Tag <> "WKC" And _
                    lv_Notesel.Tag <> "scanserver" _
                    And lv_Notesel.ImageKey <> "unchecked1" _
                    And lv_Notesel.ImageKey <> "checked1" Then
                    If lv_Notesel.ImageKey = "greencomputer" Then
                        _checkedCount = 1
                        Exit Sub
                    Else
                        _checkedCount = _checkedCount - 1
                        Exit Sub
                    End If

                Else
                    ' A leaf is counted from its Checked property or its "checked1" image, with parent images updated only
                    ' when domain selection is allowed.
                    If lv_Notesel.GetNodeCount(False) = 0 Then
                        ' Parent images follow their leaves only when the report allows domain
                        ' selection.
                        If gobjReportInfo.AllowDomainSelection = True Then
                            NtfsSecurityReports.ReportHelpers.SetParentNodeChkImage(lv_Notesel)
                        End If
                        ' A leaf moves the count by one either way. For example, checking a leaf
                        ' when the count is 2 makes it 3, and unchecking it makes it 2 again.
                        If (lv_Notesel.Checked) Or lv_Notesel.ImageKey = "checked1" Then
                            _checkedCount = _checkedCount + 1
                        Else
                            _checkedCount = _checkedCount - 1
                        End If
                    Else


                        ' Only the ImageKey of direct children is copied from the parent; their
                        ' SelectedImageKey and grandchildren are left as they are.
                        If gobjReportInfo.AllowDomainSelection = True AndAlso (lv_Notesel.Tag = "server" Or lv_Notesel.Tag = "scanserver") Then
                            If lv_Notesel.ImageKey = "checked1" Then
                                If lv_Notesel.Nodes.Count > 0 Then
                                    For Each lv_ChildNode As TreeNode In lv_Notesel.Nodes
                                        If lv_ChildNode.ImageKey = "unchecked1" Then
                                            lv_ChildNode.ImageKey = "checked1"
                                        End If
                                    Next
                                End If

                            ElseIf lv_Notesel.ImageKey = "unchecked1" Then
                                If lv_Notesel.Nodes.Count > 0 Then
                                    For Each lv_ChildNode As TreeNode In lv_Notesel.Nodes
                                        If lv_ChildNode.ImageKey = "checked1" Then
                                            lv_ChildNode.ImageKey = "unchecked1"
                                        End If
                                    Next
                                End If
                            End If
                        End If


                        ' A parent moves the count by its number of direct children. Checking a
                        ' server with 4 shares when the count is 0 makes it 4, and unchecking
                        ' makes it 0 again. A child count above the Short range throws, and the
                        ' Catch below logs it.
                        lv_Count = CShort(lv_Notesel.GetNodeCount(False))
                        If lv_Notesel.Checked Or lv_Notesel.ImageKey = "checked1" Then
                            _checkedCount = _checkedCount + lv_Count
                        Else
                            _checkedCount = _checkedCount - lv_Count
                        End If

                    End If
                End If
                ContentPanel.Refresh()


            Catch ex As Exception
                ' Failures are only logged through the VB Err object, which is set when the
                ' exception is caught. The user sees no message.
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "NodeMouseClick")
            End Try
        End If
    End Sub



    ''' <summary>
    ''' Resolves the computer and domain controller for path e only so it can report a failure;
    ''' nothing is loaded. It stays silent when the UNC path yields no computer name or a controller
    ''' is found. An empty controller gives a fixed message. A failed lookup shows item 1 of
    ''' lv_ErrorInfo, or a generic text when no error info came back.
    ''' </summary>
    Private Sub ReportShareEnumerationError(ByVal e As String)
        Dim lv_strServerName As String = String.Empty
        Dim lv_ErrorMessage As String
        Dim lv_ObjComputer As String
        Dim lv_Domainctrl As String = String.Empty
        lv_ObjComputer = String.Empty
        Dim lv_ErrorInfo As Object = Nothing
        lv_ErrorMessage = ""
        If mGlob.GetComputerNameFromUncPath(e, lv_strServerName) Then
            If mGlob.GetComputerDomainName(lv_strServerName, Nothing, Nothing, True, Me.Handle.ToInt32, lv_Domainctrl, lv_ObjComputer, lv_ErrorInfo) Then
                If Not mGlob.ISEmpty(lv_Domainctrl) Then

                Else

                    MsgBox("Unable to Enumerate the Share Directory list.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            Else
                lv_ErrorMessage = "An unknown error occurred."
                If Not IsNothing(lv_ErrorInfo) Then
                    lv_ErrorMessage = CStr(lv_ErrorInfo(1))
                    lv_ErrorInfo = Nothing
                End If
                MsgBox("Unable to Enumerate the Shares Folder list." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(lv_strServerName) & ":" & vbCrLf & lv_ErrorMessage, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs through statusupdater under the name "EnumerateAccounts". The status is reset first, so
    ''' a Nothing path leaves IsErrorFreeStatus True and the grids untouched.
    ''' </summary>
    Private Sub EnumerateAccounts(ByVal e As String)
        Try
            IsErrorFreeStatus = True
            ErrorDescription.Clear()
            If e Is Nothing Then Exit Sub
            ' Selectedpath holds exactly the one path being shown, and both grids are emptied
            ' before loading.
            shareEnum.Clear()
            Selectedpath.Clear()
            Selectedpath.Add(e)

            SecondaryGrid.Rows.Clear()
            SelectionGrid.Rows.Clear()


            Err.Clear()
            ' Directories are checked before files. A path that is neither leaves the grids empty
            ' and still reports success.
            If System.IO.Directory.Exists(e) Then
                LoadUsersForDirectory(e)
            ElseIf System.IO.File.Exists(e) Then
                LoadUsersForFile(e)
            End If
            Err.Clear()
        Catch ex As Exception
            ' A caught exception sets the failure flag and records its message, which
            ' NodeMouseClick reads right after StartProcess.
            IsErrorFreeStatus = False
            ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateAccounts")
        End Try
    End Sub



    ''' <summary>
    ''' Turns a process name from statusupdater into a call. Each target reads form fields
    ''' (_currentAccount, _accountFilter) rather than event data, so callers must set those fields
    ''' before starting the process. Unknown names only switch on the marquee.
    ''' </summary>
    Private Sub HandleProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles statusupdater.ProcessStart
        statusupdater.MarqueeStyle = True
        Select Case e.ProcessName
            Case "LoadAccounts"
                Call LoadAccounts()
            Case "EnumerateAccounts"
                EnumerateAccounts(_currentAccount)
            Case "Allowinheritance"
                AllowInheritedPermission(_accountFilter)

        End Select
    End Sub

#Region " LoadSavedShareProfiles "

    ''' <summary>
    ''' Builds the "SCAN SHARE" root of tree e. Each saved profile gets a "#FOLDER#" placeholder
    ''' child, and an "Add new profile" link (key and Tag "Share") comes last. NodeMouseClick
    ''' matches that link by its Text and Tag.
    ''' </summary>
    Private Sub LoadSavedShareProfiles(ByRef e As TreeView, Optional ByVal flagupdate As Boolean = False)
        Dim lv_Profile As List(Of String)
        Dim lv_Allshareprofile As String
        Dim lv_ShareNoteToFolder As TreeNode
        Dim lv_NoteFolder As TreeNode
        Dim lv_NotSave As TreeNode
        lv_Profile = New List(Of String)

        Cursor.Current = Cursors.WaitCursor
        Try

            ' A True result with no profiles adds nothing. A False result adds a root holding only
            ' the link, without first checking whether the root exists.
            If NtfsSecurityReports.ReportHelpers.GetSavedShareProfiles(lv_Profile) = True Then
                If lv_Profile.Count > 0 Then

                    If Not e.Nodes.ContainsKey("SCAN SHARE") Then
                        e.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                        e.Nodes("SCAN SHARE").ImageKey = "dots"
                        e.Nodes("SCAN SHARE").SelectedImageKey = "dots"
                        e.Nodes("SCAN SHARE").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                        lv_NoteFolder = e.Nodes("SCAN SHARE")
                        lv_NoteFolder.Text = lv_NoteFolder.Text & String.Empty
                    Else
                        ' With flagupdate True the old profile nodes and link are cleared before
                        ' the list is added again. The profile dialog's OK path uses this.
                        If flagupdate = True Then
                            e.Nodes("SCAN SHARE").Nodes.Clear()
                        End If
                    End If

                    For Each lv_Allshareprofile In lv_Profile
                        If e.Nodes.ContainsKey("SCAN SHARE") Then
                            ' Every profile node shares the key "ShareList". TreeNodeCollection
                            ' allows duplicate keys, so profiles are told apart by their Text.
                            lv_ShareNoteToFolder = e.Nodes("SCAN SHARE").Nodes.Add("ShareList", lv_Allshareprofile)
                            lv_ShareNoteToFolder.ImageKey = "ShareList"
                        End If
                        ' The placeholder child lets the profile node show an expand marker before
                        ' its folders are loaded.
                        If Not lv_ShareNoteToFolder.Nodes.ContainsKey("#FOLDER#") Then
                            lv_NotSave = lv_ShareNoteToFolder.Nodes.Add("#FOLDER#", "Folder")
                            lv_NotSave.Tag = "#FOLDER#"
                        End If

                    Next

                    e.Nodes("SCAN SHARE").Nodes.Add("Share", "Add new profile")
                    e.Nodes("SCAN SHARE").Nodes("Share").ForeColor = Color.Blue
                    e.Nodes("SCAN SHARE").Nodes("Share").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                    e.Nodes("SCAN SHARE").Nodes("Share").Tag = "Share"
                    e.Nodes("SCAN SHARE").Nodes("Share").ImageKey = "dots"
                    e.Nodes("SCAN SHARE").Nodes("Share").SelectedImageKey = "dots"
                End If
            Else
                lv_ShareNoteToFolder = e.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                lv_ShareNoteToFolder.ImageKey = "dots"
                lv_ShareNoteToFolder.SelectedImageKey = "dots"
                lv_ShareNoteToFolder.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                lv_NoteFolder = lv_ShareNoteToFolder
                lv_NoteFolder.Text = lv_NoteFolder.Text & String.Empty
                ' This replaces the Tahoma font set above with the control's default font in bold,
                ' so this root looks different from one built by the other branch.
                lv_ShareNoteToFolder.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                lv_ShareNoteToFolder.Nodes.Add("Share", "Add new profile").ForeColor = Color.Blue
                lv_ShareNoteToFolder.Nodes("Share").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                lv_ShareNoteToFolder.Nodes("Share").Tag = "Share"
                lv_ShareNoteToFolder.Nodes("Share").ImageKey = "dots"
                lv_ShareNoteToFolder.Nodes("Share").SelectedImageKey = "dots"

            End If
            ' The root is expanded through FolderTree, whichever tree e was passed.
            If FolderTree.Nodes.ContainsKey("SCAN SHARE") Then FolderTree.Nodes("SCAN SHARE").Expand()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSavedShareProfiles")
        Finally
            ' The wait cursor is restored even when loading fails.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Fills FolderTree in a fixed order: file servers, local drives, scan-profile computers with
    ''' their domains, then saved share profiles. The two branches differ only in the third argument
    ''' and in the image key passed, "greencomputers" or "computers". The final expands assume at
    ''' least two root nodes were added.
    ''' </summary>
    Private Sub LoadAccounts()

        Dim lv_searchOption As New SearchInfo
        ' This shared flag is set before the tree is filled, so the report helpers treat the input
        ' as already given.
        NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True

        lv_searchOption.IsPermissionsReport = True
        lv_searchOption.ReportID = NtfsSecurityReports.ReportHelpers.REPORT_ID
        lv_searchOption.EnableApplyToOption = False


        lv_searchOption.OperationMode = True
        lv_searchOption.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection

        My.Forms.MainForm.msg.Text = "Loading available domains..."
        If lv_searchOption.AllowDomainSelection Then
            FillFileServerTree(FolderTree, False)
            LoadLocalDrives(FolderTree)
            NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, lv_searchOption.LoadOnlyDomain, False, "greencomputers", False, True, False, True, False, False, False)
            LoadSavedShareProfiles(FolderTree, False)

        Else
            FillFileServerTree(FolderTree, False)
            LoadLocalDrives(FolderTree)
            NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, lv_searchOption.LoadOnlyDomain, True, "computers", False, True, False, True, False, False, False)
            LoadSavedShareProfiles(FolderTree, False)

        End If

        FolderTree.Nodes(0).Expand()
        FolderTree.Nodes(1).Expand()

    End Sub

#End Region

    ''' <summary>
    ''' Ignores nodes with more than one descendant (GetNodeCount(True) counts all levels) and the
    ''' "Advanced Permissions" node. A root node loads the basic permission rows. A child node shows
    ''' the advanced grid for the row whose index is stored in its ImageIndex.
    ''' </summary>
    Private Sub AccountsTreeAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        Dim lv_node As TreeNode = e.Node
        Try
            SelectedAccount.Clear()
            If lv_node.GetNodeCount(True) > 1 Or String.Equals(lv_node.Text, "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase) Then
                Exit Sub
            End If
            If IsNothing(lv_node.Parent) Then
                _rowCount = lv_node.ImageIndex
                Dim lv_Notetext As String
                lv_Notetext = lv_node.Text
                lstindex.Clear()
                SelectedAccount.Clear()
                LoadBasicPermissionRows()

            Else
                ' The child's ImageIndex doubles as the row index. It is kept in _rowCount and
                ' becomes the only entry of lstindex before the advanced grid is built.
                _rowCount = lv_node.ImageIndex
                Dim lv_Notetext As String
                lv_Notetext = lv_node.Text
                lstindex.Clear()
                lstindex.Add(_rowCount)
                SelectedAccount.Clear()


                InitializeAdvancedPermissionGrid()
                ShowSelectedShareInfo(lv_Notetext, _rowCount)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvAccounts_Afterselect")
        End Try
    End Sub
#End Region
#End Region


#Region "Properties"


#End Region
End Class
End Namespace
