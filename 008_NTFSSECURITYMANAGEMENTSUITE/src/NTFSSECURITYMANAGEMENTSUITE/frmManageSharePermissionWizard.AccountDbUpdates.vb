' Fills the SharePermissionManager database tables that list the share permissions to add or
' remove, using the wizard's share grid, selected-accounts grid, account tree and ACE entry list.
' Each of the three routines clears its target table, opens an ADODB connection and an empty
' recordset, appends rows one at a time, then closes both. SavePermisisonsForNewAccountsDB writes
' tblAddedAccountsList, while the other two write tblDeleteAccountsList. The first two routines
' also grow the shared lists lstSelectedAccounts and lstPermission without adding duplicates. Any
' error is logged and rethrown to the caller.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManageSharePermissionWizard
    Inherits Form

#Region "Declarations"

#End Region
#Region "DB Updates"

    ''' <summary>
    ''' Writes one row for every pairing of a listed share with a selected account, all carrying the
    ''' given permission and access type. For example, 2 shares and 3 accounts give 6 rows.
    ''' </summary>
    Private Sub SavePermisisonsForNewAccountsDB(ByVal accessType As String, ByVal permission As String)
        Dim rs As Object = Nothing
        Dim cn As Object = Nothing
        Dim filename As String
        Try
            filename = StartupModule.GObj_DataHandler.DbName("SharePermissionManager")
            ' Runs before the connection is opened, so earlier rows are removed and do not mix
            ' with this run's rows.
            ReportHelpers.DeleteTableRows("tblAddedAccountsList", filename, "")
            cn = CreateObject("ADODB.Connection")
            If ReportHelpers.OpenConnection(cn, filename) = True Then
                rs = CreateObject("ADODB.Recordset")
                ' The 1=2 condition matches no row, so the recordset opens empty and is used only
                ' to append rows with AddNew and Update.
                If ReportHelpers.OpenRecordSet(rs, "Select * from [tblAddedAccountsList] where 1=2", cn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) = True Then
                    Dim shareServerName As String
                    For Each row As DataGridViewRow In _shareFoldersGrid.Rows
                        ' Skips the grid row whose text equals Share_folder, so it is never
                        ' written as a share.
                        If Not (row.Cells(0).Value = Share_folder) Then

                            For Each row1 As DataGridViewRow In _selectedFoldersGrid.Rows
                                ' Skips the prompt row that invites adding accounts, so only real
                                ' account names are written.
                                If Not (row1.Cells(0).Value = "Click here to add user or group accounts") Then

                                    ' AddNew starts a pending row; the field assignments below
                                    ' fill it and Update stores it.
                                    rs.AddNew()
                                    ' Server Name is set only when a computer name can be taken
                                    ' from the share's UNC path; otherwise the field is not
                                    ' assigned.
                                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(row.Cells(0).Value, shareServerName) = True Then
                                        rs("Server Name").Value = shareServerName   'If the server name is present then it will be true 
                                    End If
                                    ' If the first lookup returns an empty SID, it is looked up once more.
                                    Dim accountsid As String = mGlob.GetAccountSid(row1.Cells(0).Value, shareServerName)
                                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(accountsid) Then
                                        accountsid = mGlob.GetAccountSid(row1.Cells(0).Value, shareServerName)
                                    End If
                                    ' Records the account, SID and server for each row written.
                                    mGlob.WriteToLog(10, row1.Cells(0).Value & "-" & accountsid & "-" & shareServerName, MODULE_NAME, "SavePermisisonsForNewAccountsDB")

                                    ' The two shared lists gather distinct accounts and
                                    ' permissions across calls; the Contains checks keep a value
                                    ' from being added twice.
                                    If lstSelectedAccounts.Contains(row1.Cells(0).Value) = False Then
                                        lstSelectedAccounts.Add(row1.Cells(0).Value)
                                    End If
                                    If lstPermission.Contains(permission) = False Then
                                        lstPermission.Add(permission)
                                    End If

                                    rs("Domain Name").Value = ""
                                    rs("Share Path").Value = row.Cells(0).Value
                                    ' Share Name is the last segment of the share path; for
                                    ' example, \\srv\data gives data.
                                    rs("Share Name").Value = Path.GetFileName(row.Cells(0).Value)
                                    rs("Account Name").Value = row1.Cells(0).Value
                                    rs("Permissions").Value = permission
                                    rs("Access Type").Value = accessType
                                    ' The share's local path, from the share's entries (as for
                                    ' removals); empty when none is known, never Null, as the
                                    ' evaluator reads it as text.
                                    rs("Share Local Path").Value = (From aceInfo In _aceInformationList Where aceInfo.SharePath = row.Cells(0).Value AndAlso Not mGlob.ISEmpty(aceInfo.ShareLocalPath) Select aceInfo.ShareLocalPath).FirstOrDefault() & ""
                                    ' The SID may still be empty if both lookups failed; the row
                                    ' is written anyway.
                                    rs("SID").Value = accountsid
                                    rs.Update()
                                End If
                            Next
                        End If
                    Next
                    ' The Finally block closes the recordset and connection again, so both are
                    ' also released when an exception is rethrown.
                    ReportHelpers.CloseRecordset(rs, True)
                End If
                ReportHelpers.CloseConnection(cn)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SavePermissionForExistingAccountsDB")
            ' Throw rethrows the original exception after logging, so the caller still sees the
            ' failure.
            Throw
        Finally
            ReportHelpers.CloseRecordset(rs, True)
            ReportHelpers.CloseConnection(cn)

        End Try
    End Sub

    ''' <summary>
    ''' Writes one row to tblDeleteAccountsList for each checked account node under each listed
    ''' share's tree node. The permission and the allow or deny value come from the ACE entry list.
    ''' </summary>
    Private Sub RemoveSpecificAccountsDB()
        Dim rs As Object = Nothing
        Dim cn As Object = Nothing
        Dim filename As String
        Try
            filename = StartupModule.GObj_DataHandler.DbName("SharePermissionManager")
            ' Clears the table before any rows are added, so it holds only this run's removals.
            ReportHelpers.DeleteTableRows("tblDeleteAccountsList", filename, "")
            cn = CreateObject("ADODB.Connection")
            If ReportHelpers.OpenConnection(cn, filename) = True Then
                rs = CreateObject("ADODB.Recordset")
                If ReportHelpers.OpenRecordSet(rs, "Select * from [tblDeleteAccountsList] where 1=2", cn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) = True Then
                    Dim UserNode As TreeNode
                    Dim ActualAccess As String
                    Dim AllowORDeny As String
                    For Each row As DataGridViewRow In _shareFoldersGrid.Rows
                        If Not (row.Cells(0).Value = Share_folder) Then

                            ' Top-level tree nodes are looked up by share path; the string indexer
                            ' returns Nothing when no node has that key, and the check below
                            ' handles that case.
                            UserNode = _accountTree.Nodes.Item(row.Cells(0).Value)
                            If Not IsNothing(UserNode) Then
                                If UserNode.Nodes.Count > 0 Then
                                    ' Only checked child nodes produce a row; unchecked accounts
                                    ' are not written.
                                    For Each node As TreeNode In UserNode.Nodes
                                        If node.Checked = True Then
                                            rs.AddNew()
                                            If lstSelectedAccounts.Contains(node.Text) = False Then
                                                lstSelectedAccounts.Add(node.Text)
                                            End If
                                            Dim shareServerName As String = ""
                                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(row.Cells(0).Value, shareServerName) = True Then
                                                rs("Server Name").Value = shareServerName   'If the server name is present then it will be true 
                                            End If
                                            Try
                                                ' Takes the first ACE entry whose user name equals
                                                ' the node text. The lookup has its own Try, so a
                                                ' failure is logged and the row is still written.
                                                Dim FinalACl = (From stackPath In _aceInformationList Where stackPath.UserName = CType(node, TreeNode).Text).ToList()
                                                If IsNothing(FinalACl) = False AndAlso FinalACl.Count > 0 Then
                                                    ActualAccess = FinalACl(0).Permission
                                                    ' Turns the Boolean flag into text; for example,
                                                    ' True gives Allow and False gives Deny.
                                                    AllowORDeny = IIf(FinalACl(0).AllowORDeny, "Allow", "Deny")

                                                End If
                                            Catch ex As Exception
                                                mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "RemoveSpecificAccountsDB")
                                            End Try
                                            If lstPermission.Contains(ActualAccess) = False Then
                                                lstPermission.Add(ActualAccess)
                                            End If
                                            rs("Domain Name").Value = " "
                                            rs("Share Path").Value = row.Cells(0).Value
                                            ' Share Name comes from the file-name part of the
                                            ' node's Tag, not from the grid's share path.
                                            rs("Share Name").Value = Path.GetFileName(CType(node, TreeNode).Tag)
                                            rs("Account Name").Value = node.Text
                                            rs("Permissions").Value = ActualAccess
                                            rs("Access Type").Value = AllowORDeny
                                            ' No local path is looked up for specific removals, so
                                            ' an empty string is stored.
                                            rs("Share Local Path").Value = ""
                                            rs.Update()
                                        End If

                                    Next
                                End If
                            End If
                        End If
                    Next
                    ReportHelpers.CloseRecordset(rs, True)
                End If
                ReportHelpers.CloseConnection(cn)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SaveAllAccountsIntoDB")
            Throw
        Finally
            ReportHelpers.CloseRecordset(rs, True)
            ReportHelpers.CloseConnection(cn)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one row per listed share to tblDeleteAccountsList. This clears the same table as
    ''' RemoveSpecificAccountsDB, so whichever of the two runs last decides its contents.
    ''' </summary>
    Private Sub RemoveAllAccountsDB()
        Dim rs As Object = Nothing
        Dim cn As Object = Nothing
        Dim filename As String
        Dim shareLocalPath As String
        Try
            filename = StartupModule.GObj_DataHandler.DbName("SharePermissionManager")
            ' Empties the table before rows are written, as RemoveSpecificAccountsDB also does.
            ReportHelpers.DeleteTableRows("tblDeleteAccountsList", filename, "")
            cn = CreateObject("ADODB.Connection")
            If ReportHelpers.OpenConnection(cn, filename) = True Then
                rs = CreateObject("ADODB.Recordset")
                ' Opens an empty, append-only recordset; the 1=2 condition returns no existing
                ' rows.
                If ReportHelpers.OpenRecordSet(rs, "Select * from [tblDeleteAccountsList] where 1=2", cn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) = True Then
                    Dim shareAceInfo As List(Of ACE_Information)

                    For Each row As DataGridViewRow In _shareFoldersGrid.Rows
                        If Not (row.Cells(0).Value = Share_folder) Then
                            ' Gathers every ACE entry recorded for this share path.
                            shareAceInfo = (From aceInfo In _aceInformationList Where aceInfo.SharePath = row.Cells(0).Value).ToList()
                            ' A share with no entries in the list gets no row.
                            If shareAceInfo.Count > 0 Then
                                For Each aceItem As ACE_Information In shareAceInfo
                                    ' Uses the first entry that has a non-empty local path; later
                                    ' entries are not examined.
                                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(aceItem.ShareLocalPath) Then
                                        shareLocalPath = aceItem.ShareLocalPath
                                        Exit For
                                    End If
                                Next

                                rs.AddNew()
                                Dim shareServerName As String = ""
                                ' Server Name is filled only when the UNC path yields a computer
                                ' name.
                                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(row.Cells(0).Value, shareServerName) = True Then
                                    rs("Server Name").Value = shareServerName   'If the server name is present then it will be true 
                                End If

                                rs("Domain Name").Value = " "
                                rs("Share Path").Value = row.Cells(0).Value
                                rs("Share Name").Value = Path.GetFileName(row.Cells(0).Value)
                                ' The row names no account and no permission, and its Access Type
                                ' is fixed to Allow.
                                rs("Account Name").Value = ""
                                rs("Permissions").Value = ""
                                rs("Access Type").Value = "Allow"
                                rs("Share Local Path").Value = shareLocalPath
                                rs.Update()
                            End If
                        End If
                    Next
                End If
                ' Closed here on success; the Finally block repeats the close for the exception
                ' path.
                ReportHelpers.CloseRecordset(rs, True)
            End If
            ReportHelpers.CloseConnection(cn)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SaveAllAccountsIntoDB")
            ' Logs and then rethrows, so the calling wizard step sees the failure.
            Throw
        Finally
            ReportHelpers.CloseRecordset(rs, True)
            ReportHelpers.CloseConnection(cn)
        End Try
    End Sub
#End Region

End Class
End Namespace
