' Drives the scan-profile and enumeration-option parts of the permissions-modifier form. It fills
' a tree with saved share profiles and rebuilds the computer scan-profile tree and the domain tree
' through ReportHelpers. It also shows help tooltips, keeps the three enumeration check boxes from
' all being cleared, and loads a stored password when a profile is picked in DomainCombo.
' ShareCollection gathers share access-rule records in an array that grows by one element per
' call. Tree loaders and the combo handler pass failures to WriteToLog with MODULE_NAME and a
' handler name, and do not rethrow them.
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon.ProfileManagment
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPermissionsModifier
    Inherits Form

    ''' <summary>
    ''' Both delegate types have the same signature, taking the grid ByRef plus the row values, so
    ''' either one can wrap the same row-adding routine.
    ''' </summary>
    Public Delegate Sub AddAdvancedAccountGridRow(ByRef ContentGrid As DataGridView, ByVal values() As Object)
    Public Delegate Sub AddBasicAccountGridRow(ByRef ContentGrid As DataGridView, ByVal values() As Object)

#Region "Define Structure"
    ''' <summary>
    ''' Holds one access rule on a share path: the account, a FileSystemRights mask, and the access
    ''' type, inheritance and propagation kinds stored as Short codes. Index records the entry's
    ''' slot in ShareCollection.Shares.
    ''' </summary>
    Public Structure ShareType
        Dim Index As Integer
        Dim sharepath As String
        Dim AccountName As String
        Dim Permissions As FileSystemRights
        Dim AccessType As Short
        Dim inheritanceflag As Short
        Dim Propagationflag As Short
        Dim Isinherited As Boolean
    End Structure
    ''' <summary>
    ''' Shares stays Nothing until the first Add, and Add uses that to choose its branch.
    ''' </summary>
    Public Structure ShareCollection
        Dim Shares() As ShareType
        Dim ShareCount As Integer
        ''' <summary>
        ''' Erase sets Shares back to Nothing, so the next Add takes the first-element branch again.
        ''' ShareCount is not changed here.
        ''' </summary>
        Sub Clear()
            Erase Shares
        End Sub

        ''' <summary>
        ''' Each call grows the array by one and fills the new last slot, so Index always equals the
        ''' array position. For example, after two calls Shares has length 2 and the second entry
        ''' has Index 1.
        ''' </summary>
        Sub Add(ByVal path As String, ByVal Accountname As String, ByVal permissions As FileSystemRights, ByVal AccessType As Short, ByVal inheritanceflag As Short, ByVal propagationflag As Short, ByVal Isinherited As Boolean)
            If Shares Is Nothing Then
                ' ReDim Shares(0) creates a one-element array, so Index becomes Length - 1 = 0.
                ReDim Shares(0)
                Shares(0).Index = Shares.Length - 1
                Shares(0).sharepath = path
                Shares(0).AccountName = Accountname
                Shares(0).Permissions = permissions
                Shares(0).AccessType = AccessType
                Shares(0).inheritanceflag = inheritanceflag
                Shares(0).Propagationflag = propagationflag
                Shares(0).Isinherited = Isinherited
            Else
                ' Raising the upper bound to the old length adds exactly one element and keeps the
                ' existing ones. A length of 3 becomes 4, and the new entry gets Index 3.
                ReDim Preserve Shares(Shares.Length)
                Shares(Shares.Length - 1).Index = Shares.Length - 1
                Shares(Shares.Length - 1).sharepath = path
                Shares(Shares.Length - 1).AccountName = Accountname
                Shares(Shares.Length - 1).Permissions = permissions
                Shares(Shares.Length - 1).AccessType = AccessType
                Shares(Shares.Length - 1).inheritanceflag = inheritanceflag
                Shares(Shares.Length - 1).Propagationflag = propagationflag
                Shares(Shares.Length - 1).Isinherited = Isinherited
            End If

        End Sub

    End Structure

    Private Structure NETRESOURCE
        Dim dwScope As Integer
        Dim dwType As Integer
        Dim dwDisplayType As Integer
        Dim dwUsage As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Dim lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> Dim lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> Dim lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Dim lpProvider As String
    End Structure

#End Region

#Region "Profile management"
    ''' <summary>
    ''' Builds the "SCAN SHARE" root in the given tree. When profiles are returned, it adds one
    ''' child per profile name. When the lookup returns False, it adds a single blue, underlined
    ''' "Share" prompt child instead. When blnToGetch is True, the root's old children are cleared
    ''' first so a reload does not duplicate entries.
    ''' </summary>
    Private Sub LoadSavedShareProfiles2(ByRef is_trvwShareFiles As TreeView, Optional ByVal blnToGetch As Boolean = False)
        '---------------------------------------------------------------
        'Grp Box Enterprise Management
        '---------------------------------------------------------------
        Dim lstr_shareprofilename As New List(Of String)
        Dim lint_chkconut As Integer = 0
        Dim llng_ShareMode As Long = 0
        ' The wait cursor is reset in Finally, so it is restored on the normal exit and on the
        ' logged-error exit alike.
        Cursor.Current = Cursors.WaitCursor
        Dim ls_msg As String
        Dim ln_SharetvwNode As TreeNode
        Try
            If blnToGetch = True Then
                is_trvwShareFiles.Nodes.Item("SCAN SHARE").Nodes.Clear()
            End If

            ' ReportHelpers fills the list. A True result with an empty list adds nothing, not
            ' even the root node.
            If ReportHelpers.GetSavedShareProfiles(lstr_shareprofilename) = True Then
                If lstr_shareprofilename.Count > 0 Then

                    If is_trvwShareFiles.Nodes.ContainsKey("SCAN SHARE") = False Then
                        is_trvwShareFiles.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                        is_trvwShareFiles.Nodes.Item("SCAN SHARE").ImageKey = "dots"
                        is_trvwShareFiles.Nodes.Item("SCAN SHARE").SelectedImageKey = "dots"
                        is_trvwShareFiles.Nodes.Item("SCAN SHARE").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                        ' Appending String.Empty leaves the text unchanged. Reassigning it after
                        ' the bold font change makes the node be laid out again with the new font.
                        is_trvwShareFiles.Nodes("SCAN SHARE").Text = is_trvwShareFiles.Nodes("SCAN SHARE").Text + String.Empty
                    End If

                    For Each ls_msg In lstr_shareprofilename
                        If is_trvwShareFiles.Nodes.ContainsKey("SCAN SHARE") Then
                            ' Every profile child gets the same key, "ShareList", so children are
                            ' told apart by their text, not their key. Tag and image keys mark
                            ' them as profile entries.
                            ln_SharetvwNode = is_trvwShareFiles.Nodes.Item("SCAN SHARE").Nodes.Add("ShareList", ls_msg)
                            ln_SharetvwNode.Tag = "ShareList"
                            ln_SharetvwNode.ImageKey = "ShareList"
                            ln_SharetvwNode.SelectedImageKey = "ShareList"
                        End If
                    Next
                End If
            Else
                ' Reuses an existing root so a second call does not add another "SCAN SHARE" node.
                If is_trvwShareFiles.Nodes.ContainsKey("SCAN SHARE") Then
                    ln_SharetvwNode = is_trvwShareFiles.Nodes.Item("SCAN SHARE")
                Else
                    ln_SharetvwNode = is_trvwShareFiles.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                End If
                ln_SharetvwNode.ImageKey = "dots"
                ln_SharetvwNode.SelectedImageKey = "dots"
                ln_SharetvwNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                ln_SharetvwNode.Text = ln_SharetvwNode.Text + String.Empty
                ' This assignment replaces the Tahoma font set just above with the form's default
                ' font in bold.
                ln_SharetvwNode.NodeFont = New Font(DefaultFont, FontStyle.Bold)

                ' Nodes.Add returns the new node, so ForeColor is set inline. The following lines
                ' find the same child again by its key, "Share".
                ln_SharetvwNode.Nodes.Add("Share", "Click here to Add Shares in Scan Profiles").ForeColor = Color.Blue
                ln_SharetvwNode.Nodes.Item("Share").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                ln_SharetvwNode.Nodes.Item("Share").ImageKey = "dots"
                ln_SharetvwNode.Nodes.Item("Share").SelectedImageKey = "dots"

                '---------------------------------------------------------------
            End If
            ' Expands the root only when FolderTree already has a "SCAN SHARE" node.
            If FolderTree.Nodes.ContainsKey("SCAN SHARE") = True Then
                FolderTree.Nodes.Item("SCAN SHARE").Expand()
            End If
            Exit Sub
        Catch ex As Exception
            ' Failures are logged under the name "LoadExitingshareprofilesEnterprise".
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExitingshareprofilesEnterprise")
            Exit Sub
        Finally
            Cursor.Current = Cursors.Default
        End Try
        '---------------------------------------------------------------
        'Grp Box Enterprise Management
        '---------------------------------------------------------------
    End Sub

#End Region

#Region "LoadScan profiles(computers)"
    ''' <summary>
    ''' Opens the scan-profile manager for profile type 2. Afterwards it clears the children of
    ''' "SCANROOTSlash" and refills computers and domains. The rebuild runs whatever the manager
    ''' returns.
    ''' </summary>
    Private Sub RefreshScanProfileTree()
        '---------------------------------------------------------------
        'Grp Box Enterprise Management
        '---------------------------------------------------------------
        Dim lbln_result As Boolean
        Dim lobjProfileRootNode As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum
        Try

            Dim lint_ProfileType As Integer = 2

            lbln_result = ReportHelpers.InvokeScanProfileMgr(lint_ProfileType, lobjProfileRootNode, Nothing, "IsMissing", "IsMissing")
            FolderTree.Nodes("SCANROOTSlash").Nodes.Clear()
            ' Passes the shared setting gobjReportInfo.LoadOnlyDomain, the check state
            ' "unchecked", and a fixed set of Boolean options to the refill.
            Call ReportHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False, True, False, True, False, False, False)
            'Grp Box Enterprise Management
            '---------------------------------------------------------------

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshScanProfileTree")
        End Try

    End Sub

