' Reads a folder's NTFS access rules into three parallel list views and merges duplicate rows for
' built-in accounts. It also wires the wizard's text boxes, tooltips and option buttons, and
' dispatches the status updater's background processes by name. DisplayDirectoryPermissions
' fetches the rules and passes each one through AddAccountsToListView, which uses GetRights to
' normalise the raw rights mask; it then calls ShowPermissions to merge paired rows. The form
' fields _accessRights and _rightsText carry each rule's rights from GetRights to the row-building
' code, so they are reset for every rule. FilterSID applies a similar pairwise merge to the SID
' and flag lists.
Imports System.DirectoryServices
Imports Pelvera.NTFSSuite.DomainScanner
Imports System.IO
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.NTFSManager.Collector.NTFSAccessControlList
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Pelvera.ReportServices
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.UI
Imports Pelvera.NTFSManager.Collector
Imports System.Windows.Input
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

#Region "Member Variables"

#End Region

#Region "Supporting Functions"
#Region "ShowPermissions (Sub) - Processes the permissions displayed on the listview and filters duplicate access rights of built-in accounts"
    ''' <summary>
    ''' Counts the inherited Allow rows in FoldersListView for four built-in accounts, each with one
    ''' specific right. When an account has exactly two such rows, both are replaced with a single
    ''' row covering this folder, subfolders and files. Columns are read as AddAccountsToListView
    ''' lays them out: 1 is Allow/Deny, 2 the rights text, 3 the inherited flag and 4 the
    ''' inheritance description. Example: two inherited Allow FullControl rows for
    ''' BUILTIN\Administrators give administratorcount 2, so both are removed and one is appended.
    ''' </summary>
    Private Sub ShowPermissions()
        Dim administratorcount As Integer = 0
        Dim Usercount As Integer = 0
        Dim authenticatedusercount As Integer = 0
        Dim systemcount As Integer = 0
        Try
            ' total is lowered with each removal below, so the filter loops never index past the
            ' shrinking list.
            Dim total As Integer = FoldersListView.Items.Count
            For _checkedItemIndex = 0 To total - 1
                If String.Equals(FoldersListView.Items.Item(_checkedItemIndex).Text, "BUILTIN\Administrators", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(2).Text, "FullControl", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                    administratorcount = administratorcount + 1
                End If
                If String.Equals(FoldersListView.Items.Item(_checkedItemIndex).Text, "NT AUTHORITY\SYSTEM", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(2).Text, "FullControl", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                    systemcount = systemcount + 1
                End If
                ' "ReadAndExecute" can match only because AddAccountsToListView strips ",
                ' Synchronize" from the rights text, e.g. "ReadAndExecute, Synchronize" becomes
                ' "ReadAndExecute"; the Modify check below depends on this in the same way.
                If String.Equals(FoldersListView.Items.Item(_checkedItemIndex).Text, "BUILTIN\Users", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(2).Text, "ReadAndExecute", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                    Usercount = Usercount + 1
                End If
                If String.Equals(FoldersListView.Items.Item(_checkedItemIndex).Text, "NT AUTHORITY\Authenticated Users", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(2).Text, "Modify", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                    authenticatedusercount = authenticatedusercount + 1
                End If
            Next
            ' Only a count of exactly two triggers the merge; a count of 1 or 3 leaves the rows as
            ' they are.
            If administratorcount = 2 Then
AdministratorFilter:
                ' Removing an item shifts the later indexes down, so after each removal the GoTo
                ' restarts the scan at index 0 with the reduced total, until no matching row is
                ' left.
                For _checkedItemIndex = 0 To total - 1
                    If String.Equals(FoldersListView.Items.Item(_checkedItemIndex).Text, "BUILTIN\Administrators", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(2).Text, "FullControl", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                        FoldersListView.Items.Item(_checkedItemIndex).Remove()
                        total = total - 1
                        GoTo AdministratorFilter
                    End If
                Next

                ' The merged row is appended at the end of the list rather than where the removed
                ' rows were, and it reports inherited "True" with full-depth inheritance.
                Dim itemP = FoldersListView.Items.Add("BUILTIN\Administrators")
                itemP.SubItems.Add("Allow")
                itemP.SubItems.Add("FullControl")
                itemP.SubItems.Add("True")
                itemP.SubItems.Add("This folder, subfolders and files")

            End If

            ' Same remove-and-append merge as for Administrators, applied to SYSTEM rows with
            ' FullControl.
            If systemcount = 2 Then
SystemFilter:
                For _checkedItemIndex = 0 To total - 1
                    If String.Equals(FoldersListView.Items.Item(_checkedItemIndex).Text, "NT AUTHORITY\SYSTEM", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(2).Text, "FullControl", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                        FoldersListView.Items.Item(_checkedItemIndex).Remove()
                        total = total - 1
                        GoTo SystemFilter
                    End If
                Next
                Dim itemP1 = FoldersListView.Items.Add("NT AUTHORITY\SYSTEM")
                itemP1.SubItems.Add("Allow")
                itemP1.SubItems.Add("FullControl")
                itemP1.SubItems.Add("True")
                itemP1.SubItems.Add("This folder, subfolders and files")

            End If

            ' Same merge, applied to Authenticated Users rows whose rights text is Modify.
            If authenticatedusercount = 2 Then
AuthenticatedUserFilter:
                For _checkedItemIndex = 0 To total - 1
                    If String.Equals(FoldersListView.Items.Item(_checkedItemIndex).Text, "NT AUTHORITY\Authenticated Users", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(2).Text, "Modify", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                        FoldersListView.Items.Item(_checkedItemIndex).Remove()
                        total = total - 1
                        GoTo AuthenticatedUserFilter
                    End If
                Next

                Dim itemP2 = FoldersListView.Items.Add("NT AUTHORITY\Authenticated Users")
                itemP2.SubItems.Add("Allow")
                itemP2.SubItems.Add("Modify")
                itemP2.SubItems.Add("True")
                itemP2.SubItems.Add("This folder, subfolders and files")


            End If

            ' Same merge, applied to Users rows whose rights text is ReadAndExecute.
            If Usercount = 2 Then
UserFilter:
                For _checkedItemIndex = 0 To total - 1
                    If String.Equals(FoldersListView.Items.Item(_checkedItemIndex).Text, "BUILTIN\Users", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(2).Text, "ReadAndExecute", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(3).Text, "True", StringComparison.InvariantCultureIgnoreCase) And String.Equals(FoldersListView.Items.Item(_checkedItemIndex).SubItems.Item(1).Text, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                        FoldersListView.Items.Item(_checkedItemIndex).Remove()
                        total = total - 1
                        GoTo UserFilter
                    End If
                Next
                Dim itemP4 = FoldersListView.Items.Add("BUILTIN\Users")
                itemP4.SubItems.Add("Allow")
                itemP4.SubItems.Add("ReadAndExecute")
                itemP4.SubItems.Add("True")
                itemP4.SubItems.Add("This folder, subfolders and files")

            End If


        Catch ex As Exception
            ' Any exception, such as a row with fewer than four sub-items, is logged and ends the
            ' method; merges already done stay in the list.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "ShowPermissions")
        End Try
    End Sub

#End Region
#Region "FilterSID (Sub) - Incase of inheritied permissions, filters the owner from the list"
    ''' <summary>
    ''' Merges adjacent duplicate rows for the well-known SIDs of Administrators, SYSTEM,
    ''' Authenticated Users and Users. It works on the parallel _accountListView2 and _flagsListView
    ''' lists, where row N in each list describes the same rule. A pair merges when the first row
    ''' has inheritance/propagation 0/0 and the next has 3/2 (ContainerInherit Or ObjectInherit,
    ''' InheritOnly). Example: [S-1-5-18 0/0, S-1-5-18 3/2] becomes one S-1-5-18 row with
    ''' inheritance "3". The flags are compared as text because AddAccountsToListView stores them as
    ''' strings.
    ''' </summary>
    Private Sub FilterSID()
        Try
            Dim nonownercount As Integer
            Dim ownercount As Integer
            nonownercount = _accountListView2.Items.Count
            ownercount = _flagsListView.Items.Count

Filterowners:

            ' AndAlso short-circuits, so row RowIndex + 1 is read only when it exists. After a
            ' merge, nonownercount shrinks and the GoTo restarts the scan, because the indexes
            ' have shifted.
            For RowIndex = 0 To nonownercount - 1

                If String.Equals(_accountListView2.Items.Item(RowIndex).Text, "S-1-5-32-544", StringComparison.InvariantCultureIgnoreCase) AndAlso (nonownercount - 1 >= RowIndex + 1) Then
                    If String.Equals(_accountListView2.Items.Item(RowIndex + 1).Text, "S-1-5-32-544", StringComparison.InvariantCultureIgnoreCase) Then
                        If (_flagsListView.Items.Item(RowIndex).Text = "0" And _flagsListView.Items.Item(RowIndex).SubItems.Item(1).Text = "0" And _flagsListView.Items.Item(RowIndex + 1).Text = "3" And _flagsListView.Items.Item(RowIndex + 1).SubItems.Item(1).Text = "2") Then
                            _flagsListView.Items.Item(RowIndex).Text = "3"
                            ' A new sub-item holding "0" is added after the existing ones; the
                            ' propagation value at sub-item index 1 keeps its value.
                            _flagsListView.Items.Item(RowIndex).SubItems.Add("0")
                            ' The second row of the pair is removed from both lists, so the rows
                            ' in the two lists stay aligned by index.
                            _accountListView2.Items.Item(RowIndex + 1).Remove()
                            _flagsListView.Items.Item(RowIndex + 1).Remove()
                            nonownercount = nonownercount - 1
                            GoTo Filterowners
                        End If
                    End If

                End If

            Next

' Same pairwise merge as above, this time for the SYSTEM SID.
Filterowners2:
            For RowIndex = 0 To nonownercount - 1

                If String.Equals(_accountListView2.Items.Item(RowIndex).Text, "S-1-5-18", StringComparison.InvariantCultureIgnoreCase) AndAlso (nonownercount - 1 >= RowIndex + 1) Then
                    If String.Equals(_accountListView2.Items.Item(RowIndex + 1).Text, "S-1-5-18", StringComparison.InvariantCultureIgnoreCase) Then

                        If (_flagsListView.Items.Item(RowIndex).Text = "0" And _flagsListView.Items.Item(RowIndex).SubItems.Item(1).Text = "0" And _flagsListView.Items.Item(RowIndex + 1).Text = "3" And _flagsListView.Items.Item(RowIndex + 1).SubItems.Item(1).Text = "2") Then
                            _flagsListView.Items.Item(RowIndex).Text = "3"
                            _flagsListView.Items.Item(RowIndex).SubItems.Add("0")
                            _accountListView2.Items.Item(RowIndex + 1).Remove()
                            _flagsListView.Items.Item(RowIndex + 1).Remove()
                            nonownercount = nonownercount - 1
                            GoTo Filterowners2
                        End If
                    End If
                End If

            Next

' Same pairwise merge, for the Authenticated Users SID.
Filterowners3:
            For RowIndex = 0 To nonownercount - 1

                If String.Equals(_accountListView2.Items.Item(RowIndex).Text, "S-1-5-11", StringComparison.InvariantCultureIgnoreCase) AndAlso (nonownercount - 1 >= RowIndex + 1) Then
                    If String.Equals(_accountListView2.Items.Item(RowIndex + 1).Text, "S-1-5-11", StringComparison.InvariantCultureIgnoreCase) Then
                        If (_flagsListView.Items.Item(RowIndex).Text = "0" And _flagsListView.Items.Item(RowIndex).SubItems.Item(1).Text = "0" And _flagsListView.Items.Item(RowIndex + 1).Text = "3" And _flagsListView.Items.Item(RowIndex + 1).SubItems.Item(1).Text = "2") Then
                            _flagsListView.Items.Item(RowIndex).Text = "3"
                            _flagsListView.Items.Item(RowIndex).SubItems.Add("0")
                            _accountListView2.Items.Item(RowIndex + 1).Remove()
                            _flagsListView.Items.Item(RowIndex + 1).Remove()
                            nonownercount = nonownercount - 1
                            GoTo Filterowners3
                        End If
                    End If
                End If

            Next

' Same pairwise merge, for the Users SID.
Filterowners4:
            For RowIndex = 0 To nonownercount - 1

                If String.Equals(_accountListView2.Items.Item(RowIndex).Text, "S-1-5-32-545", StringComparison.InvariantCultureIgnoreCase) AndAlso (nonownercount - 1 >= RowIndex + 1) Then
                    If String.Equals(_accountListView2.Items.Item(RowIndex + 1).Text, "S-1-5-32-545", StringComparison.InvariantCultureIgnoreCase) Then
                        If (_flagsListView.Items.Item(RowIndex).Text = "0" And _flagsListView.Items.Item(RowIndex).SubItems.Item(1).Text = "0" And _flagsListView.Items.Item(RowIndex + 1).Text = "3" And _flagsListView.Items.Item(RowIndex + 1).SubItems.Item(1).Text = "2") Then
                            _flagsListView.Items.Item(RowIndex).Text = "3"
                            _flagsListView.Items.Item(RowIndex).SubItems.Add("0")
                            _accountListView2.Items.Item(RowIndex + 1).Remove()
                            _flagsListView.Items.Item(RowIndex + 1).Remove()
                            nonownercount = nonownercount - 1
                            GoTo Filterowners4
                        End If
                    End If
                End If

            Next
        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "FilterSID")

        End Try

    End Sub
#End Region


#Region "DisplayDirectoryPermissions (Sub) - Identifies the folder permissions and display to the listview"
    ''' <summary>
    ''' Reads the directory's ACL, including both explicit and inherited rules (the two True
    ''' arguments), with identities as SecurityIdentifier; AddAccountsToListView's DirectCast relies
    ''' on that identity type. Each rule is passed to AddAccountsToListView, and then
    ''' ShowPermissions merges built-in duplicates over the complete set of rows. An exception, for
    ''' example from a missing path or denied access, is logged, and any rows already added stay.
    ''' </summary>
    Private Sub DisplayDirectoryPermissions(ByVal strdirectory As String)
        Try
            Dim directoryInfo As New DirectoryInfo(strdirectory)
            Dim directorySecurity As DirectorySecurity = directoryInfo.GetAccessControl()
            Dim accessRules As AuthorizationRuleCollection = directorySecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            For Each accessRule As FileSystemAccessRule In accessRules

                AddAccountsToListView(accessRule)


            Next
            ' ShowPermissions runs after the loop, so its counts see every rule of the folder.
            ShowPermissions()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "DisplayDirectoryPermissions")
        End Try
    End Sub
#End Region

#Region "AddAccountsToListView (Sub) - Identifies and loads the folder permissions to the listview"
    ''' <summary>
    ''' Turns one access rule into a row in each of three lists. _flagsListView gets the inheritance
    ''' and propagation flags as numbers, and _accountListView2 gets the SID string. FoldersListView
    ''' gets the resolved account name, Allow/Deny, the rights text, the inherited flag and an
    ''' inheritance description.
    ''' </summary>
    Private Sub AddAccountsToListView(ByVal objAccessRule As FileSystemAccessRule)
        ' Cleared for each rule because GetRights writes into _accessRights and the displayed text
        ' is rebuilt from it below.
        _rightsText = Nothing
        _accessRights = Nothing
        Dim strRights As String = String.Empty
        Try
            Dim sh, sh1 As Short
            ' The flag enums are stored as numbers so that FilterSID can compare them as text;
            ' e.g. ContainerInherit Or ObjectInherit is stored as 3 and InheritOnly as 2.
            sh = CInt(objAccessRule.InheritanceFlags)
            sh1 = CInt(objAccessRule.PropagationFlags)
            Dim item As ListViewItem = _flagsListView.Items.Add(sh)

            item.SubItems.Add(sh1)
            ' The return value is ignored; the normalised rights are read back from _accessRights,
            ' which GetRights sets.
            GetRights(objAccessRule)
            Dim hFileSystemRights1 As String
            hFileSystemRights1 = _accessRights.ToString()
            ' Drops the Synchronize flag from the displayed text, so "Modify, Synchronize" shows
            ' as "Modify" and matches the names that ShowPermissions looks for.
            _rightsText = Replace(hFileSystemRights1, ", Synchronize", "")
            _accountListView2.Items.Add(objAccessRule.IdentityReference.ToString())
            ' The cast holds because DisplayDirectoryPermissions fetches the rules with
            ' SecurityIdentifier as the identity type.
            Dim securityid As SecurityIdentifier = DirectCast(objAccessRule.IdentityReference, SecurityIdentifier)

            ' The computer name taken from the checked item's UNC path is passed to
            ' TranslateAccountSid, which fills strRights with the account name.
            Dim user As String = GetCheckedItem
            Dim computername As String = ""
            mGlob.GetComputerNameFromUncPath(user, computername)
            TranslateAccountSid(securityid, computername, strRights, " ")
            ' An unresolved account keeps its SID in the display text, as "Unknown Account(" plus
            ' the SID plus ")", so different unknown accounts can still be told apart.
            If (strRights = "Unknown Account") Then
                strRights = "Unknown Account(" & securityid.ToString() & ")"
            End If
            Dim itemS As ListViewItem = FoldersListView.Items.Add(strRights)

            itemS.SubItems.Add(objAccessRule.AccessControlType.ToString())

            itemS.SubItems.Add(_rightsText)

            ' IsInherited is a Boolean added as its text, "True" or "False", which ShowPermissions
            ' checks in column 3.
            itemS.SubItems.Add(objAccessRule.IsInherited)
            itemS.SubItems.Add(GetInheritanceDescription(sh, sh1))
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", " AddAccountstolistview")
        End Try
    End Sub
#End Region
#Region "AddFileAccountsToListView (Sub) - Identifies and loads the file permissions to the listview"
    ''' <summary>
    ''' Works like AddAccountsToListView but for a file rule. It adds nothing to _flagsListView and
    ''' no inheritance description column, so the FoldersListView rows it adds have four columns.
    ''' </summary>
    Private Sub AddFileAccountsToListView(ByVal objAccessRule As FileSystemAccessRule)
        _rightsText = String.Empty
        _accessRights = 0
        Dim strRights As String = String.Empty
        Try
            GetRights(objAccessRule)
            Dim hFileSystemRights As String
            hFileSystemRights = _accessRights.ToString()
            _rightsText = Replace(hFileSystemRights, ", Synchronize", "")
            _accountListView2.Items.Add(objAccessRule.IdentityReference.ToString())
            Dim securityid As SecurityIdentifier = DirectCast(objAccessRule.IdentityReference, SecurityIdentifier)
            Dim user As String = GetCheckedItem
            Dim computername As String = ""
            mGlob.GetComputerNameFromUncPath(user, computername)
            TranslateAccountSid(securityid, computername, strRights, " ")
            If (strRights = "Unknown Account") Then
                strRights = "Unknown Account(" & securityid.ToString() & ")"
            End If
            Dim itemS As ListViewItem = FoldersListView.Items.Add(strRights)
            itemS.SubItems.Add(objAccessRule.AccessControlType.ToString())
            itemS.SubItems.Add(_rightsText)

            itemS.SubItems.Add(objAccessRule.IsInherited)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddFileAccountstolistview")
        End Try
    End Sub
#End Region
#Region "GetRights (Function) - This function gets the access control rights"
    ''' <summary>
    ''' Normalises a rule's raw FileSystemRights value. Five specific raw values are mapped to named
    ''' rights: two become FullControl, one becomes Modify, and two become explicit flag unions that
    ''' include Synchronize. Any other value passes through unchanged. The result is stored in
    ''' _accessRights, which the callers read, and is also returned.
    ''' </summary>
    Public Function GetRights(ByVal objright As FileSystemAccessRule) As FileSystemRights
        Try


            ' Each branch swaps the raw value for one whose ToString gives readable flag names for
            ' the rights column.
            If objright.FileSystemRights = 268435456 Then
                _accessRights = FileSystemRights.FullControl
            ElseIf objright.FileSystemRights = -536805376 Then
                _accessRights = FileSystemRights.ReadData Or FileSystemRights.WriteData Or FileSystemRights.AppendData Or FileSystemRights.ReadExtendedAttributes Or FileSystemRights.WriteExtendedAttributes Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or FileSystemRights.WriteAttributes Or FileSystemRights.Delete Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize

            ElseIf objright.FileSystemRights = -1610612736 Then

                _accessRights = FileSystemRights.ReadData Or FileSystemRights.ReadExtendedAttributes Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize

            ElseIf objright.FileSystemRights = 270467583 Then
                _accessRights = FileSystemRights.FullControl
            ElseIf objright.FileSystemRights = -535625281 Then
                _accessRights = FileSystemRights.Modify

            Else
                _accessRights = objright.FileSystemRights
            End If

            Return _accessRights
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "GetPermissionRights")
        End Try
    End Function
#End Region
#End Region

#Region "Events"
#Region "OnExplicitOnlyToolTip (Event) - Shows the tool tip for the option - 'Select explicit permissions only' "
    ''' <summary>
    ''' Runs when AddTargetButton is clicked and shows the explicit-only tooltip anchored to
    ''' ReplaceCheckBox.
    ''' </summary>
    Private Sub OnExplicitOnlyToolTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddTargetButton.Click
        ShowToolTip("This option will select only explicit permissions. It will exclude inherited permissions" & vbNewLine & "from the permissions/access control list of source share/folder." & vbNewLine, Me.ReplaceCheckBox, "Select explicit permissions only", System.Windows.Forms.ToolTipIcon.Info)
    End Sub
#End Region


#Region "OnInheritedOnlyToolTip (Event) - Shows the tool tip for the option - 'Select inherited permissions only'"
    ''' <summary>
    ''' Runs when AddButton2 is clicked and shows the inherited-only tooltip anchored to
    ''' InheritCheckBox2.
    ''' </summary>
    Private Sub OnInheritedOnlyToolTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton2.Click
        Me.ShowToolTip("This option will select only inherited permissions. It will exclude explicit permissions" & vbNewLine & "from the permissions/access control list of source share/folder." & vbNewLine, Me.InheritCheckBox2, "Select inherited permissions only", System.Windows.Forms.ToolTipIcon.Info)
    End Sub
#End Region
#Region "OnSourceKeyPress (Event) - If the user enters a value and presses the 'Enter' key, it adds the entered path"
    ''' <summary>
    ''' Handles key presses in TargetPathTextBox. The Enter character (code 13, equal to Keys.Enter)
    ''' calls AddTargetPath as if AddButton had been clicked.
    ''' </summary>
    Private Sub OnSourceKeyPress(ByVal sender As System.Object, ByVal e As KeyPressEventArgs) Handles TargetPathTextBox.KeyPress
        Dim strKeyPress As Short
        strKeyPress = Asc(e.KeyChar)
        If strKeyPress = Keys.Enter Then
            AddTargetPath(AddButton, New System.EventArgs)
        End If
        e.KeyChar = ChrW(AscW(e.KeyChar))

        ' A null character (code 0) is marked handled, so the text box does not insert it.
        If strKeyPress = 0 Then
            e.Handled = True
        End If
    End Sub
#End Region

#Region "OnSourceTextChanged (Event) - Enables / Disables the add button based on the value entered in the text box"
    ''' <summary>
    ''' Trim makes whitespace-only text count as empty, so AddButton stays disabled until a
    ''' non-blank path is typed.
    ''' </summary>
    Private Sub OnSourceTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TargetPathTextBox.TextChanged
        If Len(Trim(TargetPathTextBox.Text)) = 0 Then
            AddButton.Enabled = False
        Else
            AddButton.Enabled = True
        End If
    End Sub
#End Region

#Region "OnTargetKeyPress (Event) - If the user enters a value and presses the 'Enter' key, it adds the entered path"
    ''' <summary>
    ''' Handles key presses in SourcePathTextBox. Enter calls AddSourcePath with BrowseButton as the
    ''' sender, and a null character is swallowed.
    ''' </summary>
    Private Sub OnTargetKeyPress(ByVal sender As System.Object, ByVal e As KeyPressEventArgs) Handles SourcePathTextBox.KeyPress
        Dim strKeyPress As Short
        strKeyPress = Asc(e.KeyChar)
        If strKeyPress = Keys.Enter Then
            AddSourcePath(BrowseButton, New System.EventArgs)
        End If
        e.KeyChar = ChrW(AscW(e.KeyChar))
        If strKeyPress = 0 Then
            e.Handled = True
        End If
    End Sub

#End Region

#Region "OnTargetTextChanged (Event) - Enables / Disables the add button based on the value entered in the text box"
    ''' <summary>
    ''' Keeps BrowseButton's enabled state in step with whether SourcePathTextBox holds any
    ''' non-blank text.
    ''' </summary>
    Private Sub OnTargetTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourcePathTextBox.TextChanged
        If Len(Trim(SourcePathTextBox.Text)) = 0 Then
            BrowseButton.Enabled = False
        Else
            BrowseButton.Enabled = True
        End If
    End Sub
#End Region

#Region "OnInheritanceCheckedChanged (Event) - If the user checks the option 'Assignment Rule', disables the other options"
    ''' <summary>
    ''' Checking TargetRadioButton enables CloseButton, clears and locks InheritCheckBox, and
    ''' unchecks CopyAllRadioButton. Unchecking it re-enables InheritCheckBox and disables
    ''' CloseButton; InheritCheckBox's earlier checked state is not restored.
    ''' </summary>
    Private Sub OnInheritanceCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TargetRadioButton.CheckedChanged
        If TargetRadioButton.Checked = True Then
            CloseButton.Enabled = True
            InheritCheckBox.Checked = False
            InheritCheckBox.Enabled = False
            CopyAllRadioButton.Checked = False


        ElseIf TargetRadioButton.Checked = False Then
            InheritCheckBox.Enabled = True
            CloseButton.Enabled = False

        End If

    End Sub

#End Region

#Region "OnAssignmentRuleToolTip (Event) - Shows the tool tip for the option - 'Assignment Rule'"
    ''' <summary>
    ''' Runs when RemoveTargetButton is clicked and shows the Assignment Rule tooltip anchored to
    ''' TargetRadioButton. Chr(013) + Chr(010) is a carriage return and line feed that split the
    ''' text into two lines.
    ''' </summary>
    Private Sub OnAssignmentRuleToolTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveTargetButton.Click
        Me.ShowRuleToolTip("This option will copy permissions on subfolders and files that do not have inheritance set (non-inherited folders and files) with respect to the above options." + Chr(013) + Chr(010) + "Note: If this option is checked, the subfolders and files must have the applicable rights for the owner or the currently logged on user to perform this operation.", Me.TargetRadioButton, "Assignment Rule", System.Windows.Forms.ToolTipIcon.Info)
    End Sub
#End Region


#End Region


#Region "Process Status Updater - Runs the requested process"
#Region "OnProcessStarted - Loads the data based on the started process"
    ''' <summary>
    ''' Runs when objStatusUpdater raises ProcessStart. It switches the progress display to marquee,
    ''' then dispatches on the process name string; a name not listed here only sets the marquee.
    ''' AddTargetProfileShares and AddProfileShares both fill TargetGrid, and AddSourceProfileShares
    ''' fills SourceGrid, all from _profileShares.
    ''' </summary>
    Private Sub OnProcessStarted(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.MarqueeStyle = True
        Select Case e.ProcessName

            Case "AddSourceProfileShares"

                AddSharesFromProfile(Me.SourceGrid, _profileShares)
            Case "AddTargetProfileShares"

                Me.AddSharesFromProfile(Me.TargetGrid, _profileShares)
            Case "AddProfileShares"

                Me.AddSharesFromProfile(Me.TargetGrid, _profileShares)
            Case "CollectSelectedShares"
                ' CollectedShares is created on first use so that its Count can be read below. The
                ' third argument is True only while no shares have been collected yet.
                If IsNothing(CollectedShares) Then
                    CollectedShares = New Collection
                End If
                objStatusUpdater.OnProcessStatusUpdate("Loading shares....")

                CollectSelectedShares(Me._folderTreeView, False, IIf(CollectedShares.Count = 0, True, False), False)
            ' Differs from the previous case only in passing True as the last argument to
            ' CollectSelectedShares.
            Case "CollectTargetSelectedShares"
                If IsNothing(CollectedShares) Then
                    CollectedShares = New Collection
                End If
                objStatusUpdater.OnProcessStatusUpdate("Loading shares....")

                CollectSelectedShares(Me._folderTreeView, False, IIf(CollectedShares.Count = 0, True, False), True)
        End Select
    End Sub
#End Region
#End Region

End Class
End Namespace
