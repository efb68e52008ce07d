' Gathers accounts from the wizard's account-selection tree, and keeps the placeholder rows of the
' two grids from being selected. CollectSelectedUsers1 scans the top-level nodes and passes each
' one to SearchSharesSubNodesUsers1, which recurses through every descendant. A checked node whose
' Tag starts with the marker prefix is recorded in the shared _collectedAccounts dictionary, keyed
' by the node text. A checked node tagged "UserList" instead loads that profile's saved accounts
' into AccountsGrid. The two SelectionChanged handlers clear a grid's selection whenever a
' placeholder row is among the selected rows.
Imports Microsoft.VisualBasic.FileIO
Imports System.DirectoryServices
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI
Imports Pelvera.DirectoryServices
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits Form
#Region " Variables Declaration "

    ''' <summary>
    ''' The members after Server take implicit values, so ComputerProfile is 1 and UserGroupProfile
    ''' is 2.
    ''' </summary>
    Enum UserEnumMode
        Server = 0
        ComputerProfile
        UserGroupProfile
    End Enum
#End Region
    ''' <summary>
    ''' When blnIsCanelled is True, nothing is added to _collectedAccounts and no profile is loaded,
    ''' but the whole tree is still walked.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strActualServerName As String = String.Empty
        Dim strOldServerName As String = String.Empty
        Dim blnIsRemove As Boolean = False
        Dim intNodeIndex As Integer = 0
        Dim strServerName As String
        Try
            For Each trvNode As TreeNode In trvShareFolder.Nodes
                If Not trvNode Is Nothing = True And trvNode.ImageKey = "checked1" And Not (trvNode.Tag = "server" Or trvNode.Tag = "scanserver") Then
                    strOldServerName = trvNode.Tag
                End If

                ' Only checked nodes count here, and nodes tagged "server" or "scanserver" are
                ' never recorded as accounts.
                If trvNode.ImageKey = "checked1" And Not (trvNode.Tag = "server" Or trvNode.Tag = "scanserver") Then
                    strActualServerName = trvNode.Tag
                    ' Removing the marker and trimming gives the server name. For example, a Tag
                    ' made of the marker followed by " SRV01 " gives "SRV01".
                    strServerName = strActualServerName.Replace("*$^&@", "").Trim
                    'Store accounts for sharefolder search 
                    If blnIsCanelled = False AndAlso Not String.IsNullOrEmpty(strActualServerName) AndAlso strActualServerName.StartsWith("*$^&@") AndAlso Not _collectedAccounts.ContainsKey(trvNode.Text) Then
                        Dim objList As New List(Of String)
                        ' Each entry holds the server name at index 0 and the parent node's text
                        ' at index 1.
                        objList.Add(strServerName)
                        objList.Add(trvNode.Parent.Text)
                        _collectedAccounts.Add(trvNode.Text, objList)
                    End If
                End If
                ' This is called for every top-level node, checked or not, so checked descendants
                ' of unchecked nodes are still collected.
                SearchSharesSubNodesUsers1(trvNode, blnIsCanelled, blnCollect)

            Next
        Catch exp As Exception
            ' An exception raised in this loop's own body stops the scan of the remaining
            ' top-level nodes, and it is only logged.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "CollectSelectedUsers1")
        End Try
    End Sub
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strActualServerName As String = String.Empty
        Dim strOldServerName As String = String.Empty
        Dim blnIsRemove As Boolean = False
        Dim intNodeIndex As Integer = 0
        ' A new dictionary is created on each call, so accounts loaded from one "UserList" node
        ' are not carried into another.
        Dim savingAccounts As New Dictionary(Of String, List(Of String))
        Dim strServerName As String
        Try

            If Not PresentNode Is Nothing = True And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strOldServerName = PresentNode.Tag
            End If

            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strActualServerName = PresentNode.Tag
            End If
            ' strActualServerName stays empty for unchecked or server nodes, so both branches
            ' below are skipped for them.
            strServerName = strActualServerName.Replace("*$^&@", "").Trim
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strActualServerName) AndAlso strActualServerName.StartsWith("*$^&@") Then
                If _collectedAccounts.ContainsKey(PresentNode.Text) = False Then
                    Dim objList As New List(Of String)
                    objList.Add(strServerName)
                    objList.Add(PresentNode.Parent.Text)
                    _collectedAccounts.Add(PresentNode.Text, objList)
                End If

            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strActualServerName) AndAlso PresentNode.Tag = "UserList" Then

                ' This is reached only for a checked node tagged "UserList". Its text names the
                ' saved scan profile whose accounts are read into savingAccounts and then added to
                ' AccountsGrid.
                objStatusUpdater.OnProcessStatusUpdate("Loading... user and group accounts from scan profiles")
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, savingAccounts)
                AddAccountsFromProfile(AccountsGrid, savingAccounts)

            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each ChildNode As TreeNode In PresentNode.Nodes
                    If Not ChildNode Is Nothing Then
                        strOldServerName = String.Empty
                        strOldServerName = ChildNode.Tag
                        strActualServerName = String.Empty
                        ' Each child is checked here and again at the start of the recursive call
                        ' below, and the ContainsKey guard stops the second pass from adding it
                        ' twice.
                        If ChildNode.ImageKey = "checked1" And Not (ChildNode.Tag = "server" Or ChildNode.Tag = "scanserver") Then
                            strActualServerName = ChildNode.Tag
                            strServerName = strActualServerName.Replace("*$^&@", "").Trim
                            If blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strActualServerName) AndAlso strActualServerName.StartsWith("*$^&@") AndAlso Not _collectedAccounts.ContainsKey(ChildNode.Text) Then
                                Dim objList As New List(Of String)
                                objList.Add(strServerName)
                                objList.Add(ChildNode.Parent.Text)
                                _collectedAccounts.Add(ChildNode.Text, objList)
                            End If
                        End If
                    End If
                    ' Every child is recursed into, checked or not. An exception in a child's
                    ' subtree is caught by that call, so its siblings are still visited.
                    SearchSharesSubNodesUsers1(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SearchSharesSubNodesUsers1")
        End Try
    End Sub

    Private Sub ClearSharedFolderPlaceholderSelection(ByVal e As System.Object, ByVal m As System.EventArgs) Handles PermissionsGrid.SelectionChanged
        Dim blnNeedCancel As Boolean
        Try
            ' If any selected row has the placeholder text in its first cell, the whole selection
            ' is cleared, including real rows selected with it. Errors are ignored.
            For Each item As DataGridViewRow In PermissionsGrid.SelectedRows
                If item.Cells(0).Value = "Click here to add shared folder" Then
                    blnNeedCancel = True
                End If
            Next
            If blnNeedCancel Then
                PermissionsGrid.ClearSelection()
            End If
        Catch exp As Exception
        End Try
    End Sub
    ''' <summary>Next is offered once a shared folder is added (Load leaves it disabled on step 1).</summary>
    Private Sub EnableNextOnFolderAdded(ByVal sender As Object, ByVal e As DataGridViewRowsAddedEventArgs) Handles PermissionsGrid.RowsAdded
        ' This runs on every RowsAdded event of PermissionsGrid, whatever added the rows.
        CancelButton.Enabled = True
    End Sub
    ''' <summary>
    ''' This follows the same rule as ClearSharedFolderPlaceholderSelection, using the accounts
    ''' grid's own placeholder text.
    ''' </summary>
    Private Sub ClearUserPlaceholderSelection(ByVal e As System.Object, ByVal m As System.EventArgs) Handles AccountsGrid.SelectionChanged
        Dim blnNeedCancel As Boolean
        Try
            For Each item As DataGridViewRow In AccountsGrid.SelectedRows
                If item.Cells(0).Value = "Click here to add user or group accounts" Then
                    blnNeedCancel = True
                End If
            Next
            If blnNeedCancel Then
                AccountsGrid.ClearSelection()
            End If
        Catch exp As Exception
        End Try
    End Sub

End Class
End Namespace
