' Handles the account and rights side of the permission-editing form: picking a user or group,
' toggling allow and deny marks, and turning the marked rights into a FileSystemRights mask. It
' also adds and removes custom folders and starts a text-file import. Clicking or arrowing through
' UsersGrid or GroupsGrid reads a row index into shareEnum.Shares and stores it in
' _listItemCounter, with the account name and SID in selectedaccountname and selectedaccountSid.
' It then redraws the rights grid for that account. The rights collectors fill the shared
' AllowPermissionList first, and only then ask ApplySelectedPermissonstoAccessList for each
' entry's bits, because that method reads the same list to skip rights a broader entry already
' covers.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Arrow-key navigation in the groups grid. Each account handler in this file records whether
    ''' the backend was SQL Server, switches ADConnectionManager to MS Access while it works, and
    ''' switches back both at the end of the Try and in Finally, so a failure inside still restores
    ''' the setting. This handler leaves selectedaccountSid unchanged, unlike the click handler.
    ''' </summary>
    Private Sub HandleAdvancedAccountKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GroupsGrid.KeyDown
        Dim boolChangeNecessary As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                boolChangeNecessary = True
            End If
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            ' Up or Down is only handled when the grid has rows; the users grid's highlight is
            ' cleared so only one account list shows a selection.
            If (e.KeyCode = Keys.Down Or e.KeyCode = Keys.Up) And GroupsGrid.RowCount > 0 Then
                UsersGrid.CurrentCell.Selected = False
                ' Up on the first row or Down on the last would leave the grid, so nothing is
                ' reloaded in those cases.
                If Not (GroupsGrid.CurrentCell.RowIndex = 0 And e.KeyCode = Keys.Up Or GroupsGrid.CurrentCell.RowIndex = GroupsGrid.Rows.Count - 1 And e.KeyCode = Keys.Down) Then
                    Dim intRow As Integer
                    ' The target row is the current row plus or minus one; for example, with the
                    ' current cell on row 2, Down loads row 3 and Up loads row 1.
                    If e.KeyCode = Keys.Down Then
                        intRow = GroupsGrid.CurrentCell.RowIndex + 1
                    Else
                        intRow = GroupsGrid.CurrentCell.RowIndex - 1
                    End If
                    Dim strAccountName As String = String.Empty

                    IsBasicAccountSelected = False
                    OptionsPanel.Enabled = True
                    ' Column 3 of a group row holds the row's index into shareEnum.Shares, and
                    ' column 0 holds the display name.
                    Dim currentcell As DataGridViewCell = GroupsGrid.Rows(intRow).Cells(3)
                    _listItemCounter = currentcell.Value

                    strAccountName = GroupsGrid.Rows(intRow).Cells(0).Value.ToString

                    Me.selectedaccountname = strAccountName

                    ' lstindex is reset to hold only this account's index, and SelectedAccount is
                    ' emptied, before the advanced grid is rebuilt and filled for the new account.
                    lstindex.Clear()
                    lstindex.Add(_listItemCounter)
                    SelectedAccount.Clear()
                    InitializeAdvancedPermissionGrid()
                    ShowShareSecurity(strAccountName, _listItemCounter)
                    DomainsGrid.CurrentCell.Selected = False
                End If
            End If
            If boolChangeNecessary Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdAdvancedAccounts_KeyDown")
        Finally
            If boolChangeNecessary Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End Try
    End Sub

    ''' <summary>
    ''' Mouse selection of a group. It loads the same data as the key handler, also sets
    ''' selectedaccountSid from shareEnum, and enables the rights controls and both action buttons.
    ''' Header clicks (RowIndex -1) are ignored.
    ''' </summary>
    Private Sub HandleAdvancedAccountClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GroupsGrid.CellClick
        Dim boolChangeNecessary As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                boolChangeNecessary = True
            End If
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            If e.RowIndex >= 0 Then
                UsersGrid.CurrentCell.Selected = False
                OptionsPanel.Enabled = True
                Dim strAccountName As String = String.Empty
                IsBasicAccountSelected = False
                If e.RowIndex >= 0 Then
                    Dim currentcell As DataGridViewCell = GroupsGrid.Rows(e.RowIndex).Cells(3)
                    _listItemCounter = currentcell.Value
                    strAccountName = GroupsGrid.Rows(e.RowIndex).Cells(0).Value.ToString
                    Me.selectedaccountname = strAccountName
                    ' The SID comes from the shareEnum entry at the stored index, not from the
                    ' grid, so the grid's index column must stay in step with shareEnum.Shares.
                    Me.selectedaccountSid = shareEnum.Shares(_listItemCounter).Sidvalue
                    lstindex.Clear()
                    lstindex.Add(_listItemCounter)
                    SelectedAccount.Clear()
                    InitializeAdvancedPermissionGrid()
                    ShowShareSecurity(strAccountName, _listItemCounter)
                    GridPanel.Enabled = True
                    cmboxRightsOption.Enabled = True
                    StatusLabel.Enabled = True
                    FirstActionButton.Enabled = True
                    SecondActionButton.Enabled = True
                    DomainsGrid.CurrentCell.Selected = False
                End If
            End If
            If boolChangeNecessary Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdAdvancedAccounts_CellClick")
        Finally
            If boolChangeNecessary Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End Try
    End Sub

    ''' <summary>
    ''' Arrow-key navigation in the users grid. It works like the groups handler, but fills the
    ''' basic rights grid through PopulateBasicRights and SelectAccountShares, and marks
    ''' IsBasicAccountSelected as True.
    ''' </summary>
    Private Sub HandleBasicAccountKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UsersGrid.KeyDown
        Dim boolChangeNecessary As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                boolChangeNecessary = True
            End If
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            If (e.KeyCode = Keys.Down Or e.KeyCode = Keys.Up) And UsersGrid.RowCount > 0 Then
                GroupsGrid.CurrentCell.Selected = False
                If Not (UsersGrid.CurrentCell.RowIndex = 0 And e.KeyCode = Keys.Up Or UsersGrid.CurrentCell.RowIndex = UsersGrid.Rows.Count - 1 And e.KeyCode = Keys.Down) Then
                    Dim intColumn As Integer
                    Dim intRow As Integer
                    If e.KeyCode = Keys.Down Then
                        intRow = UsersGrid.CurrentCell.RowIndex + 1
                    Else
                        intRow = UsersGrid.CurrentCell.RowIndex - 1
                    End If
                    Dim strAccountName As String = String.Empty
                    ' The name is read from whichever column the cursor is in on the target row,
                    ' while column 1 always supplies the shareEnum index.
                    intColumn = UsersGrid.CurrentCell.ColumnIndex
                    Dim accountnameforcel As DataGridViewCell = UsersGrid.Rows(intRow).Cells(intColumn)
                    Dim sidforcel As DataGridViewCell = UsersGrid.Rows(intRow).Cells(1)
                    _listItemCounter = sidforcel.Value
                    Me.selectedaccountname = strAccountName
                    Me.selectedaccountSid = shareEnum.Shares(_listItemCounter).Sidvalue
                    IsBasicAccountSelected = True
                    strAccountName = accountnameforcel.Value
                    Me.selectedaccountname = strAccountName
                    lstindex.Clear()
                    SelectedAccount.Clear()
                    PopulateBasicRights()
                    SelectAccountShares(strAccountName, Me.selectedaccountSid)
                    Me.PermissionsGrid.CurrentCell.Selected = False
                End If
            End If
            If boolChangeNecessary Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdBasicAccounts_KeyDown")
        Finally
            If boolChangeNecessary Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End Try
    End Sub

    ''' <summary>
    ''' The Space key toggles a rights cell in the Allow (1) or Deny (2) icon column. The text state
    ''' for that icon lives two columns to the right (3 or 4) and is "Check", "Uncheck" or
    ''' "Disable".
    ''' </summary>
    Private Sub ToggleRightOnKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PermissionsGrid.KeyDown
        If e.KeyCode = Keys.Space AndAlso Me.PermissionsGrid.CurrentCell IsNot Nothing AndAlso (Me.PermissionsGrid.CurrentCell.ColumnIndex = 1 Or Me.PermissionsGrid.CurrentCell.ColumnIndex = 2) Then
            Dim ss As Integer = Me.PermissionsGrid.CurrentCell.RowIndex
            Dim jj As Integer = Me.PermissionsGrid.CurrentCell.ColumnIndex
            Dim Listview As DataGridViewCell
            Listview = Me.PermissionsGrid.Rows(ss).Cells(jj + 2)
            ' A "Disable" state blocks toggling. Otherwise "Uncheck" becomes "Check" with image 0,
            ' and "Check" becomes "Uncheck" with image 2, so icon and text stay paired.
            If (Not Listview.Value = "Disable") Then
                If Listview.Value = "Uncheck" Then
                    ' Row 5 can be unchecked here but never checked. IsBasicAllowDisabled and
                    ' IsBasicDenyDisabled also read row 5.
                    If Not (ss = 5 And (jj = 1 Or jj = 2)) Then
                        Me.PermissionsGrid.Item(jj, ss).Value = IconImageList.Images(0)
                        Listview.Value = "Check"
                    End If
                ElseIf Listview.Value = "Check" Then
                    Me.PermissionsGrid.Item(jj, ss).Value = IconImageList.Images(2)
                    Listview.Value = "Uncheck"
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Mouse version of the Space toggle, with the same state rules. Column 0 holds the right's
    ''' name and is not toggled, and the state cell is again ColumnIndex + 2.
    ''' </summary>
    Private Sub ToggleRightOnCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles PermissionsGrid.CellContentClick
        Try
            If e.ColumnIndex <> 0 Then
                Dim Listview As DataGridViewCell
                Listview = Me.PermissionsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex + 2)
                If (Not Listview.Value = "Disable") Then
                    If Listview.Value = "Uncheck" Then
                        ' As with the key handler, row 5's Allow and Deny icons can only be
                        ' switched off from this handler.
                        If Not (e.RowIndex = 5 And (e.ColumnIndex = 1 Or e.ColumnIndex = 2)) Then
                            Me.PermissionsGrid.Item(e.ColumnIndex, e.RowIndex).Value = IconImageList.Images(0)
                            Listview.Value = "Check"
                        End If
                    ElseIf Listview.Value = "Check" Then
                        Me.PermissionsGrid.Item(e.ColumnIndex, e.RowIndex).Value = IconImageList.Images(2)
                        Listview.Value = "Uncheck"
                    End If
                End If
            End If
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdBasicpermission_cellcontentClikc")
        End Try
    End Sub

    Private Sub ValidateFullControl(ByVal optionselected As String)

        Dim optionselect As String = optionselected
        Select Case optionselect
            Case "FullControl"
        End Select
    End Sub

    ''' <summary>
    ''' Collects the allow rights checked in the basic permission list
    ''' </summary>
    Private Function GetBasicAllowRights() As System.Security.AccessControl.FileSystemRights
        ' Assigning Nothing gives the enum value 0, so with no checked rows the result is an empty
        ' mask.
        Dim totalpermissions As System.Security.AccessControl.FileSystemRights = Nothing
        ' The rebuilt AllowPermissionList must be complete before the summing loop, because
        ' ApplySelectedPermissonstoAccessList checks it for broader rights that cover narrower
        ' ones.
        AllowPermissionList.Clear()
        For intItemCount As Int16 = 0 To Me.PermissionsGrid.Rows.Count - 1
            ' Column 3 holds the Allow state. The match ignores case, and the "Special
            ' permissions" row is left out even when checked.
            If String.Equals(PermissionsGrid.Item(3, intItemCount).Value, "Check", StringComparison.InvariantCultureIgnoreCase) Then
                If Not String.Equals(PermissionsGrid.Item(0, intItemCount).Value, "Special permissions", StringComparison.InvariantCultureIgnoreCase) Then
                    AllowPermissionList.Add(PermissionsGrid.Item(0, intItemCount).Value)
                End If
            End If
        Next
        ' Each checked name adds its own bits, or 0 when a broader checked name covers it. For
        ' example, with Full Control and Read checked, only FullControl is added.
        For Each strPermissionValue As String In AllowPermissionList
            totalpermissions = totalpermissions + ApplySelectedPermissonstoAccessList(strPermissionValue)
        Next
        Return totalpermissions
    End Function

    ''' <summary>
    ''' Collects the deny rights checked in the basic permission list
    ''' </summary>
    Private Function GetBasicDenyRights() As System.Security.AccessControl.FileSystemRights
        ' Same as GetBasicAllowRights, but it reads the Deny state in column 4. It reuses
        ' AllowPermissionList, so the coverage checks work on the deny selection too.
        Dim totalpermissions As System.Security.AccessControl.FileSystemRights = Nothing
        AllowPermissionList.Clear()

        For intItemCount As Int16 = 0 To Me.PermissionsGrid.Rows.Count - 1
            If String.Equals(PermissionsGrid.Item(4, intItemCount).Value, "Check", StringComparison.InvariantCultureIgnoreCase) Then
                If Not String.Equals(PermissionsGrid.Item(0, intItemCount).Value, "Special permissions", StringComparison.InvariantCultureIgnoreCase) Then
                    AllowPermissionList.Add(PermissionsGrid.Item(0, intItemCount).Value)
                End If
            End If
        Next
        For Each strPermissionValue As String In AllowPermissionList
            totalpermissions = totalpermissions + ApplySelectedPermissonstoAccessList(strPermissionValue)
        Next
        Return totalpermissions
    End Function


    ''' <summary>
    ''' to check whether the allow checkbox is disabled in the Basic Permission list
    ''' </summary>
    Private Function IsBasicAllowDisabled() As Boolean
        ' Row 5's Allow state decides the result. The function's own return variable starts as
        ' False, so any value other than "Disable", in any letter case, returns False.
        If String.Equals(PermissionsGrid.Item(3, 5).Value, "Disable", StringComparison.InvariantCultureIgnoreCase) Then
            IsBasicAllowDisabled = True
            Return IsBasicAllowDisabled
        End If
        Return IsBasicAllowDisabled
    End Function

    ''' <summary>
    ''' to check whether the deny checkbox is disabled in the Basic Permission list
    ''' </summary>
    Private Function IsBasicDenyDisabled() As Boolean
        ' Same test as IsBasicAllowDisabled, but on the Deny state in column 4.
        If String.Equals(PermissionsGrid.Item(4, 5).Value, "Disable", StringComparison.InvariantCultureIgnoreCase) Then
            IsBasicDenyDisabled = True
            Return IsBasicDenyDisabled
        End If
        Return IsBasicDenyDisabled
    End Function

    ''' <summary>
    '''  Collects the allow rights checked in the advanced permission list
    ''' </summary>
    Private Function GetAdvancedAllowRights() As System.Security.AccessControl.FileSystemRights
        ' Same collection as GetBasicAllowRights, but over DomainsGrid, the advanced rights list:
        ' column 0 holds the name and column 3 the Allow state.
        Dim totalpermissions As System.Security.AccessControl.FileSystemRights = Nothing
        AllowPermissionList.Clear()
        For intItemCount As Int16 = 0 To Me.DomainsGrid.Rows.Count - 1
            If String.Equals(DomainsGrid.Item(3, intItemCount).Value, "Check", StringComparison.InvariantCultureIgnoreCase) Then
                If Not String.Equals(DomainsGrid.Item(0, intItemCount).Value, "Special permissions", StringComparison.InvariantCultureIgnoreCase) Then
                    AllowPermissionList.Add(DomainsGrid.Item(0, intItemCount).Value)
                End If
            End If
        Next
        For Each strPermissionValue As String In AllowPermissionList
            totalpermissions = totalpermissions + ApplySelectedPermissonstoAccessList(strPermissionValue)
        Next
        Return totalpermissions
    End Function


    ''' <summary>
    '''  Collects the deny rights checked in the advanced permission list
    ''' </summary>
    Private Function GetAdvancedDenyRights() As System.Security.AccessControl.FileSystemRights
        ' Deny counterpart for DomainsGrid, using column 4. Like the basic deny collector, it
        ' overwrites AllowPermissionList.
        Dim totalpermissions As System.Security.AccessControl.FileSystemRights = Nothing
        AllowPermissionList.Clear()
        For intItemCount As Int16 = 0 To Me.DomainsGrid.Rows.Count - 1
            If String.Equals(DomainsGrid.Item(4, intItemCount).Value, "Check", StringComparison.InvariantCultureIgnoreCase) Then
                If Not String.Equals(DomainsGrid.Item(0, intItemCount).Value, "Special permissions", StringComparison.InvariantCultureIgnoreCase) Then
                    AllowPermissionList.Add(DomainsGrid.Item(0, intItemCount).Value)
                End If
            End If
        Next
        For Each strPermissionValue As String In AllowPermissionList
            totalpermissions = totalpermissions + ApplySelectedPermissonstoAccessList(strPermissionValue)
        Next
        Return totalpermissions
    End Function

    ''' <summary>
    ''' Returns the rights of the given permission, unless a broader selected permission already covers them
    ''' </summary>
    Public Function ApplySelectedPermissonstoAccessList(ByVal Currentpermissionvalue As String) As System.Security.AccessControl.FileSystemRights
        ' The name is trimmed, but matching is exact and case-sensitive. An unknown name falls
        ' through every case and returns 0.
        Dim strCurrentPermissionValueToApply As String = Currentpermissionvalue.Trim
        Dim totalpermissions As New FileSystemRights
        ' Select Case True runs the first case whose comparison holds. Each case adds one right
        ' unless AllowPermissionList already holds a broader name that includes it. For example,
        ' with the list {"Modify", "Read"}, "Modify" returns FileSystemRights.Modify and "Read"
        ' returns 0.
        Select Case True

            Case strCurrentPermissionValueToApply = "Full Control"
                totalpermissions = totalpermissions + FileSystemRights.FullControl

            Case strCurrentPermissionValueToApply = "Modify"
                If Not AllowPermissionList.Contains("Full Control") Then
                    totalpermissions = totalpermissions + FileSystemRights.Modify
                End If

            Case strCurrentPermissionValueToApply = "Read and Execute (List folder contents)"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify")) Then
                    totalpermissions = totalpermissions + FileSystemRights.ReadAndExecute
                End If

            Case strCurrentPermissionValueToApply = "Read"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)")) Then
                    totalpermissions = totalpermissions + System.Security.AccessControl.FileSystemRights.Read
                End If

            Case strCurrentPermissionValueToApply = "Write"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify")) Then
                    totalpermissions = totalpermissions + FileSystemRights.Write
                End If

            Case strCurrentPermissionValueToApply = "Traverse Folder/Execute File"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)")) Then
                    totalpermissions = totalpermissions + FileSystemRights.ExecuteFile
                End If

            Case strCurrentPermissionValueToApply = "List Folder/Read Data"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)") Or AllowPermissionList.Contains("Read")) Then
                    totalpermissions = totalpermissions + FileSystemRights.ListDirectory
                End If

            Case strCurrentPermissionValueToApply = "Read Attributes"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)") Or AllowPermissionList.Contains("Read")) Then
                    totalpermissions = totalpermissions + FileSystemRights.ReadAttributes
                End If

            Case strCurrentPermissionValueToApply = "Read Extended Attributes"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)") Or AllowPermissionList.Contains("Read")) Then
                    totalpermissions = totalpermissions + FileSystemRights.ReadExtendedAttributes
                End If

            Case strCurrentPermissionValueToApply = "Create Files/Write Data"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Write")) Then
                    ' The And keeps only the bits shared by Write and CreateFiles. Write includes
                    ' CreateFiles, so this adds the CreateFiles bit.
                    totalpermissions = totalpermissions + (System.Security.AccessControl.FileSystemRights.Write And System.Security.AccessControl.FileSystemRights.CreateFiles)
                End If
            Case strCurrentPermissionValueToApply = "Create Folders/Append Data"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Write")) Then
                    totalpermissions = totalpermissions + FileSystemRights.CreateDirectories
                End If

            Case strCurrentPermissionValueToApply = "Write Attributes"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Write")) Then
                    totalpermissions = totalpermissions + FileSystemRights.WriteAttributes
                End If

            Case strCurrentPermissionValueToApply = "Write Extended Attributes"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Write")) Then
                    totalpermissions = totalpermissions + FileSystemRights.WriteExtendedAttributes
                End If

            ' Delete Subfolders and Files, Change Permissions and Take Ownership are only covered
            ' by Full Control, not by Modify.
            Case strCurrentPermissionValueToApply = "Delete Subfolders and Files"
                If Not AllowPermissionList.Contains("Full Control") Then
                    totalpermissions = totalpermissions + FileSystemRights.DeleteSubdirectoriesAndFiles
                End If

            Case strCurrentPermissionValueToApply = "Delete"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify")) Then
                    totalpermissions = totalpermissions + FileSystemRights.Delete
                End If

            Case strCurrentPermissionValueToApply = "Read Permissions"
                If Not (AllowPermissionList.Contains("Full Control") Or AllowPermissionList.Contains("Modify") Or AllowPermissionList.Contains("Read and Execute (List folder contents)") Or AllowPermissionList.Contains("Read")) Then
                    totalpermissions = totalpermissions + FileSystemRights.ReadPermissions
                End If

            Case strCurrentPermissionValueToApply = "Change Permissions"
                If Not AllowPermissionList.Contains("Full Control") Then
                    totalpermissions = totalpermissions + FileSystemRights.ChangePermissions
                End If

            Case strCurrentPermissionValueToApply = "Take Ownership"
                If Not AllowPermissionList.Contains("Full Control") Then
                    totalpermissions = totalpermissions + FileSystemRights.TakeOwnership
                End If
        End Select
        Return totalpermissions
    End Function


    ''' <summary>
    ''' Get the Account data in basic permission list by clicking the value in the datagrid.
    ''' </summary>
    Private Sub HandleBasicAccountClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles UsersGrid.CellClick
        ' Mouse selection of a user. It follows the same backend switch and restore pattern as the
        ' other account handlers, and loads the same data as HandleBasicAccountKeyDown for the
        ' clicked row.
        Dim ChangeNecessary As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ChangeNecessary = True
            End If
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            If e.RowIndex >= 0 Then
                GroupsGrid.CurrentCell.Selected = False
                Dim line As String = String.Empty
                ' The name comes from the clicked column and the shareEnum index from column 1.
                ' The clicked column therefore has to be the one holding the account name for
                ' selectedaccountname to be correct.
                Dim accountnameforcel As DataGridViewCell = UsersGrid.Rows(e.RowIndex).Cells(e.ColumnIndex)
                Dim sidforcel As DataGridViewCell = UsersGrid.Rows(e.RowIndex).Cells(1)
                IsBasicAccountSelected = True
                line = accountnameforcel.Value
                _listItemCounter = sidforcel.Value
                Me.selectedaccountname = line
                Me.selectedaccountSid = shareEnum.Shares(_listItemCounter).Sidvalue
                lstindex.Clear()
                SelectedAccount.Clear()
                PopulateBasicRights()
                SelectAccountShares(line, Me.selectedaccountSid)
                Me.PermissionsGrid.CurrentCell.Selected = False
            End If
            If ChangeNecessary Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdBasicAccounts_CellClick")
        Finally
            If ChangeNecessary Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Get Sid of the selected account
    ''' </summary>
    Private Function FindSidByAccountName(ByVal accountName As String) As SecurityIdentifier
        ' The scan runs from the end of shareEnum.Shares, so when names repeat, the last entry's
        ' SID is returned. Matching is an exact ordinal comparison. With no match, the function
        ' returns Nothing.
        For i As Integer = shareEnum.Shares.Length - 1 To 0 Step -1
            If String.Equals(accountName, shareEnum.Shares(i).AccountName) Then
                FindSidByAccountName = shareEnum.Shares(i).Sidvalue
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' A folder picked in the dialog is kept in _permissionFilter and then added to the custom
    ''' folder list. Cancelling changes nothing.
    ''' </summary>
    Private Sub BrowseFolderClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim result As DialogResult = FolderBrowser.ShowDialog()
        If (result = DialogResult.OK) Then
            _permissionFilter = FolderBrowser.SelectedPath
            AddCustomFolderToList(_permissionFilter)
        End If
    End Sub

    Private Sub AddCustomFolderToList(ByVal CustomPath As String)
        Dim computerName As String = String.Empty
        Dim domainname As String = String.Empty
        Dim dn As String = String.Empty
        Dim adspath As Object = Nothing
        Try

            ' The comparison result chooses between two branches. One only checks the path with
            ' ReportHelpers.IsValidUNCPath and warns on failure. The other resolves the host's
            ' domain and adds the path to the tree.
            If String.Equals(CustomPath.IndexOf(1), "/", StringComparison.InvariantCultureIgnoreCase) Then

                If Not ReportHelpers.IsValidUNCPath(CustomPath) Then
                    MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, GStr_MsgCap)
                    Exit Sub
                End If
            Else

                ' The computer name is taken from the path, and its domain name and dn are then
                ' looked up, with the form's window handle passed along.
                Call NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(CustomPath, computerName)

                Call NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Handle.ToInt32, domainname, dn, adspath)
                ' The path is only checked and added when both domain values came back non-empty.
                ' Otherwise the method ends without adding a node or showing a message.
                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(domainname) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(dn) Then
                    ' An existing directory and an existing file are both added as custom nodes;
                    ' any other path shows the warning.
                    If Directory.Exists(CustomPath) = True Then
                        AddCustomFolderNode(FolderTree, CustomPath)

                    ElseIf File.Exists(CustomPath) = True Then
                        AddCustomFolderNode(FolderTree, CustomPath)
                    Else
                        MsgBox("The folder UNC path is incorrect.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, GStr_MsgCap)
                        Exit Sub
                    End If
                End If

            End If
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Addcustomfoldertolist")
        End Try

    End Sub

    ''' <summary>
    ''' Removes the selected custom folder node. It only acts when that node has descendants
    ''' (GetNodeCount(True) counts all levels). It only removes nodes whose parent is named
    ''' "Custom"; any other parent shows a warning.
    ''' </summary>
    Private Sub RemoveFolderClick(ByVal sender As Object, ByVal e As EventArgs)

        Try
            Dim intCurrentNodeChildCount As Int16
            Dim IsRemoveHeader As TreeNode = Nothing
            intCurrentNodeChildCount = FolderTree.SelectedNode.GetNodeCount(True)
            If intCurrentNodeChildCount <> 0 Then
                Dim remNode As TreeNode = FolderTree.SelectedNode
                If String.Equals(remNode.Parent.Name, "Custom", StringComparison.InvariantCultureIgnoreCase) Then
                    ' When this is the parent's last child, the parent is saved first and removed
                    ' after the child, so the empty "Custom" header does not stay in the tree.
                    If remNode.Parent.Nodes.Count <= 1 Then
                        IsRemoveHeader = remNode.Parent
                        remNode.Remove()
                        IsRemoveHeader.Remove()
                    Else
                        remNode.Remove()
                        Me.Parent.Refresh()
                    End If
                Else
                    MsgBox("Unable to Remove the selected Folder path.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, GStr_MsgCap)
                End If
            End If
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRemove_Click""")
        End Try

    End Sub


    Private Sub ImportPermissionsClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Borrows the main form's open-file dialog, clearing its file name and limiting it to .txt
        ' files.
        My.Forms.MainForm.dlgOpenFile.FileName = ""
        My.Forms.MainForm.dlgOpenFile.Filter = "Text Documents (*.txt)|*.txt"
        If (My.Forms.MainForm.dlgOpenFile.ShowDialog = DialogResult.OK) Then
            _importFilePath = My.Forms.MainForm.dlgOpenFile.FileName
        End If
        ' A cancelled dialog leaves _importFilePath as it was, so the import starts whenever that
        ' field is non-empty.
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(_importFilePath) Then


            ' A new ProgressDialogController is given this form as its data collector and the
            ' form's ProgressDialog, then shown as a dialog with the caption "Importing...".
            mobjupdateDialog = New ProgressDialogController
            mobjupdateDialog.DialogCaption = "Importing..."
            mobjupdateDialog.DataCollectorObject = Me
            mobjupdateDialog.ProgressDialog = ProgressDialog
            mobjupdateDialog.ShowDialog()
        End If


    End Sub


End Class
End Namespace
