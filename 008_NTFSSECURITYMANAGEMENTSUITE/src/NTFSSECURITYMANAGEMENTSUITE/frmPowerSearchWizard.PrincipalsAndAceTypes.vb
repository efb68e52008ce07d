' Collects the accounts and access entry types that a permission search will filter on, and
' restores them from saved settings. A domain controller or a saved profile chosen in
' frmUserListServerSelection becomes a dictionary keyed 0 or 1. EnumerateSecurityPrincipals reads
' that dictionary, prepares the "Enumerator" database and fills GridSearchResults through the
' filter builders. Handlers add typed or profile accounts to the same grid, and each one ends with
' ResetFilterState. The ACE or audit check boxes are read and restored according to ACEOption, and
' checked nodes of a permission tree are gathered into BasicPermissions and AdvancedPermissions.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports Pelvera.Windows.Application.UI
Imports NtfsSecurityReports


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Declaration"

#End Region

#Region "Global Methods"
    ''' <summary>
    ''' Enumerating the security principals
    ''' </summary>
    ''' <param name="strDCQuery"></param>
    ''' <param name="dctSelectedItems"></param>
    ''' <param name="IsUser"></param>
    ''' <param name="IsLocalGroup"></param>
    ''' <param name="isGlobalGroup"></param>
    ''' <remarks></remarks>
    Public Sub EnumerateSecurityPrincipals(ByVal strDCQuery As String, ByVal dctSelectedItems As Dictionary(Of Integer, String), ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal isGlobalGroup As Boolean)
        ' Declared outside the loop, so the trimmed name set in the first key 0 block is the one
        ' the second key 0 block uses.
        Dim strServerName As String = String.Empty
        Dim dctValue As Integer
        Dim strTaskName As String
        Dim lstHashListSelectedItems As New List(Of String)
        Try
            ' Key 0 carries a domain controller name and key 1 a saved profile name, matching what
            ' GetInputsFromUserListServerSelection produces. Any other key is ignored.
            For Each dctValue In dctSelectedItems.Keys
                If dctValue = 0 Then
                    dctSelectedItems.TryGetValue(dctValue, strServerName)
                    ' Keeps only the text after the first backslash, so "CORP\DC01" becomes
                    ' "DC01". A name without a backslash is used unchanged.
                    If InStr(strServerName, "\") <> 0 Then
                        strServerName = Mid$(strServerName, InStr(strServerName, "\") + 1)
                    End If
                    ' An empty name skips the database preparation and this first filter build.
                    If Not String.IsNullOrEmpty(strServerName) Then
                        Call PrepareDatabase(strServerName)
                        Dim lstAddedUsersList As New List(Of String)
                        ' IIf evaluates both arguments before choosing, so DbName and
                        ' SingleSQLDbName are both called. The Access name is used only when the
                        ' backend is MSAccess; every other backend gets the SQL name.
                        Call BuildObjectTypeFilter(strDCQuery, GridSearchResults, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)
                    End If
                ElseIf dctValue = 1 Then
                    strTaskName = String.Empty
                    dctSelectedItems.TryGetValue(dctValue, strTaskName)
                    ' The placeholder entry means no profile was chosen, so no computers are
                    ' loaded for it.
                    If strTaskName <> "--Select a Profile--" Then
                        ' Fills lstHashListSelectedItems, which is later passed to
                        ' BuildAccountTypeFilter.
                        Call GetComputerListView(strTaskName, lstHashListSelectedItems)
                        Dim lstAddedUsersList As New List(Of String)
                        ' FindServersWithoutStatus fills lstAddedUsersList for the
                        ' "Reports-Enumeration-UserGroups" tab, and PrepareServerShares runs only
                        ' when that list has entries.
                        Call FindServersWithoutStatus(lstHashListSelectedItems, "Reports-Enumeration-UserGroups", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), lstAddedUsersList, GObj_DataHandler.GetTableResName("Enumerator"))
                        If lstAddedUsersList.Count > 0 Then
                            Call PrepareServerShares(lstAddedUsersList)
                        End If
                    End If
                End If
                ' Runs for each key after the block above. For key 1 it also runs when the
                ' placeholder was selected, and then it uses whatever lstHashListSelectedItems
                ' already holds.
                If dctValue = 0 Then
                    BuildObjectTypeFilter(strDCQuery, GridSearchResults, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)
                ElseIf dctValue = 1 Then
                    Call BuildAccountTypeFilter(GridSearchResults, lstHashListSelectedItems, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)
                End If
            Next

        Catch ex As Exception
            ' The exception is logged and not rethrown, so any remaining keys are skipped without
            ' notice to the caller.
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "EnumerateSecurityPrincipals")
        End Try
    End Sub

    Private Sub PrepareDatabase(ByVal strServerName As String)
        Dim strTemp As String
        Dim strIndex As Short = 0
        Dim arrColumnValue() As String = Nothing
        Dim objEnumerator As NTFSChangeAuditorAnalyser.Enumerator

        Try
            ' These values are stored on the shared GObj_DataHandler and stay set after this
            ' method returns.
            GObj_DataHandler.GStr_Resource = "Power Search"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
            objEnumerator.GObj_DataHandler = GObj_DataHandler
            strIndex = 0
            ' ReDim with an upper bound of strIndex + 1 creates two slots (0 and 1). Only slot 0
            ' is filled.
            ReDim arrColumnValue(strIndex + 1)
            strTemp = strServerName
            ' Strips the domain prefix again, so a caller passing "CORP\DC01" still stores "DC01".
            If InStr(strTemp, "\") <> 0 Then
                strTemp = Mid$(strTemp, InStr(strTemp, "\") + 1)
            End If
            arrColumnValue(strIndex) = strTemp
            ' Only the MSAccess and SQLServer backends get their database or tables checked. Any
            ' other value skips the check.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Call GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "CollectAllPrincipalAccounts")
        Finally
            ' Runs on success and on failure, so the references are released either way.
            objEnumerator = Nothing
            arrColumnValue = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns at most one entry: key 0 with the first selected domain controller, or key 1 with a
    ''' profile name. It returns an empty dictionary when neither radio button is checked or when
    ''' reading the form throws.
    ''' </summary>
    Public Function GetInputsFromUserListServerSelection(ByRef objfrmUserSel As frmUserListServerSelection) As Dictionary(Of Integer, String)
        Dim dctSelectedItems As New Dictionary(Of Integer, String)
        Try
            If objfrmUserSel.DomainsRadioButton.Checked = True Then
                Dim strServerName As String = String.Empty
                ' TreeNodeCollection.Item(key) returns Nothing when no node is keyed "dc", and
                ' FirstNode is Nothing when that node has no children. Either case throws here,
                ' and the caller gets an empty dictionary.
                strServerName = objfrmUserSel.tvwSelected.Nodes.Item("dc").FirstNode.Text
                dctSelectedItems.Add(0, strServerName)
            ElseIf objfrmUserSel.ProfileRadioButton.Checked = True Then
                ' The check uses SelectedItem, which throws when nothing is selected, but the
                ' value stored is the combo box Text.
                If objfrmUserSel.ProfileComboBox.SelectedItem.ToString() <> "--Select a Profile--" Then
                    dctSelectedItems.Add(1, objfrmUserSel.ProfileComboBox.Text)
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "GetInputsFromUserListServerSelection")
        End Try
        ' Reached after the catch too, so a partial failure still returns the dictionary as built
        ' so far.
        Return dctSelectedItems
    End Function

