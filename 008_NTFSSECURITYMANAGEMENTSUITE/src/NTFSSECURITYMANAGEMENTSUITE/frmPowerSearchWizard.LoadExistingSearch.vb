' Restores a saved power search into the wizard's controls so that it can be reviewed or run
' again. LoadExistingSearch reads the stored report settings and sets ACEOption from them. It then
' uses that value to decide which radio buttons, grids and check boxes to fill for the DACL, SACL
' or ACL mode. After the accounts, report-level options, shares and folder search bounds are
' restored, it calls InitializePermissionSelection, which checks the saved permission names in the
' trees through SelectPermissions and its recursive helper SelectSubNodePermissions. Each method
' catches its own exceptions and logs them, so a failure leaves the form partly loaded instead of
' passing the error to the caller.
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This function is used to initialize the Ace Selection and Deselect Nodes
    ''' </summary>
    ''' <param name="ReportName"></param>
    ''' <remarks></remarks>
    Public Sub InitializePermissionSelection(ByVal ReportName As String)

        ' This method depends on ACEOption already being set, as LoadExistingSearch does before it
        ' calls here. If ACEOption holds none of the three mode strings, the lists are still read
        ' but nothing is selected.
        Try

            ' The report helpers fill these three lists with the permission names saved for the
            ' report. Each name is matched against node text, and the tag prefix passed with it
            ' decides which category of node may be checked.
            Dim ListSelectDesPermissions As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
            Dim ListSelectAdvPermissions As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
            Dim ListSelectComPermissions As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)

            NtfsSecurityReports.ReportHelpers.GetSelectedCommonPermissions(ReportName, ListSelectComPermissions)
            NtfsSecurityReports.ReportHelpers.GetSelectedBasicPermissions(ReportName, ListSelectDesPermissions)
            NtfsSecurityReports.ReportHelpers.GetSelectedAdvancedPermissions(ReportName, ListSelectAdvPermissions)

            ' In DACL mode, common permissions (tag prefix "F1") and basic ones ("b") are matched
            ' in PermissionTreeView, while advanced ones ("a") are matched in FolderTreeView.
            If Me.ACEOption = "DACL" Then

                For Each strComPermission As String In ListSelectComPermissions
                    SelectPermissions(Me.PermissionTreeView, strComPermission, "F1")
                Next

                For Each strPermission As String In ListSelectDesPermissions
                    SelectPermissions(Me.PermissionTreeView, strPermission, "b")
                Next

                For Each strPermission As String In ListSelectAdvPermissions
                    SelectPermissions(Me.FolderTreeView, strPermission, "a")
                Next
                'Set the Perm Checkboxes
                If ListSelectDesPermissions.Count > 0 Then
                    ' Any saved basic permission switches this radio button and enables its tree.
                    ' When the basic list is empty, the condition chosen earlier in
                    ' LoadExistingSearch from IsUBU is kept.
                    Me.SelectedFoldersRadioButton.Checked = True
                    PermissionTreeView.Enabled = True
                End If
                If ListSelectAdvPermissions.Count > 0 Then
                    ' A non-empty advanced list does the same for the other radio button and
                    ' FolderTreeView. When both lists have entries, this assignment runs last.
                    Me.AllFoldersRadioButton.Checked = True
                    FolderTreeView.Enabled = True
                End If
            ElseIf Me.ACEOption = "SACL" Then
                For Each strPermission As String In ListSelectAdvPermissions
                    ' SACL mode restores only the advanced permissions, into TrusteeTreeView, and
                    ' touches no radio buttons or Enabled states.
                    SelectPermissions(Me.TrusteeTreeView, strPermission, "a")
                Next

            ElseIf Me.ACEOption = "ACL" Then

                For Each strComPermission As String In ListSelectComPermissions
                    ' ACL mode repeats the DACL steps, using AuditTreeView for common and basic
                    ' names and SecurityTreeView for advanced ones.
                    SelectPermissions(Me.AuditTreeView, strComPermission, "F1")
                Next

                For Each strPermission As String In ListSelectDesPermissions
                    SelectPermissions(Me.AuditTreeView, strPermission, "b")
                Next

                For Each strPermission As String In ListSelectAdvPermissions
                    SelectPermissions(Me.SecurityTreeView, strPermission, "a")
                Next
                'Set the Perm Checkboxes
                If ListSelectDesPermissions.Count > 0 Then
                    Me.ParentRadioButton.Checked = True
                    AuditTreeView.Enabled = True
                End If
                If ListSelectAdvPermissions.Count > 0 Then
                    Me.OwnRadioButton.Checked = True
                    SecurityTreeView.Enabled = True
                End If
            End If

            If Me.ACEOption = "DACL" Then
                ' Whatever the branches above did, each tree's Enabled state is finally made to
                ' follow its radio button. A tree enabled above is therefore disabled again if its
                ' button did not stay checked.
                PermissionTreeView.Enabled = IIf(SelectedFoldersRadioButton.Checked, True, False)
                FolderTreeView.Enabled = IIf(AllFoldersRadioButton.Checked, True, False)
            End If
            If Me.ACEOption = "ACL" Then
                AuditTreeView.Enabled = IIf(ParentRadioButton.Checked, True, False)
                SecurityTreeView.Enabled = IIf(OwnRadioButton.Checked, True, False)
            End If
        Catch ex As Exception
            ' Inside Catch, Err is filled from the caught exception, so the logged number and text
            ' describe it. Any failure stops the remaining selection steps.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "InitializePermissionSelection")
        End Try

    End Sub
    ''' <summary>
    ''' This function is used to select the given permissions from Checkbox Tree view
    ''' </summary>
    ''' <param name="trvItems">checkbox tree view with nodes</param>
    ''' <param name="ItemToSelect">Permission to select</param>
    ''' <param name="itemTag">Permission Category</param>
    ''' <remarks></remarks>
    Public Sub SelectPermissions(ByRef trvItems As TreeView, ByVal ItemToSelect As String, ByVal itemTag As String)
        ' The top-level nodes are searched in order. A node whose text matches ItemToSelect
        ' (ignoring case) and whose Tag starts with itemTag is checked, and the whole search ends.
        ' Any other node has its subtree searched. Example: "Modify" with itemTag "b" checks the
        ' first top node titled "modify" whose Tag begins with "b". A match inside a subtree does
        ' not end this loop, so the same name can be checked under several top nodes.
        Try
            Dim TopNode As TreeNode
            For Each TopNode In trvItems.Nodes
                If String.Equals(TopNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                    ' Tag has to hold a string. A Nothing tag makes StartsWith throw, which is
                    ' caught below and ends the search for this name.
                    Dim NodeTag As String = CType(TopNode.Tag, String)
                    If Not NodeTag.StartsWith(itemTag) Then
                        ' A top node whose text matches but whose Tag is of another category is
                        ' not checked; its children and later top nodes are still searched.
                        SelectSubNodePermissions(TopNode, ItemToSelect, itemTag)
                    Else
                        TopNode.Checked = True
                        Exit Sub
                    End If
                Else
                    ' A node whose text differs may still contain the permission among its
                    ' descendants.
                    SelectSubNodePermissions(TopNode, ItemToSelect, itemTag)
                End If
            Next
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SelectPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' This function is used to select the given permissions from Sub tree node of the Checkbox Tree view
    ''' </summary>
    ''' <param name="SubNode">sub tree node</param>
    ''' <param name="ItemToSelect">Permission to select</param>
    ''' <param name="ItemTag">Permission Category</param>
    ''' <remarks></remarks>
    Public Sub SelectSubNodePermissions(ByRef SubNode As TreeNode, ByVal ItemToSelect As String, ByVal ItemTag As String)
        ' This is the recursive step that walks the subtree below SubNode depth first, one child
        ' at a time.
        Try
            If SubNode.Checked Then
                If String.Equals(SubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim NodeTag As String = CType(SubNode.Tag, String)
                    If NodeTag.StartsWith(ItemTag) Then
                        SubNode.Checked = True
                        Exit Sub
                    End If
                End If
            End If
            ' A child whose text and tag prefix both match is checked, and the scan of its
            ' remaining siblings stops without descending into that child. A child that does not
            ' match is searched recursively before the next sibling.
            If SubNode.Nodes.Count > 0 Then
                Dim TopNode As TreeNode
                For Each TopNode In SubNode.Nodes
                    If String.Equals(TopNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                        ' A child with a matching name but a Tag from another category falls
                        ' through to the recursive call, so its descendants are still searched.
                        Dim NodeTag As String = CType(TopNode.Tag, String)
                        If NodeTag.StartsWith(ItemTag) Then
                            TopNode.Checked = True
                            ' Only this loop is left. The caller goes on with its own later nodes,
                            ' so matches elsewhere in the tree can still be checked.
                            Exit For
                        End If
                    End If
                    SelectSubNodePermissions(TopNode, ItemToSelect, ItemTag)
                Next
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SelectSubNodePermissions")
        End Try
    End Sub

    ''' <summary>
    ''' This function is used to Load the Power Search Settings from the given Report Name
    ''' </summary>
    ''' <param name="strReportName">Search Name</param>
    ''' <remarks></remarks>
    Public Sub LoadExistingSearch(ByVal strReportName As String)
        Dim strItemName As String = String.Empty
        Dim CustList As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
        Dim HideIdentical As Boolean
        Dim HideIdentical_ACL As Boolean
        Dim HideIdentical_SACL As Boolean
        Dim HideIdentical_Share As Boolean
        Dim ReportCustomFields As String = String.Empty
        Dim PerDepth As Integer = 0
        Dim Permissions As String = String.Empty
        Dim ListPerm As String = String.Empty
        Dim IsExact As String = String.Empty
        Dim IsSharePoint As String = String.Empty
        Dim IsAllAccounts As Boolean = False
        Dim SaveCIFlag As Boolean = False
        Dim IsSecIntf As String = String.Empty
        Dim IsUBU As String = String.Empty
        Dim SearchReportName As String = String.Empty
        Dim SearchAce As String = String.Empty
        Dim SearchMember As String = String.Empty
        Dim SearchNested As String = String.Empty
        Dim SearchUserGroup As String = String.Empty
        Dim SearchUserReport As String = String.Empty
        ' The local flags and strings are filled through the output arguments of the helper calls
        ' below. Flags that a helper does not set keep their initial empty or False values.
        Try
            'Get the Report Details
            NtfsSecurityReports.ReportHelpers.GetReportDetails(strReportName, IsAllAccounts, PerDepth, Permissions, ReportCustomFields, Me.IsUser, Me.IsLocalGroup, Me.IsGlobalGroup, ListPerm, IsUBU, IsExact)
            'Set the Access Control Options from reports
            If ListPerm = "DACL" Then
                ' ACEOption must be set first, because every later branch and
                ' InitializePermissionSelection test it. A ListPerm outside the three values
                ' leaves whatever mode the form already had.
                Me.ACEOption = "DACL"
            ElseIf ListPerm = "SACL" Then
                Me.ACEOption = "SACL"
            ElseIf ListPerm = "ACL" Then
                Me.ACEOption = "ACL"
            End If
            'Set the Apply Option
            If Me.ACEOption = "DACL" Then
                Me.PnlPermissionOptions.Enabled = False
                Me.PnlSearchOptions.Enabled = False

                ' PerDepth means something different in each mode. In DACL, 0, 1 and 2 choose
                ' folders, files or subfolders. A value not listed leaves the radio buttons as
                ' they were. Example: in ACL mode, PerDepth 3 checks UnknownRadioButton, but in
                ' DACL mode the same value selects nothing.
                If PerDepth = 0 Then
                    Me.FoldersRadioButton.Checked = True
                ElseIf PerDepth = 1 Then
                    Me.FilesRadioButton.Checked = True
                ElseIf PerDepth = 2 Then
                    Me.SubfoldersRadioButton.Checked = True
                End If
                'Set Condition
                If IsUBU = "Y" Then
                    Me.SelectedFoldersRadioButton.Checked = True
                Else
                    Me.AllFoldersRadioButton.Checked = True
                End If

            ElseIf Me.ACEOption = "SACL" Then

                If PerDepth = 0 Then
                    BetweenRadioButton.Checked = True
                ElseIf PerDepth = 1 Then
                    BeforeRadioButton.Checked = True
                ElseIf PerDepth = 2 Then
                    SinceRadioButton.Checked = True
                End If

            ElseIf Me.ACEOption = "ACL" Then

                If PerDepth = 0 Then
                    ExplicitRadioButton.Checked = True
                ElseIf PerDepth = 1 Then
                    NoneRadioButton.Checked = True
                ElseIf PerDepth = 2 Then
                    InheritedRadioButton.Checked = True
                ElseIf PerDepth = 3 Then
                    UnknownRadioButton.Checked = True
                End If
                'Set Condition
                If IsUBU = "Y" Then
                    Me.ParentRadioButton.Checked = True
                Else
                    Me.OwnRadioButton.Checked = True
                End If

            End If
            'Set the Permissions
            If Me.ACEOption = "DACL" Or Me.ACEOption = "SACL" Then
                ' Accounts are reloaded only for searches that were not saved for all accounts.
                ' The existing selection dictionary is cleared before it is replaced, so any other
                ' holder of that same dictionary also sees it emptied.
                If IsAllAccounts = False Then
                    'Selected User EnumMode
                    Me.SelectedUserEnumMode.Clear()
                    Me.SelectedUserEnumMode = GetPrincipalSelectionInputs(strReportName)
                    'Get Access Entry
                    If Me.ACEOption = "DACL" Then
                        ' IIf chooses between the Access database name and the single SQL database
                        ' name of the Power Search store, depending on the configured backend.
                        ' Because IIf is an ordinary function, both name lookups run. Finish is
                        ' enabled only when at least one account row came back.
                        Me.AddAccountsFromProfile2(Me.GridAccountList, strReportName, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Power Search"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search")))
                        If Me.GridAccountList.Rows.Count > 0 Then
                            Me.FinishButton.Enabled = True
                            Me.pnlACLAccountsSelection.Enabled = True
                            Me.RadioAllPermissions.Enabled = True
                        Else
                            Me.FinishButton.Enabled = False
                        End If
                    ElseIf Me.ACEOption = "SACL" Then
                        ' In SACL mode the accounts go to GridSearchResults instead, and only the
                        ' Finish button depends on them.
                        Me.AddAccountsFromProfile2(Me.GridSearchResults, strReportName, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Power Search"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search")))
                        If Me.GridSearchResults.Rows.Count > 0 Then
                            Me.FinishButton.Enabled = True
                        Else
                            Me.FinishButton.Enabled = False
                        End If
                    End If
                End If
            ElseIf Me.ACEOption = "ACL" Then
                ' IsExact selects the account mode. "Y" means specific permissions and forces
                ' IsAllAccounts to True. "N" means all permissions and sets it to False. Any other
                ' value selects RadioOtherPermissions and leaves IsAllAccounts as GetReportDetails
                ' returned it. As a result, accounts are loaded only in the "N" case.
                If IsExact = "Y" Then
                    IsAllAccounts = True
                    Me.RadioSpecificPermissions.Checked = True
                ElseIf IsExact = "N" Then
                    Me.RadioAllPermissions.Checked = True
                    IsAllAccounts = False
                Else
                    Me.RadioOtherPermissions.Checked = True
                End If
                If IsAllAccounts = False And IsExact = "N" Then
                    'Selected User EnumMode
                    Me.SelectedUserEnumMode.Clear()
                    Me.SelectedUserEnumMode = GetPrincipalSelectionInputs(strReportName)
                    'Set the access Entries
                    Me.AddAccountsFromProfile2(Me.GridSearchResults, strReportName, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Power Search"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search")))
                    ' ButtonClearAccounts is enabled only when rows were restored, so that there
                    ' is something to clear.
                    If Me.GridSearchResults.Rows.Count > 0 Then
                        Me.RadioAllPermissions.Checked = True
                        Me.ButtonClearAccounts.Enabled = True
                    Else
                        Me.ButtonClearAccounts.Enabled = False
                    End If
                End If

            End If

            Me.chkHideIdenticalPermissions.CheckState = CheckState.Checked
            Dim CustomField As String = String.Empty
            ' The report-level options come back through output arguments. HideIdentical_SACL,
            ' SaveCIFlag and HideIdentical_Share are then applied to different controls depending
            ' on the mode.
            Me.GetSearchPermReportLevelOptions(IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Power Search"), _
                                                         NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search")), strReportName, _
                                                        HideIdentical, HideIdentical_ACL, HideIdentical_SACL, CustomField, SaveCIFlag, HideIdentical_Share)
            Me.chkHideIdenticalPermissions.Checked = HideIdentical
            Me.CustomFields = CustomField
            Me.ApplyPermissionsCheckBox.Checked = HideIdentical_ACL
            If Me.ACEOption = "DACL" Then
                ' GetSelectedExactAccountlist fills the "Y"/"N" flags. Each "Y" checks a control,
                ' while any other value leaves that control alone. SearchMember is tested after
                ' SearchNested, so when both are "Y", the RadioAllPermissions assignment runs
                ' last.
                Call GetSelectedExactAccountlist(strReportName, SearchReportName, SearchNested, SearchMember, SearchUserGroup, SearchUserReport, SearchAce, IsSecIntf, IsSharePoint, Me._reportKey)
                Me.InheritedOnlyCheckBox.Checked = HideIdentical_SACL
                If SearchNested = "Y" Then
                    RadioOtherPermissions.Checked = True
                End If
                If SearchMember = "Y" Then
                    RadioAllPermissions.Checked = True
                End If
                If SearchUserGroup = "Y" Then
                    CheckAuditPermissions.Checked = True
                End If
                If SearchUserReport = "Y" Then
                    CheckDenyPermissions.Checked = True
                End If
            ElseIf Me.ACEOption = "SACL" Then
                ' SACL mode reuses the third hide flag for the read-only option and reads no
                ' exact-account flags.
                Me.ReadOnlyCheckBox.Checked = HideIdentical_SACL
            ElseIf Me.ACEOption = "ACL" Then
                Me.ShowInheritedCheckBox.Checked = HideIdentical_SACL
                ' In ACL mode the saved CI flag drives DenyRadioButton and the share flag drives
                ' AllowRadioButton.
                Me.DenyRadioButton.Checked = SaveCIFlag
                Me.AllowRadioButton.Checked = HideIdentical_Share
                Call GetSelectedExactAccountlist(strReportName, SearchReportName, SearchNested, SearchMember, SearchUserGroup, SearchUserReport, SearchAce, IsSecIntf, IsSharePoint, Me._reportKey)
                ' The flags are applied in a fixed order. Where several flags target related radio
                ' buttons (specific, other and all permissions; files and folders), the last "Y"
                ' tested is the last assignment made.
                If SearchReportName = "Y" Then
                    RadioSpecificPermissions.Checked = True
                End If
                If SearchNested = "Y" Then
                    RadioOtherPermissions.Checked = True
                End If
                If SearchMember = "Y" Then
                    RadioAllPermissions.Checked = True
                End If
                If SearchUserGroup = "Y" Then
                    CheckAuditPermissions.Checked = True
                End If
                If SearchUserReport = "Y" Then
                    CheckDenyPermissions.Checked = True
                End If
                If IsSharePoint = "Y" Then
                    CheckIncludeInherited.Checked = True
                End If
                If SearchAce = "Y" Then
                    RadioApplyToFiles.Checked = True
                End If
                If IsSecIntf = "Y" Then
                    RadioApplyToFolders.Checked = True
                End If
            End If
            ' _selectedShares must exist before LoadSharesFromDatabase and FillSharedFoldersGrid
            ' use it.
            If _selectedShares Is Nothing = True Then _selectedShares = New Collection

            ' Shares are reloaded from the Enumerator store only when AnyHostMissingStatus returns
            ' True for this report's share enumeration. The store name is chosen by backend, as
            ' above.
            If Me.AnyHostMissingStatus(strReportName, "Reports-Enumeration-Shares", IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                Call LoadSharesFromDatabase(strReportName)
            End If
            ' While _isAllFoldersSelected stays True, the folder grid is not filled a second time.
            If Not _isAllFoldersSelected Then
                Me.FillSharedFoldersGrid(Me.GridFolderList, strReportName, _selectedShares)
                _isAllFoldersSelected = True
            End If
            ' The current start and end lists are passed to GetSelectedFolderSearchOptions and
            ' then written back to the properties. Whatever lists the call leaves in the locals
            ' become the form's lists.
            Dim FolderSearchstart As List(Of String) = SearchStartStringlist
            Dim FolderSearchEnd As List(Of String) = SearchEndStringlist
            Me.GetSelectedFolderSearchOptions(strReportName, FolderSearchstart, FolderSearchEnd)
            SearchEndStringlist = FolderSearchEnd
            SearchStartStringlist = FolderSearchstart

            ' Button states, ACE type, permission selection and report info are restored last,
            ' because they read the mode, radio buttons and grids set above.
            ' InitializePermissionSelection may still change the condition radio buttons chosen
            ' earlier.
            Call UpdateButtonStates()
            'Initialize the ACE Type
            Call InitializeSelectedAceType(strReportName)
            'Set the Permission Selection
            Call InitializePermissionSelection(strReportName)
            ' ReportCustomFields is the value returned by GetReportDetails at the start of this
            ' method.
            Call IntializeReportInfo(strReportName, ReportCustomFields)
            'Get the Selected Item from the Folder List
            cmdCancel.Enabled = Me.GridFolderList.Rows.Count > 0 Or NtfsSecurityReports.ReportHelpers.IsAnySharedFolderSelectedInListviewBR(Me.GridFolderList)
        Catch ex As Exception
            ' Any exception stops loading at that point, and the controls already set keep their
            ' new values.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "LoadExistingSearch")

        End Try
    End Sub

    ''' <summary>
    ''' this function is used to retrieve the User select inputs from the given report name
    ''' </summary>
    ''' <param name="strReportName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPrincipalSelectionInputs(ByVal strReportName As String) As Dictionary(Of Integer, String)
        ' The result holds one entry, keyed by the selection mode read for the report's user and
        ' group enumeration and holding its caption. Example: a saved mode of 1 yields {1:
        ' caption}.
        Dim CurSelectUserEnumMode As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
        Dim sIsSelected As Integer = 0
        Dim strOptionCaption As String = String.Empty

        Try
            Call LoadSelectedProfileForObjectEnum(sIsSelected, strReportName, "Reports-Enumeration-UserGroups", strOptionCaption)
            ' If the load throws, Add is skipped, the error is logged, and an empty dictionary is
            ' returned. LoadExistingSearch then stores that empty dictionary as
            ' SelectedUserEnumMode.
            CurSelectUserEnumMode.Add(sIsSelected, strOptionCaption)
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "GetPrincipalSelectionInputs")
        End Try
        Return CurSelectUserEnumMode
    End Function

End Class
End Namespace