#End Region

#Region "ToolTip"
    ''' <summary>
    ''' Shows the hand cursor only over a node whose text exactly matches "Add new profile". The
    ''' comparison is case-sensitive, and every other node gets the default cursor.
    ''' </summary>
    Private Sub OnTreeNodeMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles FolderTree.NodeMouseHover
        '---------------------------------------------------------------
        'Grp Box Enterprise Management
        '---------------------------------------------------------------
        Try
            If e.Node.Text = "Add new profile" Then
                FolderTree.Cursor = Cursors.Hand
            Else
                FolderTree.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_NodeMouseHover")
        End Try
        '---------------------------------------------------------------
        'Grp Box Enterprise Management
        '---------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Rebuilds EnterpriseTree from scratch. If the refill adds no nodes, TopNode is Nothing, and
    ''' the resulting exception is caught and logged.
    ''' </summary>
    Private Sub RefreshDomainTree(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ScanToolButton.Click

        Try
            'Clear the tvw nodes.
            EnterpriseTree.Nodes.Clear()
            'load the domain name in tree view.
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(EnterpriseTree, False, False, "computers", False)
            EnterpriseTree.TopNode.Expand()
        Catch objExp As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btunRefresh_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Reapplies every tooltip setting before each Show. The hover handler below shows the same
    ''' text, so clicking and hovering both display it.
    ''' </summary>
    Private Sub ShowNetworkApiTooltip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RefreshButton.Click
        With Me.HelpTooltip
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False

            .BackColor = Color.AliceBlue

            .Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & ControlChars.NewLine & "the computers that are currently active in your Network. This option may be used if" & ControlChars.NewLine & "you have a small network for faster enumeration of computers.", Me.RefreshButton)
        End With
    End Sub

    ''' <summary>
    ''' This is the hover counterpart of the click handler above, with identical settings and text.
    ''' </summary>
    Private Sub ShowNetworkApiTooltipAlt(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RefreshButton.MouseHover

        With Me.HelpTooltip
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & ControlChars.NewLine & "the computers that are currently active in your Network. This option may be used if" & ControlChars.NewLine & "you have a small network for faster enumeration of computers.", Me.RefreshButton)
        End With

    End Sub
    ''' <summary>
    ''' Uses the same pattern as the network tooltip, with different text, anchored to HelpButton.
    ''' </summary>
    Private Sub ShowDirectoryServerTooltip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpButton.Click
        With Me.HelpTooltip
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False

            .BackColor = Color.AliceBlue

            .Show("Queries your Directory Server to enumerate its computers. This option requires" & ControlChars.NewLine & " Domain Administrator privilege to connect to your domain controller.", Me.HelpButton)
        End With

    End Sub
    ''' <summary>
    ''' This is the hover counterpart of the HelpButton click tooltip.
    ''' </summary>
    Private Sub ShowDirectoryServerTooltipAlt(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpButton.MouseHover
        With Me.HelpTooltip
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False

            .BackColor = Color.AliceBlue

            .Show("Queries your Directory Server to enumerate its computers. This option requires" & ControlChars.NewLine & " Domain Administrator privilege to connect to your domain controller.", Me.HelpButton)
        End With
    End Sub

#End Region

#Region "CheckBox"

    ''' <summary>
    ''' Acts only when InheritCheckBox is already checked, meaning the click has just turned it on.
    ''' Answering No unchecks it again, and Yes leaves it checked.
    ''' </summary>
    Private Sub ConfirmWorkstationEnumeration()

        'Note: The purpose of the following code is that, since the enumerate workstations option might take a lot more time than other options so if a user selects this option, he would be provided with a warning box telling him about this fact.

        Dim lenmGeneric2 As DialogResult
        If InheritCheckBox.Checked = True Then
            lenmGeneric2 = MessageBox.Show("Please note that it might take long time to enumerate workstations from the Active Directory depending on your network." & ControlChars.NewLine & "Are you sure you want to select this enumerate workstations option?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If lenmGeneric2 = DialogResult.Yes Then
                InheritCheckBox.Checked = True
            Else
                InheritCheckBox.Checked = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prompts only when all three option boxes are clear. Pressing OK turns DenyCheckBox on, so at
    ''' least one option stays selected.
    ''' </summary>
    Private Sub EnsureOneOptionSelected()
        ' And on Booleans evaluates both sides without short-circuiting. The whole condition is
        ' true only when Allow, Deny and Inherit are all unchecked.
        If Not AllowCheckBox.Checked AndAlso (Not DenyCheckBox.Checked And Not InheritCheckBox.Checked) Then
            Dim lint_eVent As MsgBoxResult = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            If lint_eVent = MsgBoxResult.Ok Then
                'if user selects OK
                DenyCheckBox.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tests only Allow and Inherit. With both of them clear, the prompt appears and Deny is set
    ''' on, whatever Deny's current state is.
    ''' </summary>
    Private Sub EnsureAtLeastOneOption()
        If Not AllowCheckBox.Checked And Not InheritCheckBox.Checked Then
            Dim lint_eVent As MsgBoxResult = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            If lint_eVent = MsgBoxResult.Ok Then
                'if user selects OK
                DenyCheckBox.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same all-three-clear test as EnsureOneOptionSelected, with the operands in a
    ''' different order.
    ''' </summary>
    Private Sub ValidateEnumerationOptions()
        If Not InheritCheckBox.Checked AndAlso (Not AllowCheckBox.Checked And Not DenyCheckBox.Checked) Then
            Dim lint_eVent As MsgBoxResult = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            If lint_eVent = MsgBoxResult.Ok Then
                'if user selects OK
                DenyCheckBox.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. The confirmation may uncheck Inherit before the at-least-one check runs.
    ''' For example, if the user checks Inherit and answers No while Allow and Deny are clear,
    ''' Inherit goes off, the prompt appears, and Deny is forced on.
    ''' </summary>
    Private Sub OnWorkstationOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles InheritCheckBox.Click
        Call ConfirmWorkstationEnumeration()

        If Not DenyCheckBox.Checked Then
            Call EnsureAtLeastOneOption()
        End If
    End Sub

    ''' <summary>
    ''' Runs after a click on AllowCheckBox has changed its state.
    ''' </summary>
    Private Sub OnOptionsValidate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AllowCheckBox.Click
        Call EnsureOneOptionSelected()
    End Sub

    ''' <summary>
    ''' Runs after a click on DenyCheckBox. If Allow and Inherit are both clear at that point, Deny
    ''' ends up checked.
    ''' </summary>
    Private Sub OnDirectoryOptionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DenyCheckBox.Click
        Call EnsureAtLeastOneOption()
    End Sub
#End Region



    ''' <summary>
    ''' Clears FilterTextBox on each selection, then refills it. A saved profile's password comes
    ''' first. If there is none and ConnectInfo is in operation mode 1, the value comes from a
    ''' TempProfileTable row keyed by the domain name.
    ''' </summary>
    Private Sub OnUserNameSelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DomainCombo.SelectedIndexChanged
        Dim ldrow As DataRow
        Dim lobj_Exp As Exception

        Try
            If DomainCombo.Items.Count > 0 Then
                'Clear out the password field.
                FilterTextBox.Clear()

                If Not String.IsNullOrEmpty(DomainCombo.Text.ToString) Then

                    If IsProfileExists(DomainCombo.Text.ToString()) Then
                        'get the appropriate password .
                        FilterTextBox.Text = GetPasswordForProfile(DomainCombo.Text.ToString())
                    ElseIf TempProfileTable.Rows.Count > 0 Then
                        ldrow = Nothing
                        If Not ConnectInfo Is Nothing Then
                            If ConnectInfo.OperationMode = 1 Then
                                ' Rows.Find searches on the table's primary key and returns
                                ' Nothing when no row matches, which leaves the text box empty.
                                ldrow = TempProfileTable.Rows.Find(ConnectInfo.DomainName)
                            End If
                        End If
                        If Not ldrow Is Nothing Then
                            ' Column index 2 of the matched row supplies the value copied into
                            ' FilterTextBox.
                            FilterTextBox.Text = ldrow(2).ToString()
                        End If
                    End If

                End If

            End If
        Catch lobj_Exp

            ' Logs the exception's own message, not Err.Description, under the name
            ' "cboUserName_SelectedIndexChanged".
            Call WriteToLog(Err.Number, lobj_Exp.Message, MODULE_NAME, "cboUserName_SelectedIndexChanged")

        End Try
    End Sub

End Class
End Namespace
