' Handles the buttons and list events in the replace-permissions wizard that choose shared folders
' and accounts. Two share pickers fill a tree that CollectSelectedShares reads, with a flag that
' is true when _pathCollection was empty before the pick. Choosing a saved profile stores its
' shares in _shareDomains and starts the "AddProfileShares" process on objStatusUpdater.
' AddSharesFromProfile checks each share's path, domain and reachability before adding it to the
' grid and _pathCollection. A cancel during that work sets _enumerationPending, and later calls
' then return at once. The account list keeps one entry per name and moves the selection to a
' neighbour after each removal.
Imports NTFSSecurityManagementSuiteCommon
Imports System.IO
Imports Pelvera.Windows.Application.UI
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

    Private Sub cmdCmputerSharedFolder_Click(sender As Object, e As EventArgs)
        ' Any error in the steps below is ignored, and the next statement runs, so a failed step
        ' leaves the later ones to work on whatever state it left.
        On Error Resume Next
        Dim fileSet As DialogResult = DialogResult.None
        ReportHelpers.IsInputAlreadyGiven = True
        _searchInfo.IsPermissionsReport = True
        _evaluationLimitShown = False
        _searchInfo.ReportID = _permissionManagerInfo.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _permissionManagerInfo.ReportKey
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' Report keys 211, 213, 214 and 222 use object type 1 for the share dialog. Every other
        ' key, including 223 to 225 that take the user-share path below, uses type 2.
        If _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report211" Or _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = 1
        Else
            _searchInfo.EnumObjectType = 2
        End If
        frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        ' A Cancel result exits before anything is collected, so the grid and _pathCollection stay
        ' unchanged.
        fileSet = frmEnterpriseWithShares.ShowDialog()
        If (fileSet = Windows.Forms.DialogResult.Cancel) Then
            frmEnterpriseWithShares = Nothing
            Exit Sub
        End If
        Dim ishomecolcount As Boolean = False
        If _pathCollection.Count = 0 Then
            ishomecolcount = True
        Else
            ishomecolcount = False
        End If
        ' The tree is taken from the tab that is showing: tab 0 gives tvwEnterprise and any other
        ' tab gives ReportTreeView. The last argument is true only when no paths were collected
        ' before this pick.
        CollectSelectedShares(IIf(frmEnterpriseWithShares.MainTabs.SelectedIndex = 0, frmEnterpriseWithShares.tvwEnterprise, frmEnterpriseWithShares.ReportTreeView), False, ishomecolcount)
        frmEnterpriseWithShares = Nothing
        ' Input that comes from the program itself skips this step. Otherwise report keys 222 to
        ' 225 go through the per-user share input, and all other keys go through the server share
        ' input.
        If Not IsInputFromProgram Then
            If _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report223" Or _permissionManagerInfo.ReportKey = "Report224" Or _permissionManagerInfo.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()

            End If
        End If
        ' Cancel stays usable when the grid has rows or a shared folder is selected in it. Browse
        ' needs at least one row.
        CancelButton.Enabled = IIf(PermissionsGrid.Rows.Count > 0 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(PermissionsGrid) = True, True, False)
        BrowseButton.Enabled = IIf(PermissionsGrid.Rows.Count > 0, True, False)
    End Sub

    Private Sub mnuFAddSharedfolders_Click(sender As Object, e As EventArgs)
        Dim isHomeColCount As Boolean = False
        Dim fileSet As DialogResult = DialogResult.None
        On Error Resume Next
        _searchInfo.IsPermissionsReport = True
        _searchInfo.IsSearchReport = True
        _searchInfo.ReportID = REPORT_ID
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = REPORT_ID
        ' A loaded saved search passes its name as both the temporary and the search report name.
        ' Without one, only the temporary name is set, so SearchReportName keeps its earlier
        ' value.
        _searchInfo.IsSearchLoaded = IsSearchLoaded
        _searchInfo.ReferenceGridView = PermissionsGrid
        If (IsSearchLoaded = True) Then
            _searchInfo.TempReportName = SearchReportName
            _searchInfo.SearchReportName = SearchReportName
        Else
            _searchInfo.TempReportName = TempReportName
        End If
        ' The share selection dialog receives a text tag here, while the enterprise dialog above
        ' receives a number.
        _searchInfo.EnumObjectType = "Reports-Enumeration-Shares"
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        Dim objShareWindow As New frmShareFolderSelection()
        objShareWindow.OBJReportInfo = _searchInfo
        fileSet = objShareWindow.ShowDialog

        ' On OK the dialog's collection replaces _pathCollection, and the grid is cleared before
        ' the chosen tree is collected with False. The empty-collection flag is therefore computed
        ' from the new collection.
        If (fileSet = Windows.Forms.DialogResult.OK) Then
            _pathCollection = objShareWindow.colSharedFoldersInfo
            PermissionsGrid.Rows.Clear()
            If _pathCollection.Count = 0 Then
                isHomeColCount = True
            Else
                isHomeColCount = False
            End If
            CollectSelectedShares(objShareWindow.SharesTree, False, isHomeColCount)
        ElseIf fileSet = Windows.Forms.DialogResult.Cancel Then
            ' On Cancel the flag and the collect call, made with True, both see the collection
            ' from before the dialog. _pathCollection is replaced with the dialog's collection
            ' only afterwards, so this order decides which collection the flag describes.
            If _pathCollection.Count = 0 Then
                isHomeColCount = True
            Else
                isHomeColCount = False
            End If
            CollectSelectedShares(objShareWindow.SharesTree, True, isHomeColCount)
            _pathCollection = objShareWindow.colSharedFoldersInfo
        End If
    End Sub

    Private Sub cmdImportFolderUNCPathFromFile_Click(sender As Object, e As EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo ExceptionHandler
        ' Reuses the main form's open-file dialog, and the file name is reset so no earlier choice
        ' is offered again.
        With My.Forms.MainForm.dlgOpenFile
            .FileName = ""
            .Filter = "Text And CSV Documents (*.txt,*.csv)| *.txt;*.csv"
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                _importFilePath = My.Forms.MainForm.dlgOpenFile.FileName
                ' The import itself runs through the progress dialog controller. This form is
                ' passed as its data collector, with _importFilePath already set for it to read.
                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(_importFilePath) Then
                    mobjProcessingDialog = New ProgressDialogController
                    mobjProcessingDialog.DialogCaption = "Importing..."
                    mobjProcessingDialog.DataCollectorObject = Me
                    mobjProcessingDialog.ProgressDialog = ProgressDialog
                    mobjProcessingDialog.ShowDialog()
                End If
            Else
                Exit Sub
            End If
        End With
        Exit Sub
' Failures in the dialog or the import are logged with the error number and description rather
' than shown to the user.
ExceptionHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "cmdImportFolderUNCPathFromFile_Click")

    End Sub

    ''' <summary>
    ''' Removes the selected items and then reselects a neighbour so the user can keep removing. The
    ''' item now at the removed index is chosen, or the last item when that index is past the end.
    ''' For example, removing index 4 of 5 leaves 4 items, and 4 is not below 4, so index 3 is
    ''' selected.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        Dim iIdx As Integer
        iIdx = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each item As ListViewItem In lvFolder.SelectedItems
                    iIdx = item.Index
                    lvFolder.Items.Remove(item)
                    If lvFolder.Items.Count > 0 Then
                        If lvFolder.Items.Count > iIdx Then
                            lvFolder.Items(iIdx).Selected = True
                        Else
                            lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                        End If
                    End If
                Next
            Else
                ' When nothing is selected, nothing is removed and the last item is selected
                ' instead.
                If lvFolder.Items.Count > 0 Then
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            BrowseButton.Enabled = IIf(PermissionsGrid.Rows.Count > 0, True, False)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "RemoveListItem")
            ' After a failure the last item is selected, so the list still shows a selection.
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the selected profile changes. The placeholder "--Select a Profile--" and empty
    ''' text load nothing, but the button states are refreshed in every case.
    ''' </summary>
    Private Sub cboSavedUShareProfiiles_Click(sender As Object, e As EventArgs) Handles SourceComboBox.SelectedIndexChanged
        Dim dctUserAccounts As New List(Of ShareDomainWrapper)
        Try
            If (SourceComboBox.Items.Count > 0 AndAlso SourceComboBox.Text.ToString() <> "--Select a Profile--" AndAlso SourceComboBox.Text.ToString() <> "") Then
                ' The saved share list for the profile is filled into dctUserAccounts and kept in
                ' _shareDomains for the background process started next.
                ReportHelpers.GetSavedShareFolders(SourceComboBox.Text, dctUserAccounts)
                _shareDomains = dctUserAccounts
                objStatusUpdater.StartProcess(Nothing, "AddProfileShares", Nothing)
            End If
            UpdateButtonStates()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "cboSavedUShareProfiiles")
        End Try

    End Sub


    ''' <summary>
    ''' Adds one grid row per account that is not already in the grid. Column 1 takes the first
    ''' stored value and the row Tag takes the second, so each account needs at least two values. A
    ''' shorter list raises an error that is caught and logged, and the remaining accounts are then
    ''' skipped.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As DataGridView, dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim intIndex As Integer
        Try
            If dctUserAccounts.Keys.Count > 0 Then
                For Each tmpAccount As String In dctUserAccounts.Keys
                    Dim sAccount As String = tmpAccount
                    Dim slstValues As New List(Of String)()
                    ' TryGetValue replaces the empty list created above with the stored list for
                    ' this key.
                    dctUserAccounts.TryGetValue(sAccount, slstValues)
                    If Not ReportHelpers.ListItemPresentBR(objListView, sAccount) Then
                        ' Calls from another thread are marshalled to the UI thread with Invoke.
                        ' The lambda captures this iteration's account name and values.
                        If (objListView.InvokeRequired) Then
                            Dim objGrid As DataGridView = objListView
                            Me.Invoke(New MethodInvoker(Sub()
                                                            intIndex = objGrid.Rows.Add
                                                            objGrid.Rows(intIndex).Cells(0).Value = sAccount
                                                            objGrid.Rows(intIndex).Cells(1).Value = slstValues(0).ToString()
                                                            ' Column 2 is drawn as a blue, underlined "Remove"
                                                            ' link in 9-point Tahoma.
                                                            objGrid.Rows(intIndex).Cells(2).Value = "Remove"
                                                            objGrid.Rows(intIndex).Cells(2).Style.ForeColor = Color.Blue
                                                            objGrid.Rows(intIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                            objGrid.Rows(intIndex).Tag = slstValues(1).ToString()
                                                            objGrid.ClearSelection()
                                                        End Sub))
                        Else
                            intIndex = objListView.Rows.Add
                            objListView.Rows(intIndex).Cells(0).Value = sAccount
                            objListView.Rows(intIndex).Cells(1).Value = slstValues(0).ToString()
                            objListView.Rows(intIndex).Cells(2).Value = "Remove"
                            objListView.Rows(intIndex).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows(intIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            objListView.Rows(intIndex).Tag = slstValues(1).ToString()
                            objListView.ClearSelection()
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddAccountFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the shares of a saved profile into the grid. Computers whose domain lookup fails are
    ''' kept in arrArrayList, so their other shares are skipped without a second lookup or message.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As DataGridView, dctUserAccounts As List(Of ShareDomainWrapper))

        Dim strShareComputerName As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim colADSearchResult As Object = Nothing
        Dim strDomainServerName As String = String.Empty
        Dim strError As String = String.Empty
        Dim arrArrayList As New List(Of String)
        Dim gblnCancel As Boolean
        Dim strShareComputerDomainName As String = ""

        Try
            ' After a cancel, _enumerationPending stays true, and every later call returns here
            ' without loading anything.
            If _enumerationPending = True Then Exit Sub
            If dctUserAccounts.Count > 0 Then
                _evaluationLimitShown = False

                For Each entry As ShareDomainWrapper In dctUserAccounts
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile")
                    strShareName = entry.SharePath
                    _evaluationLimitShown = False
                    ' One trailing backslash is dropped before checks, so "\\srv\share\" is tested
                    ' as "\\srv\share".
                    If Microsoft.VisualBasic.Right(strShareName, 1) = "\" Then
                        strShareName = Mid(strShareName, 1, Len(strShareName) - 1)
                    End If
                    ' One malformed UNC path stops the whole profile load, not just this entry,
                    ' and resets the profile box to its placeholder.
                    If (ReportHelpers.IsValidUNCPath(strShareName) = False) Then
                        MsgBox("The shared folder/file UNC path is incorrect.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                        SourceComboBox.Text = "--Select a Profile--"
                        Exit Sub
                    End If
                    ' Shares already present in the grid are skipped.
                    If Not ReportHelpers.ListItemPresentBR(PermissionsGrid, strShareName) Then
                        strShareComputerDomainName = String.Empty
                        strDomainServerName = String.Empty
                        ' This lookup runs only when mGlob.GB_FullVersion is false, and the lookup
                        ' at 259 repeats it for every edition. A computer already in arrArrayList
                        ' is not looked up again.
                        If Not mGlob.GB_FullVersion AndAlso NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strShareName, strShareComputerName) AndAlso Not arrArrayList.Contains(strShareComputerName) Then
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strShareComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strShareComputerDomainName, strDomainServerName, colADSearchResult) Then
                                ' A lookup that succeeds but gives an empty domain skips this
                                ' share only. The computer is not recorded, so its next share is
                                ' looked up again.
                                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strShareComputerDomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    SourceComboBox.Text = "--Select a Profile--"
                                    Continue For
                                End If
                            Else
                                strError = "An unknown error occurred."

                                If (Not IsNothing(colADSearchResult)) Then
                                    ' When the lookup returns a result collection, its second
                                    ' element becomes the error text shown to the user.
                                    strError = colADSearchResult(1)
                                    colADSearchResult = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine _
                                    & vbNewLine & "The following error occurred while connecting to " & Trim(strShareComputerName) & ":" _
                                    & vbNewLine & strError, vbExclamation + vbOKOnly, mVariables.GStr_MsgCap)
                                SourceComboBox.Text = "--Select a Profile--"
                                ' The failing computer is recorded so later shares on it are
                                ' passed over by the check at 281.
                                arrArrayList.Add(strShareComputerName)
                                Continue For
                            End If
                        End If
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strShareName, strShareComputerName) AndAlso Not arrArrayList.Contains(strShareComputerName) Then
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strShareComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strShareComputerDomainName, strDomainServerName, colADSearchResult) Then
                                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strShareComputerDomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    SourceComboBox.Text = "--Select a Profile--"
                                    Continue For
                                End If
                            Else
                                strError = "An unknown error occurred."

                                If (Not IsNothing(colADSearchResult)) Then
                                    strError = colADSearchResult(1)
                                    colADSearchResult = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine _
                                    & vbNewLine & "The following error occurred while connecting to " & Trim(strShareComputerName) & ":" _
                                    & vbNewLine & strError, vbExclamation + vbOKOnly, mVariables.GStr_MsgCap)
                                SourceComboBox.Text = "--Select a Profile--"
                                arrArrayList.Add(strShareComputerName)
                                Continue For
                            End If
                        End If
                        ' Only shares whose computer did not fail a lookup get this far. The path
                        ' must exist as a directory or a file, or an "Unable to access" message is
                        ' shown and the entry is skipped.
                        If Not arrArrayList.Contains(strShareComputerName) Then
                            If _pathCollection Is Nothing Then _pathCollection = New Collection
                            If Directory.Exists(strShareName) = False And File.Exists(strShareName) = False Then
                                MsgBox("Unable to access """ & strShareName & """", vbExclamation, mVariables.GStr_MsgCap)
                            Else
                                ' The entry's original SharePath is passed here, not the trimmed
                                ' name. A cancel reported through gblnCancel stops the loop and
                                ' marks enumeration as pending.
                                AddSharedFolderToGridAndCollection(objListView, entry.SharePath, _pathCollection, entry.DomainName, gblnCancel)
                                If gblnCancel = True Then
                                    _enumerationPending = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddSharesFromProfile")
        End Try
    End Sub
    ''' <summary>
    ''' Copies each source item whose text is missing from the destination, together with the text
    ''' and tag of the source's column 1. A freshly added item has only one subitem, so the Insert
    ''' branch is the one normally taken. Source items need at least two subitems.
    ''' </summary>
    Private Sub AddNewItem(ByRef objSourceListView As ListView, ByRef objDestinationListView As ListView)
        Dim newItem As New ListViewItem
        Dim strAccount As String = String.Empty
        Dim strTagVal As String = String.Empty
        Try
            For Each lviListItem As ListViewItem In objSourceListView.Items
                If ReportHelpers.ListItemPresent(objDestinationListView, lviListItem.Text) = False Then
                    newItem = objDestinationListView.Items.Add(lviListItem.Text, lviListItem.Text, "")
                    If newItem.SubItems.Count > 2 Then
                        strAccount = lviListItem.SubItems(1).Text
                        strTagVal = lviListItem.SubItems(1).Tag
                        newItem.SubItems.Item(0).Text = strAccount
                        newItem.SubItems.Item(0).Tag = strTagVal
                    Else
                        Dim objSubItem As New ListViewItem.ListViewSubItem()
                        strAccount = lviListItem.SubItems(1).Text
                        objSubItem.Text = strAccount
                        objSubItem.Tag = lviListItem.SubItems(1).Tag
                        newItem.SubItems.Insert(1, objSubItem)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AllSelectedEnumAccounts")
        End Try

    End Sub

    ''' <summary>
    ''' The index must be valid for the list, or RemoveAt throws.
    ''' </summary>
    Private Sub RemoveRecentItem(ByRef objListView As ListView, ByRef intListIndex As Integer)
        objListView.Items.RemoveAt(intListIndex)
    End Sub

    ''' <summary>
    ''' A list with exactly one account disables the editing controls, while zero or several
    ''' accounts enable them. Browse is enabled in both cases.
    ''' </summary>
    Private Sub EnableDisableAccountControls()
        If AccountListView.Items.Count = 1 Then
            RemoveAccountButton.Enabled = False
            AccountTextBox.Enabled = False
            ResetButton.Enabled = False
            FolderLabel.Enabled = False
            BrowseButton.Enabled = True
        Else
            RemoveAccountButton.Enabled = True
            AccountTextBox.Enabled = True
            ResetButton.Enabled = True
            FolderLabel.Enabled = True
            BrowseButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on RemoveAccountButton clicks and adds the typed account. blnValidAccount starts as
    ''' False, so empty text ends in the invalid-account message. "Everyone", in any letter case, is
    ''' accepted without the name check.
    ''' </summary>
    Private Sub cmdAddAccounts_Click(sender As Object, e As EventArgs) Handles RemoveAccountButton.Click
        Dim mstrButton As DialogResult
        Dim strAccount As String = String.Empty
        Dim blnValidAccount As Boolean
        strAccount = Trim(AccountTextBox.Text)
        If Not String.IsNullOrEmpty(strAccount) Then
            If Not String.Equals("Everyone", strAccount, StringComparison.InvariantCultureIgnoreCase) Then
                blnValidAccount = IsValidAccountName(strAccount)
            Else
                blnValidAccount = True
            End If
        End If
        If blnValidAccount = True Then
            ' With zero or several accounts, a new name is added unless already listed, using its
            ' lowercase form as the key. With exactly one account, the user is asked whether to
            ' replace it instead of adding a second.
            If AccountListView.Items.Count <> 1 Then
                If ReportHelpers.ListItemPresent(AccountListView, strAccount) = False Then
                    AccountListView.Items.Add(LCase(strAccount), strAccount, "")
                    AccountTextBox.Text = String.Empty
                End If
            Else
                mstrButton = MessageBox.Show("Do you want to replace the existing account in the list?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                If mstrButton = Windows.Forms.DialogResult.Yes Then
                    AccountListView.Items.Clear()
                    AccountListView.Items.Add(LCase(strAccount), strAccount, "")
                    AccountTextBox.Text = String.Empty
                End If
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' The first item is deselected after every attempt, so no account stays selected.
        If AccountListView.Items.Count > 0 Then
            AccountListView.Items(0).Selected = False
        End If
        If AccountTextBox.Enabled = True Then
            AccountTextBox.Focus()
        End If

    End Sub
    ''' <summary>
    ''' Runs on ClearFolderButton clicks. It removes the selected accounts and reselects a
    ''' neighbour, the item at the removed index or the last item, the same way RemoveListItem does.
    ''' With no selection, the last account is only selected.
    ''' </summary>
    Private Sub cmdRemoveAccounts_Click(sender As Object, e As EventArgs) Handles ClearFolderButton.Click
        Dim iIdx As Integer
        iIdx = 0
        Try
            If AccountListView.Items.Count > 0 Then
                If AccountListView.SelectedItems.Count > 0 Then
                    For Each item As ListViewItem In AccountListView.SelectedItems
                        iIdx = item.Index
                        RemoveRecentItem(AccountListView, item.Index)
                        If AccountListView.Items.Count > 0 Then
                            If AccountListView.Items.Count > iIdx Then
                                AccountListView.Items(iIdx).Selected = True
                            Else
                                AccountListView.Items(AccountListView.Items.Count - 1).Selected = True
                            End If
                        End If
                    Next
                Else
                    If AccountListView.Items.Count > 0 Then
                        AccountListView.Items(AccountListView.Items.Count - 1).Selected = True
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "cmdRemoveAccounts.Click")
        End Try
    End Sub

End Class
End Namespace