#End Region

#Region "Local methods"
    Private Sub OnAddAccountClick2(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim blnValid As Boolean
        Dim strGroupMember As String = String.Empty
        Dim strAccountName As String

        ' The name is trimmed first. blnValid stays False for a blank entry, which therefore shows
        ' the format message below.
        strAccountName = Trim(AccountTextBox.Text)
        If Not String.IsNullOrEmpty(strAccountName) Then
            blnValid = IsValidAccountNameForPermissionReport(strAccountName)
        End If
        If blnValid Then
            ' Duplicates are checked with ListItemPresentBR before the name is lower-cased.
            ' "CORP\Alice" is stored as "corp\alice".
            If Not ListItemPresentBR(GridSearchResults, strAccountName) Then
                GridSearchResults.Rows.Add(LCase(strAccountName))
                AccountTextBox.Text = String.Empty
            Else
                MessageBox.Show(Quotes(strAccountName) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        If GridSearchResults.Rows.Count > 0 Then
            ' Clears the automatic selection of the first row after a change to the grid.
            GridSearchResults.Rows(0).Selected = False
        End If
        If AccountTextBox.Enabled Then
            AccountTextBox.Focus()
        End If
        Call ResetFilterState()
        ' Cancel is enabled only while the grid holds at least one account.
        cmdCancel.Enabled = GridSearchResults.Rows.Count > 0
    End Sub

    Private Sub ShowAccountInputTooltip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        ' Shows a balloon tip on the account box with the accepted formats for builtin, domain,
        ' well-known and local accounts.
        Call ShowAccountToolTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For WellKnown SID, <Account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", AccountTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
        Call ShowAccountToolTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<Account Name>" & vbCrLf & "For WellKnown SID, <Account Name>" & vbCrLf & "For Local account, <Server Name>\<Account Name>", AccountTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    Private Sub OnAccountKeyDown2(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        If eventArgs.KeyValue = System.Windows.Forms.Keys.Enter Then
        End If
    End Sub

    Private Sub OnCreateProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Passes the combo box so that CreateAccountProfile can work with the saved profile list.
        Call CreateAccountProfile(AccountComboBox)
    End Sub

    Private Sub OnEditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strActualAccountName As String = String.Empty
        Dim strAccountName As String = String.Empty
        Try
            If AccountComboBox.Items.Count > 0 Then
                If AccountComboBox.SelectedIndex >= 0 Then
                    ' Entries whose item data is -1 are not opened for editing. The first three
                    ' checks also guard against an empty list or no selection.
                    If GetItemData(AccountComboBox, AccountComboBox.SelectedIndex) <> -1 Then
                        strAccountName = GetItemString(AccountComboBox, AccountComboBox.SelectedIndex)
                        EditAccountProfile(strAccountName)
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdEditUserProf_Click")
        End Try
    End Sub

    Private Sub OnAddAllClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            ' Starts the "AddItems" process through objStatusUpdater with this form as owner. The
            ' filter reset and Cancel state follow immediately after that call returns.
            objStatusUpdater.StartProcess(Me, "AddItems")
            Call ResetFilterState()
            cmdCancel.Enabled = GridSearchResults.Rows.Count > 0
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdAddAll_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Selecting a saved profile loads its accounts, as a map from group to members, and appends
    ''' them to GridSearchResults.
    ''' </summary>
    Private Sub OnSavedProfileChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AccountComboBox.SelectedIndexChanged
        Dim dctGroupandMembers As New Dictionary(Of String, List(Of String))
        Try
            If AccountComboBox.Items.Count > 0 Then
                ' The placeholder and blank text load nothing, but ResetFilterState still runs
                ' below.
                If AccountComboBox.Text.ToString() <> "--Select a Profile--" And AccountComboBox.Text.ToString() <> "" Then
                    Call GetSavedUserAccounts(AccountComboBox.Text, dctGroupandMembers)
                    Call AddAccountsFromProfile(GridSearchResults, dctGroupandMembers)
                End If
            End If
            Call ResetFilterState()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cboSavedUserProfiiles")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the captions of the checked boxes for the current ACEOption. An unrecognised
    ''' ACEOption gives an empty list.
    ''' </summary>
    Public Function GetSelectedAceType() As List(Of String)
        Dim lstSelectedAceType As New List(Of String)
        Try
            ' The same check boxes stand for different entry types per mode.
            ' InitializeSelectedAceType holds the reverse mapping from stored values to boxes, so
            ' the two methods must change together.
            If ACEOption = "DACL" Then
                If IncludeSubfoldersCheckBox.Checked Then
                    ' Removing "&" drops the mnemonic marker, so a caption "&Deny" is returned as
                    ' "Deny".
                    lstSelectedAceType.Add(IncludeSubfoldersCheckBox.Text.Replace("&", ""))
                End If
                If IncludeFilesCheckBox.Checked Then
                    lstSelectedAceType.Add(IncludeFilesCheckBox.Text.Replace("&", ""))
                End If
            ElseIf ACEOption = "SACL" Then
                If GroupCheckBox.Checked Then
                    lstSelectedAceType.Add(GroupCheckBox.Text.Replace("&", ""))
                End If
                If OwnerCheckBox.Checked Then
                    lstSelectedAceType.Add(OwnerCheckBox.Text.Replace("&", ""))
                End If
                If DenyCheckBox.Checked Then
                    lstSelectedAceType.Add(DenyCheckBox.Text.Replace("&", ""))
                End If
            ElseIf ACEOption = "ACL" Then
                If SystemCheckBox.Checked Then
                    lstSelectedAceType.Add(SystemCheckBox.Text.Replace("&", ""))
                End If
                If AuditCheckBox.Checked Then
                    lstSelectedAceType.Add(AuditCheckBox.Text.Replace("&", ""))
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "GetSelectedAceType")
        End Try
        Return lstSelectedAceType
    End Function

#End Region

#Region "Recursive checked node inssert method"

    ''' <summary>
    ''' Recursive method which checks the checked nodes of basic and advanced permissions
    ''' </summary>
    ''' <param name="Tree"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CollectCheckedPermissions(ByRef Tree As TreeView) As Boolean

        ' Becomes True when any node in the tree is checked, even if its text starts with neither
        ' "b" nor "a".
        Dim IsNodePresent As Boolean = False
        Dim root As TreeNode

        For Each root In Tree.Nodes
            If root.Checked Then
                IsNodePresent = True
                Dim value As String = root.Text
                ' Sorts by first letter without regard to case. Text starting with "b" or "B" goes
                ' to BasicPermissions and "a" or "A" to AdvancedPermissions. The Contains check
                ' keeps each list free of duplicates.
                If value.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not BasicPermissions.Contains(value) Then
                        BasicPermissions.Add(value)
                    End If
                ElseIf value.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not AdvancedPermissions.Contains(value) Then
                        AdvancedPermissions.Add(value)
                    End If
                End If
            End If
            ' Also rechecks the root itself. That visit is harmless because of the duplicate
            ' checks.
            CollectCheckedNodes(root, IsNodePresent)
        Next
        Return IsNodePresent
    End Function

    ''' <summary>
    ''' Walks the subtree depth first. IsNodePresent is passed ByRef, so a checked node at any depth
    ''' sets the caller's flag.
    ''' </summary>
    Private Sub CollectCheckedNodes(ByVal root As TreeNode, ByRef IsNodePresent As Boolean)
        Dim node As TreeNode
        If root.Checked Then
            IsNodePresent = True
            Dim Value As String = root.Text
            If Value.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                If Not BasicPermissions.Contains(Value) Then
                    BasicPermissions.Add(Value)
                End If
            ElseIf Value.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                If Not AdvancedPermissions.Contains(Value) Then
                    AdvancedPermissions.Add(Value)
                End If
            End If
        End If
        For Each node In root.Nodes
            ' Recursion handles the child's own check state and its descendants. The block below
            ' then examines the same child again, and the Contains checks absorb the repeat.
            CollectCheckedNodes(node, IsNodePresent)
            If node.Checked Then
                Dim Value As String = node.Text
                If Value.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not BasicPermissions.Contains(Value) Then
                        BasicPermissions.Add(Value)
                    End If
                ElseIf Value.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not AdvancedPermissions.Contains(Value) Then
                        AdvancedPermissions.Add(Value)
                    End If
                End If
            End If
        Next
    End Sub

#End Region

#Region "Existing Tasks List"

    ''' <summary>
    ''' Getting the array of names from recordset and loading them into the tasks list grid
    ''' </summary>
    ''' <param name="dgrList"></param>
    ''' <remarks></remarks>
    Private Sub AddAccountsFromProfile2(ByRef dgrList As DataGridView, ByRef ReportName As String, ByRef strDB As String)
        ' Late-bound ADO objects are used here, so lrs.EOF and lrs.Fields resolve at run time.
        Dim blnOpen As Boolean
        Dim intRow As Integer
        Dim lconn As Object = Nothing
        Dim lrs As Object = Nothing
        blnOpen = False
        Dim blnOpenTask As Boolean = False

        ' Access needs an ADODB.Connection created first. On SQL Server, OpenDBConnectionEx
        ' receives a Nothing reference. Any other backend leaves blnOpen False, and the method
        ' adds nothing.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            lconn = CreateObject("ADODB.Connection")
            blnOpen = ReportHelpers.OpenConnection(lconn, strDB)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnOpen = ReportHelpers.OpenDBConnectionEx(lconn, strDB)
        End If
        If blnOpen Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lrs = CreateObject("ADODB.Recordset")
                ' Access reads [tblAccountsList] forward-only and read-only, filtered by the
                ' quoted task name.
                blnOpenTask = ReportHelpers.OpenRecordSet(lrs, "Select * from [tblAccountsList] where [TaskName] = " & Quotes(ReportName), lconn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' SQL Server reads the same list from a table whose name begins with
                ' GetSQLTablesName().
                blnOpenTask = OpenRecordsetEx(lconn, lrs, "Select * from [" & GetSQLTablesName() & "PowerSearchtblAccountsList] where [TaskName] = " & Quotes(ReportName))
            End If
            If blnOpenTask Then
                ' Each record becomes one grid row. Column 0 holds the lower-cased account name,
                ' and column 2 holds a "Remove" cell.
                Do While Not lrs.EOF
                    intRow = dgrList.Rows.Add
                    dgrList.Rows(intRow).Cells(0).Value = LCase(lrs.Fields("Account Name").Value)
                    ' The blue underlined Tahoma 9 style makes the "Remove" cell look like a link.
                    dgrList.Rows(intRow).Cells(2).Value = "Remove"
                    dgrList.Rows(intRow).Cells(2).Style.ForeColor = Color.Blue
                    dgrList.Rows(intRow).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                    lrs.MoveNext()
                Loop
                ' The recordset is closed only when it was opened, and the connection only when it
                ' opened. Each uses the helper that matches the backend.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(lrs)
                Else
                    Call ReportHelpers.CloseRecordsetEx(lrs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(lconn)
            Else
                Call ReportHelpers.CloseDBConnectionEx(lconn)
            End If
        End If
        If dgrList.Rows.Count <= 0 Then
        End If
    End Sub

    ''' <summary>
    ''' Loading the select option of the chart displayed based on report name
    ''' </summary>
    ''' <param name="ReportName"></param>
    ''' <remarks></remarks>
    Public Sub InitializeSelectedAceType(ByVal ReportName As String)
        ' Receives the stored entry types for ReportName from GetSelectedAceList.
        Dim lstValue As New List(Of String)
        Dim strRegistryPath As String = String.Empty
        Try
            ' SACL settings come from tblSelectedAuditTypes. DACL and ACL both use
            ' tblSelectedAceTypes. Any other ACEOption passes an empty table name.
            If ACEOption = "DACL" Then
                strRegistryPath = "tblSelectedAceTypes"
            ElseIf ACEOption = "SACL" Then
                strRegistryPath = "tblSelectedAuditTypes"
            ElseIf ACEOption = "ACL" Then
                strRegistryPath = "tblSelectedAceTypes"
            End If
            Call GetSelectedAceList(strRegistryPath, ReportName, lstValue)

            ' Boxes are only ever checked here, never cleared, so a box already checked stays
            ' checked. Values that match no case are ignored.
            For Each value As String In lstValue
                If ACEOption = "DACL" Then
                    ' In DACL mode "Allow" checks IncludeSubfoldersCheckBox and "Deny" checks
                    ' IncludeFilesCheckBox, which mirrors the order GetSelectedAceType reads them.
                    If value = "Allow" Then
                        IncludeSubfoldersCheckBox.Checked = True
                    ElseIf value = "Deny" Then
                        IncludeFilesCheckBox.Checked = True
                    End If
                ElseIf ACEOption = "SACL" Then
                    ' In SACL mode "Success" maps to OwnerCheckBox, "Failure" to GroupCheckBox,
                    ' and "Both Success and Failure" to DenyCheckBox.
                    If value = "Success" Then
                        OwnerCheckBox.Checked = True
                    ElseIf value = "Failure" Then
                        GroupCheckBox.Checked = True
                    ElseIf value = "Both Success and Failure" Then
                        DenyCheckBox.Checked = True
                    End If

                ElseIf ACEOption = "ACL" Then
                    If value = "Allow" Then
                        SystemCheckBox.Checked = True
                    ElseIf value = "Deny" Then
                        AuditCheckBox.Checked = True
                    End If
                End If
            Next

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "InitializeSelectedAceType")
        End Try
    End Sub


#End Region

End Class
End Namespace
