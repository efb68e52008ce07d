' Turns the user's choice of a domain machine or a saved computer profile into prepared enumerator
' data and principal filters for the power search wizard. It also manages the account list in
' SummaryGrid, which can be filled by hand, from a saved profile, or from a stored task's account
' table. Checked permission tree nodes are collected into BasicPermissions and AdvancedPermissions
' by their leading letter, and saved report selections are restored by checking the matching check
' boxes and tree nodes. Most methods log exceptions through WriteToLog instead of raising them;
' LoadAccountsIntoGrid and the collection and add-account routines have no handler of their own.
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application.UI.CustomWizard
Imports NTFSManagerAnalyser
Imports Pelvera.Windows.Management.Security
Imports Pelvera.NTFSManagerCollector
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports Microsoft.VisualBasic.Compatibility.VB6
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the dictionary built by GetInputsFromUserListServerSelection, where key 0 holds a
    ''' machine or domain entry and key 1 holds a profile name. Each key is handled in two passes: a
    ''' preparation block, then a filter-building block. Any exception is logged through Err, and
    ''' the keys that remain are skipped.
    ''' </summary>
    Public Sub EnumerateSecurityPrincipals(ByVal strDCQuery As String, ByVal dctSelectedItems As Dictionary(Of Integer, String), ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal isGlobalGroup As Boolean)
        Dim MachineName As String = String.Empty
        ' Declared outside the loop, so the computers collected for key 1 are still available to
        ' BuildAccountTypeFilter in the second pass.
        Dim lstComputers As New List(Of String)
        Try
            For Each pair As Integer In dctSelectedItems.Keys
                If pair = 0 Then
                    ' Example: "ABC\srv1" gives InStr = 4, so Mid from position 5 leaves "srv1".
                    ' When there is no backslash, InStr returns 0, the If treats it as False, and
                    ' the name is kept as it is.
                    dctSelectedItems.TryGetValue(pair, MachineName)

                    If InStr(MachineName, "\") Then
                        MachineName = Mid(MachineName, InStr(MachineName, "\") + 1)
                    End If

                    If Not String.IsNullOrEmpty(MachineName) Then
                        PrepareEnumerationTables(MachineName)
                        Dim lstSecPrincipalList As New List(Of String)
                        ' VB's IIf evaluates both arguments, so both the Access file name lookup
                        ' and the SQL database name lookup run here. The backend setting only
                        ' decides which of the two results is passed.
                        BuildAceTypeFilter(strDCQuery, SummaryGrid, MachineName, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Enumerator"), Gobj_Manager_DataHandler.SingleSQLDbName("Enumerator"))), IsUser, IsLocalGroup, isGlobalGroup)
                    End If
                ElseIf pair = 1 Then
                    Dim ProfileName As String = String.Empty
                    dctSelectedItems.TryGetValue(pair, ProfileName)

                    ' The placeholder entry of the profile combo box is skipped, which leaves
                    ' lstComputers empty for the second pass.
                    If ProfileName <> "--Select a Profile--" Then
                        GetComputerListView(ProfileName, lstComputers)
                        Dim lstGlobalList As New List(Of String)
                        FindServersWithoutStatus(lstComputers, "Reports-Enumeration-UserGroups", CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Enumerator"), Gobj_Manager_DataHandler.SingleSQLDbName("Enumerator"))), lstGlobalList, Gobj_Manager_DataHandler.GetTableResName("Enumerator"))
                        ' PrepareEnumeratorDatabase runs only for computers that
                        ' FindServersWithoutStatus returned into lstGlobalList, so an empty result
                        ' skips the preparation step.
                        If lstGlobalList.Count > 0 Then
                            PrepareEnumeratorDatabase(lstGlobalList)
                        End If

                    End If
                End If
                ' The second pass runs whether or not the guard in the first pass held. For key 0,
                ' BuildAceTypeFilter therefore runs here even when MachineName is empty.
                If pair = 0 Then
                    BuildAceTypeFilter(strDCQuery, SummaryGrid, MachineName, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Enumerator"), Gobj_Manager_DataHandler.SingleSQLDbName("Enumerator"))), IsUser, IsLocalGroup, isGlobalGroup)
                ElseIf pair = 1 Then
                    BuildAccountTypeFilter(SummaryGrid, lstComputers, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Enumerator"), Gobj_Manager_DataHandler.SingleSQLDbName("Enumerator"))), IsUser, IsLocalGroup, isGlobalGroup)
                End If
            Next pair
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "EnumerateSecurityPrincipals")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the resource and tab names on the shared data handler, then makes sure the "Enumerator"
    ''' database or its SQL tables exist for the backend in use. The Enumerator object and the
    ''' strFileStores array are filled in but released in Finally without being passed on.
    ''' </summary>
    Private Sub PrepareEnumerationTables(MachineName As String)
        Dim Index As Short = 0
        Dim objScript As NTFSChangeAuditorAnalyser.Enumerator
        Dim strFileStores() As String

        Dim strGroups As String

        Try
            Gobj_Manager_DataHandler.GStr_Resource = "Manager Power Search"
            Gobj_Manager_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"


            objScript = New NTFSChangeAuditorAnalyser.Enumerator

            objScript.GObj_DataHandler = Gobj_Manager_DataHandler

            Index = 0

            ' ReDim with an upper bound of Index + 1 = 1 gives a two-element array, and only
            ' element 0 receives the machine name.
            ReDim strFileStores(Index + 1)

            strGroups = MachineName
            If InStr(strGroups, "\") Then
                strGroups = Mid(strGroups, InStr(strGroups, "\") + 1)
            End If
            strFileStores(Index) = strGroups

            ' Neither check runs when the backend is neither Access nor SQL Server.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Gobj_Manager_DataHandler.CheckDb("Enumerator")

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Gobj_Manager_DataHandler.CheckSQLDBTables("Enumerator")

            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectAllPrincipalAccounts")
        Finally

            objScript = Nothing
            strFileStores = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Returns at most one entry: key 0 with the first child text under the tree node keyed "dc"
    ''' when the domain option is chosen, or key 1 with the profile text when a real profile is
    ''' selected. With neither option chosen, or the placeholder selected, the result is empty. An
    ''' exception is logged, and the dictionary is returned as built so far.
    ''' </summary>
    Public Function GetInputsFromUserListServerSelection(ByRef objfrmUserSel As frmUserListServerSelection) As Dictionary(Of Integer, String)
        Dim dctItemsListWithType As New Dictionary(Of Integer, String)

        Try
            If objfrmUserSel.DomainsRadioButton.Checked = True Then
                Dim str As String = String.Empty
                str = objfrmUserSel.tvwSelected.Nodes.Item("dc").FirstNode.Text
                dctItemsListWithType.Add(0, str)
            ElseIf objfrmUserSel.ProfileRadioButton.Checked = True Then
                If Not objfrmUserSel.ProfileComboBox.SelectedItem.ToString = "--Select a Profile--" Then
                    dctItemsListWithType.Add(1, objfrmUserSel.ProfileComboBox.Text)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "GetInputsFromUserListServerSelection")
        End Try
        Return dctItemsListWithType
    End Function


    ''' <summary>
    ''' An empty or whitespace-only entry never reaches IsValidAccountName, so bIsValidItem stays
    ''' False and the format message is shown.
    ''' </summary>
    Private Sub OnAddAccountClick2(sender As Object, e As EventArgs)
        Dim bIsValidItem As Boolean
        Dim strValue As String = String.Empty
        Dim strAccount As String
        strAccount = Trim(AccountSearchTextBox.Text)
        If Not String.IsNullOrEmpty(strAccount) Then
            bIsValidItem = IsValidAccountName(strAccount)
        End If


        If bIsValidItem = True Then
            'checks item is already in the list
            If ListItemPresentBR(SummaryGrid, strAccount) = False Then
                SummaryGrid.Rows.Add(LCase(strAccount))
                AccountSearchTextBox.Text = String.Empty
            Else
                MessageBox.Show(Quotes(strAccount) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' Clears the automatic selection of the first row so that no account appears chosen after
        ' an add.
        If SummaryGrid.Rows.Count > 0 Then
            SummaryGrid.Rows(0).Selected = False
        End If

        If AccountSearchTextBox.Enabled = True Then
            AccountSearchTextBox.Focus()
        End If

        EnableCancelIfRows()

        ' Cancel tracks whether the grid holds any rows after each add, whether the add succeeded
        ' or not.
        cmdCancel.Enabled = SummaryGrid.Rows.Count > 0
    End Sub
    Private Sub ShowAccountHelpTip(sender As Object, e As EventArgs)
        ShowBalloonTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", AccountSearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)

    End Sub
    Private Sub OnAccountKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.KeyValue = Keys.Enter Then

        End If

    End Sub

    Private Sub OnCreateProfileClick(sender As Object, e As EventArgs)
        CreateAccountProfile(DomainComboBox)
    End Sub

    Private Sub OnEditProfileClick(sender As Object, e As EventArgs)
        Dim strUserProfile As String = String.Empty
        Dim arrList As String = String.Empty
        Try
            ' Acts only on an existing selected entry whose item data is not -1. Entries marked -1
            ' are ignored.
            If DomainComboBox.Items.Count > 0 AndAlso DomainComboBox.SelectedIndex >= 0 AndAlso Support.GetItemData(DomainComboBox, DomainComboBox.SelectedIndex) <> -1 Then
                strUserProfile = Support.GetItemString(DomainComboBox, DomainComboBox.SelectedIndex)
                EditAccountProfile(strUserProfile)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdEditUserProf_Click")
        End Try
    End Sub

    Private Sub OnAddAllClick(sender As Object, e As EventArgs)
        Try
            ' The "AddItems" work is started through the status updater with this form as owner.
            ' The button state is refreshed from the row count once that call returns.
            objStatusUpdater.StartProcess(Me, "AddItems", Nothing)

            EnableCancelIfRows()

            cmdCancel.Enabled = SummaryGrid.Rows.Count > 0

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdAddAll_Click")
        End Try
    End Sub

    Private Sub OnSavedProfileChanged2(sender As Object, e As EventArgs) Handles DomainComboBox.SelectedIndexChanged
        Dim dctSavedUserProfiiles As New Dictionary(Of String, List(Of String))
        Try
            If DomainComboBox.Items.Count > 0 Then
                ' Skips the placeholder and an empty text. EnableCancelIfRows still runs in both
                ' cases, so the button state stays in step with the grid.
                If (Not (DomainComboBox.Text.ToString = "--Select a Profile--")) And (Not (DomainComboBox.Text.ToString = "")) Then
                    GetSavedUserAccounts(DomainComboBox.Text, dctSavedUserProfiiles)
                    AddAccountsFromProfile(SummaryGrid, dctSavedUserProfiiles)
                End If
            End If
            EnableCancelIfRows()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cboSavedUserProfiiles")
        End Try
    End Sub



    ''' <summary>
    ''' Returns the captions of the checked ACE-type boxes in a fixed order, with "&amp;" removed,
    ''' so a caption like "&amp;Allow" becomes "Allow". InitializeSelectedAceType works the other
    ''' way, matching stored strings back to boxes. The round trip holds only if each box's caption
    ''' equals the string matched to it there.
    ''' </summary>
    Public Function GetSelectedAceType() As List(Of String)
        Dim arrList As New List(Of String)
        Try
            If IncludeInheritedCheckBox.Checked Then arrList.Add(IncludeInheritedCheckBox.Text.Replace("&", ""))
            If ReadOnlyCheckBox.Checked Then arrList.Add(ReadOnlyCheckBox.Text.Replace("&", ""))
            If IncludeSystemCheckBox.Checked Then arrList.Add(IncludeSystemCheckBox.Text.Replace("&", ""))
            If DenyPermissionsCheckBox.Checked Then arrList.Add(DenyPermissionsCheckBox.Text.Replace("&", ""))
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "GetSelectedAceType")
        End Try

        Return arrList
    End Function


    ''' <summary>
    ''' Returns True if any node in the tree is checked. Entries from earlier calls stay in both
    ''' lists, because nothing here clears them.
    ''' </summary>
    Private Function CollectCheckedPermissions(ByRef trvPermissions As TreeView) As Boolean
        Dim blnCheck As Boolean = False
        For Each tn As TreeNode In trvPermissions.Nodes
            If tn.Checked Then
                blnCheck = True
                Dim strPermissions As String = tn.Text
                ' Texts are sorted by first letter, ignoring case: "b…" goes to BasicPermissions
                ' and "a…" to AdvancedPermissions. Any other checked text only affects the
                ' returned flag.
                If strPermissions.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then

                    If Not BasicPermissions.Contains(strPermissions) Then
                        BasicPermissions.Add(strPermissions)
                    End If

                ElseIf strPermissions.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then

                    If Not AdvancedPermissions.Contains(strPermissions) Then
                        AdvancedPermissions.Add(strPermissions)
                    End If
                End If

            End If
            ' The top-level node is passed on even when unchecked, so checked descendants are
            ' still found. A checked top-level node is seen again inside the call, and the
            ' Contains checks keep it from being added twice.
            CollectCheckedNodePermissions(tn, blnCheck)
        Next
        Return blnCheck

    End Function

    ''' <summary>
    ''' blncheck is shared by reference across the whole recursion and tells the caller whether
    ''' any node is checked. The children of a checked node are added with it; those of an
    ''' unchecked node only when ticked.
    ''' </summary>
    Private Sub CollectCheckedNodePermissions(ByVal srcNode As TreeNode, ByRef blncheck As Boolean)

        If srcNode.Checked Then
            blncheck = True
            Dim strPermissions As String = srcNode.Text
            If strPermissions.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then

                If Not BasicPermissions.Contains(strPermissions) Then
                    BasicPermissions.Add(strPermissions)
                End If

            ElseIf strPermissions.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then

                If Not AdvancedPermissions.Contains(strPermissions) Then
                    AdvancedPermissions.Add(strPermissions)
                End If
            End If
        End If

        ' Each child is searched first, and only then added because its parent is checked. The
        ' parent rule reaches direct children only: the grandchildren under an unchecked child are
        ' added only if they are checked themselves.
        For Each trn As TreeNode In srcNode.Nodes
            CollectCheckedNodePermissions(trn, blncheck)

            If srcNode.Checked Then
                Dim strPermissions As String = trn.Text
                If strPermissions.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then

                    ' Continue For only skips the add, because the child's subtree was already
                    ' searched above.
                    If BasicPermissions.Contains(strPermissions) Then Continue For

                    BasicPermissions.Add(strPermissions)

                ElseIf strPermissions.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then

                    If AdvancedPermissions.Contains(strPermissions) Then Continue For

                    AdvancedPermissions.Add(strPermissions)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Fills the grid with the accounts stored for a task, from tblAccountsList on Access or
    ''' ManagerPowerSearchtblAccountsList on SQL Server, using strAppPath as the connection target.
    ''' There is no exception handler here, so failures reach the caller.
    ''' </summary>
    Private Sub LoadAccountsIntoGrid(ByRef GrdReportGrid As DataGridView, ByRef strTaskName As String, ByRef strAppPath As String)

        Dim intCount As Integer
        Dim cnADOXConnection As Object = Nothing
        Dim rsRecordset As Object = Nothing
        Dim blnSuccess As Boolean = False
        Dim blnRecResult As Boolean = False

        blnSuccess = False

        ' Late binding through CreateObject means the ADODB members are resolved at run time. If
        ' the backend is neither Access nor SQL Server, blnSuccess stays False and the grid is
        ' left unchanged.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            'Code to dynamically create the object of type Object and Set it to ADODB.Connection
            cnADOXConnection = CreateObject("ADODB.Connection")

            'open connection 
            blnSuccess = NtfsSecurityReports.ReportHelpers.OpenConnection(cnADOXConnection, strAppPath)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            'open connection 
            blnSuccess = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(cnADOXConnection, strAppPath)

        End If

        'if connection is success then open recordset and fill the grid
        'from tblAccountsList table
        If blnSuccess = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                'Code to dynamically create the object of type Object and Set it to ADODB.Recordset
                rsRecordset = CreateObject("ADODB.Recordset")

                blnRecResult = NtfsSecurityReports.ReportHelpers.OpenRecordSet(rsRecordset, "Select * from [tblAccountsList] where [TaskName] = " & Quotes(strTaskName), cnADOXConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                'open recordset
                blnRecResult = OpenRecordsetEx(cnADOXConnection, rsRecordset, "Select * from [ManagerPowerSearchtblAccountsList] where [TaskName] = " & Quotes(strTaskName))

            End If

            'if recordset is opened 
            If blnRecResult = True Then

                ' A forward-only, read-only pass adds one row for each record, so an empty result
                ' adds no rows.
                Do While Not rsRecordset.EOF

                    'add row
                    intCount = GrdReportGrid.Rows.Add

                    'set data to grid


                    GrdReportGrid.Rows(intCount).Cells(0).Value = rsRecordset("Account Name").Value

                    ' The third column shows "Remove" in blue underlined Arial 8 so it reads as a
                    ' link. The second column is left unset.
                    GrdReportGrid.Rows(intCount).Cells(2).Value = "Remove"
                    GrdReportGrid.Rows(intCount).Cells(2).Style.ForeColor = Color.Blue
                    GrdReportGrid.Rows(intCount).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)

                    rsRecordset.MoveNext()
                Loop

                'close recordset
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ' The recordset is closed only when it was opened. The connection below is
                    ' closed whenever it opened, even if the query failed.
                    NtfsSecurityReports.ReportHelpers.CloseRecordset(rsRecordset, True)

                Else

                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rsRecordset)

                End If

            End If

            'close connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                NtfsSecurityReports.ReportHelpers.CloseConnection(cnADOXConnection)

            Else

                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(cnADOXConnection)

            End If

        End If
    End Sub


    ''' <summary>
    ''' Ticks the check boxes for the ACE types stored with the report. Boxes are only ever set,
    ''' never cleared, so earlier ticks stay in place, and any string not listed here is ignored.
    ''' </summary>
    Public Sub InitializeSelectedAceType(ByVal ReportName As String)
        Dim arrDataSource As New List(Of String)
        Try
            GetManagerSelectedAceList(ReportName, arrDataSource)
            For Each strAceType As String In arrDataSource
                If strAceType = "Allow" Then
                    IncludeInheritedCheckBox.Checked = True
                ElseIf strAceType = "Deny" Then
                    IncludeSystemCheckBox.Checked = True
                ElseIf strAceType = "Allow(Inherited)" Then
                    ReadOnlyCheckBox.Checked = True
                ElseIf strAceType = "Deny(Inherited)" Then
                    DenyPermissionsCheckBox.Checked = True
                End If
            Next strAceType
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "InitializeSelectedAceType")
        End Try


    End Sub


    ''' <summary>
    ''' Restores stored permissions. Common and basic names are looked up in FolderTreeView under
    ''' tag prefixes "F1" and "b", and advanced names in PermissionsTreeView under "a". The tag
    ''' prefix tells apart nodes that share the same text.
    ''' </summary>
    Public Sub InitializePermissionSelection(ByVal ReportName As String)
        Dim arrDataSourceBasic As New List(Of String)
        Dim arrDataSourceAdv As New List(Of String)
        Dim arrDataSourceCmn As New List(Of String)

        Try

            GetManagerSelectedCommonPermissions(ReportName, arrDataSourceCmn)

            GetManagerSelectedBasicPermissions(ReportName, arrDataSourceBasic)

            GetManagerSelectedAdvancedPermissions(ReportName, arrDataSourceAdv)

            For Each common As String In arrDataSourceCmn
                SelectPermissions(FolderTreeView, common, "F1")
            Next common

            For Each basic As String In arrDataSourceBasic
                SelectPermissions(FolderTreeView, basic, "b")
            Next basic

            For Each adv As String In arrDataSourceAdv
                SelectPermissions(PermissionsTreeView, adv, "a")
            Next adv

            ' If both lists are non-empty, ScopeAllRadioButton is set last.
            If arrDataSourceBasic.Count > 0 Then
                ScopeFolderRadioButton.Checked = True

            End If

            If arrDataSourceAdv.Count > 0 Then
                ScopeAllRadioButton.Checked = True

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "InitializePermissionSelection")
        End Try
    End Sub


    ''' <summary>
    ''' The text is compared ignoring case, but the tag prefix test is case-sensitive. The first
    ''' top-level match with the right tag is checked and ends the search.
    ''' </summary>
    Public Sub SelectPermissions(ByRef trvItems As TreeView, ByVal ItemToSelect As String, ByVal itemTag As String)
        Dim Node As TreeNode
        Dim strTag As String
        Try
            For Each Node In trvItems.Nodes
                If String.Equals(Node.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                    strTag = CStr(Node.Tag)
                    ' A top-level text match with another tag prefix stops the whole search, so
                    ' later nodes and this node's subtree are never examined.
                    If Not strTag.StartsWith(itemTag) Then
                        Exit For

                    End If

                    Node.Checked = True

                    Exit Sub
                End If
                ' Without a top-level match, the node's subtree is searched, and the loop then
                ' goes on to the next top-level node even if a match was checked below.
                SelectSubNodePermissions(Node, ItemToSelect, itemTag)
            Next Node
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SelectPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Searches one subtree. A node that already matches, is already checked and has the right tag
    ''' ends the descent at once.
    ''' </summary>
    Public Sub SelectSubNodePermissions(ByRef SubNode As TreeNode, ByVal ItemToSelect As String, ByVal ItemTag As String)
        Try
            Dim Node As TreeNode
            Dim strTag As String
            If SubNode.Checked Then
                If String.Equals(SubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                    strTag = CStr(SubNode.Tag)
                    If strTag.StartsWith(ItemTag) Then
                        SubNode.Checked = True
                        Exit Sub
                    End If

                End If
            End If
            If SubNode.Nodes.Count > 0 Then
                For Each Node In SubNode.Nodes
                    ' Matching is done on the children, so the given node is tested only by the
                    ' checked-node block above.
                    If String.Equals(Node.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                        strTag = CStr(Node.Tag)
                        If strTag.StartsWith(ItemTag) Then
                            Node.Checked = True
                            ' Exit For stops at the first matching child with the right tag: its
                            ' own subtree is not searched, and neither are the siblings after it.
                            ' A text match with a different tag does not stop the search here,
                            ' unlike the top level.
                            Exit For
                        End If
                    End If
                    SelectSubNodePermissions(Node, ItemToSelect, ItemTag)
                Next Node
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SelectSubNodePermissions")
        End Try

    End Sub
End Class
End Namespace
