' Handles the wizard's Next/Finish button and saves the chosen accounts for a share-permission
' rule. On Finish, ToggleFrames takes the first rule flag that is set and checks the user's
' selection. It then records the rule and its shares through Add_MsgInStatusMessage and calls the
' matching save routine. Otherwise it switches between the folder panel and the access-type panel
' and relabels the button. Both save routines shown here empty tblAddedAccountsList, append one
' row per account and share, and add to the form-level lists lstSelectedAccounts and
' lstPermission. They rethrow their errors, so a failed save is logged twice and the dialog stays
' open.
#Region "Imports"

Imports System.IO
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application
Imports System.Text.RegularExpressions
Imports NTFSSecurityManagementSuiteCommon
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon.mEnum
Imports NtfsSecurityReports
#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManageSharePermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    'Wizard steps navigation level


#End Region


#Region "Toggle"
    ''' <summary>
    ''' Command button events Next / Previous / Finish used to toggle the wizard panels
    ''' </summary>
    Private Sub ToggleFrames()
        Try

            ' Finish is recognised by the button caption set at the end of this method, so the
            ' text must match exactly, ampersand included.
            If cmdNext.Text = "&Finish" Then
                ' The flags are tested in this order, and only the first one that is true runs; if
                ' none is set the user is asked to choose a rule.
                If blnApplyPermExistingAccounts Then
                    Add_MsgInStatusMessage("Apply Permission For Existing Accounts")
                    ' The inheritance combo's item is passed as the access type and the applies-to
                    ' combo's item as the permission level; both combos need a selection, or the
                    ' call raises and ends in the Catch below.
                    SavePermissionForExistingAccountsDB(_inheritanceComboBox.SelectedItem.ToString, _appliesToComboBox.SelectedItem.ToString)
                ElseIf blnSelectAccountToApplyPerm Then
                    'Validate Account selection
                    If Not HasCheckedNode(_folderTree) Then
                        MsgBox("Select atleast one user or group accounts", vbInformation, GStr_MsgCap)
                        Exit Sub
                    Else
                        Add_MsgInStatusMessage("Apply Permission For Selected Accounts")
                        SavePermissionForSelectedAccountsDB(_inheritanceComboBox.SelectedItem.ToString, _appliesToComboBox.SelectedItem.ToString)
                    End If
                ElseIf blnAddAccounts Then
                    ' A grid holding exactly one row is treated as having no accounts added, and
                    ' Finish is refused.
                    If _selectedFoldersGrid.Rows.Count = 1 Then
                        MsgBox("Select atleast one user or group accounts", vbInformation, GStr_MsgCap)
                        Exit Sub
                    Else
                        Add_MsgInStatusMessage("Add New Accounts")
                        SavePermisisonsForNewAccountsDB(_inheritanceComboBox.SelectedItem.ToString, _appliesToComboBox.SelectedItem.ToString)
                    End If

                ElseIf blnRemoveAccountWithSamePerm Then
                    Add_MsgInStatusMessage("Remove Account For Existing Permissions")
                    RemoveAccountWithSamePermissionDB(_inheritanceComboBox.SelectedItem.ToString, _appliesToComboBox.SelectedItem.ToString)
                ElseIf blnRemoveAllAccounts Then
                    Add_MsgInStatusMessage("Remove All Accounts")
                    RemoveAllAccountsDB()

                ElseIf blnRemoveSpecificAccounts Then
                    If Not HasCheckedNode(_accountTree) Then
                        MsgBox("Select atleast one user or group accounts", vbInformation, GStr_MsgCap)
                        Exit Sub
                    Else
                        Add_MsgInStatusMessage("Remove Specific Accounts")
                        RemoveSpecificAccountsDB()
                    End If
                Else
                    MsgBox("Select Manage share permission rule", vbInformation, GStr_MsgCap)
                    Exit Sub
                End If
                ' Reached only when the chosen branch finished without an exception; any error
                ' skips this and leaves the dialog open.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Exit Sub
            End If
            ' Only steps 1 and 2 change panels; any other step value leaves the panels as they are
            ' and only updates the button caption below.
            If _currentStep2 = 1 Then
                cmdBack.Enabled = False
                _revokeButton.Visible = False
                pnlAccessType.Visible = False
                pnlFolders.Visible = True
                pnlFolders.BringToFront()
                UpdateStepBanner()
            ElseIf _currentStep2 = 2 Then
                cmdBack.Enabled = True

                ' Both trees are emptied before the accounts are loaded again, so nodes from an
                ' earlier visit to this step do not stay next to the new ones.
                _folderTree.Nodes.Clear()
                _accountTree.Nodes.Clear()

                statusupdater.StartProcess(Nothing, "LoadAccounts", Nothing)

                pnlAccessType.BringToFront()
                pnlAccountsSelection.Visible = False
                pnlFolders.Visible = False
                pnlAccessType.Visible = True
                _revokeButton.Visible = True
                UpdateStepBanner()
            End If


            ' When the shown step reaches _currentStep the caption becomes Finish, so the next
            ' click takes the save branch at the top.
            If _currentStep2 = _currentStep Then
                cmdNext.Text = "&Finish"
                Exit Sub
            Else
                cmdNext.Text = "&Next"
                Exit Sub
            End If

        Catch ex As Exception
            ' The error is only logged here and not shown; the wizard stays on its current panel.
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "ToggleFrames")
        End Try

    End Sub

    ''' <summary>
    ''' Save the Share permissions for user selected accouts in existing permission to database file
    ''' </summary>
    Private Sub SavePermissionForExistingAccountsDB(ByVal sAccesstype As String, ByVal sPermissionLevel As String)
        Dim sSql As String
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing
        Try
            ' sSql holds the database name returned for SharePermissionManager, not a query; the
            ' same value is used to clear the table and to open the connection.
            sSql = GObj_DataHandler.DbName("SharePermissionManager")
            'Clear table first
            DeleteTableRows("tblAddedAccountsList", sSql, "")
            ' The ADODB objects are created late-bound as Object, so their members are resolved at
            ' run time.
            conn = CreateObject("ADODB.Connection")
            If OpenConnection(conn, sSql) Then
                rs = CreateObject("ADODB.Recordset")
                ' The condition 1=2 returns no rows; the recordset is opened only for its columns,
                ' so AddNew can append to the table just cleared.
                If OpenRecordSet(rs, "Select * from [tblAddedAccountsList] where 1=2", _
                                 conn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then

                    For Each rw As DataGridViewRow In _shareFoldersGrid.Rows
                        ' The grid row whose first cell equals Share_folder is skipped; every
                        ' other row is treated as a share path.
                        If Not rw.Cells(0).Value = Share_folder Then
                            ' Each stored ACE entry whose SharePath matches this row becomes one
                            ' table row, so a share with three ACEs gives three rows.
                            Dim get_share_access As List(Of ACE_Information) = _
                                (From x In _aceInformationList _
                                Where x.SharePath = rw.Cells(0).Value).ToList()
                            For Each aceObj As ACE_Information In get_share_access
                                rs.AddNew()
                                Dim serverName As String
                                ' Server Name is filled only when a computer name can be taken
                                ' from the UNC path; otherwise the field keeps its default.
                                If GetComputerNameFromUncPath(rw.Cells(0).Value, serverName) Then
                                    rs("Server Name").Value = serverName
                                End If

                                ' These form-level lists collect distinct account names and
                                ' permission levels; nothing here clears them, so values from
                                ' earlier saves remain.
                                If Not lstSelectedAccounts.Contains(aceObj.UserName) Then
                                    lstSelectedAccounts.Add(aceObj.UserName)
                                End If
                                If Not lstPermission.Contains(sPermissionLevel) Then
                                    lstPermission.Add(sPermissionLevel)
                                End If
                                rs("Domain Name").Value = aceObj.DomainName
                                rs("Share Path").Value = rw.Cells(0).Value
                                rs("Share Name").Value = aceObj.ShareName
                                rs("Account Name").Value = aceObj.UserName
                                rs("Permissions").Value = sPermissionLevel
                                rs("Access Type").Value = sAccesstype
                                rs("Share Local Path").Value = aceObj.ShareLocalPath
                                rs("SID").Value = aceObj.SID
                                rs.Update()
                            Next
                        End If
                    Next
                    ' On success the recordset and connection are closed here; the Finally block
                    ' calls the same close routines again on every path, error included.
                    CloseRecordset(rs, True)
                End If
                CloseConnection(conn)
            End If
            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SavePermissionForExistingAccountsDB")
            ' Rethrowing sends the error back to ToggleFrames, which logs it a second time and
            ' does not set DialogResult.
            Throw
        Finally
            CloseRecordset(rs, True)
            CloseConnection(conn)
        End Try

    End Sub

    ''' <summary>
    ''' Save the Share permissions for selected accouts in treeview to database file
    ''' </summary>
    Private Sub SavePermissionForSelectedAccountsDB(ByVal sAccesstype As String, ByVal sPermissionLevel As String)
        Dim sSql As String
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing
        Try
            sSql = GObj_DataHandler.DbName("SharePermissionManager")
            'Clear table first
            DeleteTableRows("tblAddedAccountsList", sSql, "")
            conn = CreateObject("ADODB.Connection")
            If OpenConnection(conn, sSql) Then
                rs = CreateObject("ADODB.Recordset")
                If OpenRecordSet(rs, "Select * from [tblAddedAccountsList] where 1=2", _
                                 conn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then
                    For Each rw As DataGridViewRow In _shareFoldersGrid.Rows
                        If Not rw.Cells(0).Value = Share_folder Then
                            ' The share's top node is found by its key, the share path; the string
                            ' indexer returns Nothing when no node has that key, hence the check
                            ' below.
                            Dim nodShare As TreeNode = _folderTree.Nodes.Item(rw.Cells(0).Value)
                            If Not IsNothing(nodShare) AndAlso nodShare.Nodes.Count > 0 Then
                                ' Only the share node's direct children are checked, and each
                                ' checked child is written as one account row.
                                For Each nodItem As TreeNode In nodShare.Nodes
                                    If nodItem.Checked Then
                                        'store all selected account to the list
                                        If Not lstSelectedAccounts.Contains(nodItem.Text) Then
                                            lstSelectedAccounts.Add(nodItem.Text)
                                        End If

                                        If Not lstPermission.Contains(sPermissionLevel) Then
                                            lstPermission.Add(sPermissionLevel)
                                        End If

                                        rs.AddNew()
                                        Dim serverName As String
                                        If GetComputerNameFromUncPath(rw.Cells(0).Value, serverName) Then
                                            rs("Server Name").Value = serverName
                                        End If
                                        ' Unlike the existing-accounts save, no domain name or SID
                                        ' is known for a tree node, so Domain Name is blank and
                                        ' SID is not set.
                                        rs("Domain Name").Value = ""
                                        rs("Share Path").Value = rw.Cells(0).Value
                                        ' The node's Tag holds the share's local path, and its
                                        ' last segment becomes the share name; a Tag of
                                        ' D:\Data\Finance gives Finance.
                                        rs("Share Name").Value = Path.GetFileName(nodItem.Tag)
                                        rs("Account Name").Value = nodItem.Text
                                        rs("Permissions").Value = sPermissionLevel
                                        rs("Access Type").Value = sAccesstype
                                        rs("Share Local Path").Value = nodItem.Tag
                                        rs.Update()
                                    End If
                                Next
                            End If
                        End If
                    Next
                    CloseRecordset(rs, True)
                End If
                CloseConnection(conn)
            End If
            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SavePermissionForSelectedAccountsDB")
            ' Rethrown after logging for the same reason as in the existing-accounts save.
            Throw
        Finally
            CloseRecordset(rs, True)
            CloseConnection(conn)
        End Try

    End Sub




#End Region


#Region "Object"
#End Region


    ''' <summary>
    ''' Shows the rule being applied in the main window's status bar and stores the shares with it
    ''' as the action the share permission evaluator runs (tblSelectedShare).
    ''' </summary>
    Private Sub Add_MsgInStatusMessage(ByVal strMessage As String)
        ' My.Forms.MainForm is the main window's default instance, so the text appears in that
        ' window's status label.
        My.Forms.MainForm.msg.Text = strMessage
        ' Each Finish branch calls this before its save routine, so the shares are stored under
        ' the rule name even if the account save that follows fails.
        SaveAllShareIntoDB(strMessage)
    End Sub
End Class
End Namespace
