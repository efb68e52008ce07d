' Gathers shared folders that the user picks in a server tree, or that a saved scan profile lists,
' into the wizard's share grid, and handles the wizard's remove, add-account and close buttons.
' SearchSharesSubNodes walks the tree recursively: it records marker-tagged share nodes in
' _collectedFolders and sends checked ones to AddCollectedSharedFolderToGrid. A "ShareList" node
' instead loads the profile's shares through AddSharesFromProfile, which checks each path and its
' computer's domain before adding a row. In evaluation mode, both adders stop at five folders and
' show the limit message once, until _evaluationLimitShown is reset. _isBusy, once set by a
' reached limit, makes later profile loads return at once.
#Region " Imports "
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManageSharePermissionWizard
    Inherits System.Windows.Forms.Form

#Region " Class Variables "

#End Region

    ''' <summary>
    ''' Visits PresentNode and then every descendant depth-first, calling itself once per child. A
    ''' node takes part only when its Tag is not "server" or "scanserver". Share nodes are those
    ''' whose Tag starts with the marker prefix, and their lowercased Text serves as the collection
    ''' key. blnCollect controls whether share nodes are recorded in _collectedFolders, and
    ''' blnIsCancelled suppresses every grid and profile addition while still letting the walk and
    ''' the collection run. Any exception is logged and ends the whole walk, including for the
    ''' remaining siblings.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim lstrText As String = String.Empty
        Dim str2 As String = String.Empty
        Dim lblnIncludeSubFolders As Boolean = False
        Dim lintSubFolderLevel As Integer = 0
        Dim objLoParams As New List(Of ShareDomainWrapper)()
        Dim childNode As TreeNode
        Try
            ' A checked share node is recorded only when blnCollect is set. The Contains check
            ' comes before Add because a Visual Basic Collection raises an error on a duplicate
            ' key.
            If (Not PresentNode Is Nothing) And (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                str2 = CStr(PresentNode.Tag)
                If blnCollect Then
                    If Not String.IsNullOrEmpty(str2) Then
                        If str2.StartsWith("*$^&@") Then
                            Dim objSharedFolderInfo As New SharedFolderInfo
                            objSharedFolderInfo.SharedFolderName = PresentNode.Text
                            lblnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                            lintSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                            If Not _collectedFolders.Contains(LCase(PresentNode.Text)) Then
                                _collectedFolders.Add(objSharedFolderInfo, LCase(PresentNode.Text))
                            End If
                            objSharedFolderInfo = Nothing
                        End If
                    End If
                End If
            End If
            ' lstrText stays empty unless the node is checked, so the grid and profile branches
            ' below act only on checked nodes.
            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                lstrText = CStr(PresentNode.Tag)
            End If

            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(lstrText) AndAlso lstrText.StartsWith("*$^&@") Then
                    ' The display parent depends on the tree shape. If the grandparent's Tag is
                    ' "WKC", "DC" or "SERVER", the great-grandparent's Text is used. Otherwise the
                    ' grandparent's own Text is used. For example, share → grandparent tagged "DC"
                    ' → great-grandparent "CORP" gives "CORP".
                    If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER" Then
                        AddCollectedSharedFolderToGrid(_shareFoldersGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                    Else
                        AddCollectedSharedFolderToGrid(_shareFoldersGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If
                ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(lstrText) AndAlso PresentNode.Tag = "ShareList" Then
                    ReportHelpers.GetSavedShareFolders(PresentNode.Text, objLoParams)
                    _savedShareFolders = objLoParams
                    AddSharesFromProfile(_shareFoldersGrid, objLoParams)
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                ' Children are handled here and then again as PresentNode in the recursive call.
                ' The Contains check and the ListItemPresentBR test inside
                ' AddCollectedSharedFolderToGrid are what stop a second entry from being added.
                For Each childNode In PresentNode.Nodes

                    If Not childNode Is Nothing Then
                        str2 = String.Empty
                        str2 = CStr(childNode.Tag)
                        ' Unlike the PresentNode branch, child share nodes are collected whether
                        ' or not they are checked, and _collectedFolders is created on first use
                        ' here.
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(str2) Then
                                If str2.StartsWith("*$^&@") Then
                                    Dim objSharedFolderInfo As New SharedFolderInfo
                                    objSharedFolderInfo.SharedFolderName = childNode.Text
                                    lblnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                                    lintSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                                    If _collectedFolders Is Nothing Then
                                        _collectedFolders = New Collection()
                                    End If
                                    If Not _collectedFolders.Contains(LCase(childNode.Text)) Then
                                        _collectedFolders.Add(objSharedFolderInfo, LCase(childNode.Text))
                                    End If
                                    objSharedFolderInfo = Nothing
                                End If
                            End If
                        End If
                        lstrText = String.Empty
                        ' Only checked child share nodes reach the grid, using the same
                        ' grandparent and great-grandparent rule as above.
                        If (childNode.ImageKey = "checked1") And Not (childNode.Tag = "server" Or childNode.Tag = "scanserver") Then
                            lstrText = CStr(childNode.Tag)
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(lstrText) AndAlso lstrText.StartsWith("*$^&@") Then
                                    If childNode.Parent.Parent.Tag = "WKC" Or childNode.Parent.Parent.Tag = "DC" Or childNode.Parent.Parent.Tag = "SERVER" Then
                                        AddCollectedSharedFolderToGrid(_shareFoldersGrid, childNode.Text, childNode.Parent.Parent.Parent.Text)
                                    Else
                                        AddCollectedSharedFolderToGrid(_shareFoldersGrid, childNode.Text, childNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Call SearchSharesSubNodes(childNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds each share in the profile list to objListView after normalising and checking it. The
    ''' path loses one trailing backslash, must pass the UNC check, and must have fewer than five
    ''' backslash-separated parts. A share already in the grid is skipped. Its computer's domain
    ''' must resolve, and the path must exist as a directory or a file. An invalid UNC path ends the
    ''' whole load, while the other failures skip only that share. The method returns at once when
    ''' _isBusy is set.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As System.Windows.Forms.DataGridView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))
        Dim lblnLimitReached As Boolean
        Try

            Dim lstrcomputerName As String = String.Empty
            Dim lblnComputerAccount As Object = Nothing
            Dim lstrerrormesg As String = String.Empty
            Dim lstrprevdomain As String
            Dim lstrprevuser As String
            Dim larrdct As New List(Of String)

            If _isBusy Then Return

            If dctUserAccounts.Count > 0 Then
                ' The once-only evaluation-limit message is rearmed for this load, and again
                ' before every share.
                _evaluationLimitShown = False

                For Each lItem As ShareDomainWrapper In dctUserAccounts

                    statusupdater.OnProcessStatusUpdate("Loading shares from the Scan profile")
                    Dim lstrSharedFolder As String = lItem.SharePath
                    _evaluationLimitShown = False
                    ' For example, "\\srv\data\" becomes "\\srv\data", so the existence test and
                    ' the duplicate test see the same form of the path that the grid holds.
                    If Strings.Right(lstrSharedFolder, 1) = "\" Then
                        lstrSharedFolder = Mid(lstrSharedFolder, 1, Len(lstrSharedFolder) - 1)
                    End If
                    If Not ReportHelpers.IsValidUNCPath(lstrSharedFolder) Then
                        ' When called off the UI thread, the message is marshalled through
                        ' ShowInvalidSharePathMessage. The method returns either way, so the
                        ' shares after this one are not loaded.
                        If Me.InvokeRequired Then
                            Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf ShowInvalidSharePathMessage))
                        Else
                            MsgBox("The share UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        End If
                        Return
                    End If
                    Dim larr() As String
                    larr = lstrSharedFolder.Split(New Char() {"\"c})
                    ' Splitting "\\srv\data" on backslashes gives "", "", "srv", "data", which is
                    ' four parts. A fifth part means the path goes below the share level, for
                    ' example "\\srv\data\sub".
                    If larr.Length >= 5 Then
                        MsgBox("The share UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Else
                        If ListItemPresentBR(_shareFoldersGrid, lstrSharedFolder) Then
                            Continue For
                        End If


                        ' The domain and user outputs are cleared for each share, so the
                        ' empty-domain test below checks only this lookup's result.
                        lstrprevdomain = String.Empty
                        lstrprevuser = String.Empty

                        ' In a non-full version, the domain lookup runs here and then again in the
                        ' block below, unless this block has already put the computer on the
                        ' failed list.
                        If Not GB_FullVersion Then
                            If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(lstrSharedFolder, lstrcomputerName)) Then
                                If (Not larrdct.Contains(lstrcomputerName)) Then
                                    ' larrdct holds computers whose domain lookup failed. Once a
                                    ' computer is listed, its later shares skip the lookup and are
                                    ' then left out by the check further down, so its error
                                    ' message is shown only once.
                                    If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(lstrcomputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), lstrprevdomain, lstrprevuser, lblnComputerAccount)) Then
                                        If (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(lstrprevdomain)) Then

                                        Else
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            Continue For
                                        End If
                                    Else
                                        lstrerrormesg = "An unknown error occurred."
                                        ' On failure, lblnComputerAccount may come back holding
                                        ' error details. Its element at index 1 is shown as the
                                        ' message, and otherwise a generic text is used.
                                        If Not IsNothing(lblnComputerAccount) Then
                                            lstrerrormesg = lblnComputerAccount(1)
                                            lblnComputerAccount = Nothing
                                        End If
                                        MsgBox("Unable to determine domain name to which the computer belongs." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "The following error occurred while connecting to " + Trim(lstrcomputerName) + ":" + Chr(13) + Chr(10) + lstrerrormesg, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        larrdct.Add(lstrcomputerName)
                                        Continue For
                                    End If


                                End If
                            End If
                        End If

                        ' The lookup result feeds both the empty-domain test and the
                        ' failed-computer list. A lookup that succeeds but returns an empty domain
                        ' skips this share without listing the computer.
                        If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(lstrSharedFolder, lstrcomputerName)) Then
                            If (Not larrdct.Contains(lstrcomputerName)) Then
                                If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(lstrcomputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), lstrprevdomain, lstrprevuser, lblnComputerAccount)) Then
                                    If (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(lstrprevdomain)) Then

                                    Else
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        Continue For
                                    End If

                                Else
                                    lstrerrormesg = "An unknown error occurred."
                                    If Not IsNothing(lblnComputerAccount) Then
                                        lstrerrormesg = lblnComputerAccount(1)
                                        lblnComputerAccount = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "The following error occurred while connecting to " + Trim(lstrcomputerName) + ":" + Chr(13) + Chr(10) + lstrerrormesg, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    larrdct.Add(lstrcomputerName)
                                    Continue For
                                End If


                            End If
                        End If

                        ' Shares on a computer from the failed list are dropped here.
                        If Not larrdct.Contains(lstrcomputerName) Then

                            If _collectedFolders Is Nothing Then
                                _collectedFolders = New Collection()
                            End If

                            ' A path that exists neither as a directory nor as a file gets a
                            ' message and no row, and the load goes on with the next share.
                            If Not Directory.Exists(lstrSharedFolder) And Not File.Exists(lstrSharedFolder) Then
                                MsgBox("Unable to access " & Chr(34) & lstrSharedFolder & Chr(34), MsgBoxStyle.Exclamation, GStr_MsgCap)

                            Else

                                ' lItem.SharePath is passed as stored, with its trailing backslash
                                ' if it had one, along with the profile's domain name.
                                AddSharedFolderRow(objListView, lItem.SharePath, _collectedFolders, lItem.DomainName, lblnLimitReached)

                                ' A reached limit sets _isBusy and stops the load. Because of the
                                ' guard at the top, every later call of this method then returns
                                ' without adding anything.
                                If lblnLimitReached Then
                                    _isBusy = True : Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharesFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a folder to a ListView keyed by its lowercased name, unless that key already exists.
    ''' strParentName is passed as the third argument of Items.Add, which is the item's image key.
    ''' SharedFolderInfo supplies the include-subfolders flag and the depth, which fill two
    ''' sub-items, and the new item is checked. In evaluation mode, at most five items are allowed,
    ''' and the sixth attempt shows the limit message once.
    ''' </summary>
    Private Sub AddCollectedSharedFolderToListView(ByRef objListView As ListView, ByRef strSharedFolder As String, ByVal strParentName As String)
        Try
            ' The evaluation state is re-read on every call, so the limit follows the current
            ' edition setting.
            If gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                _isEvaluationLimited = True
            Else
                _isEvaluationLimited = False
            End If
            If Not objListView Is Nothing Then
                Err.Clear()
                Dim lblnIncludeSubFolders As Boolean
                Dim lintSubFolderLevel As Short
                Dim lItem As ListViewItem = objListView.Items(LCase(strSharedFolder))
                If lItem Is Nothing Then
                    Dim objSharedFolderInfo As SharedFolderInfo
                    If Not _isEvaluationLimited Then
                        lItem = objListView.Items.Add(LCase(strSharedFolder), strSharedFolder, strParentName)
                        Err.Clear()
                        objSharedFolderInfo = New SharedFolderInfo
                        objSharedFolderInfo.SharedFolderName = strSharedFolder
                        lblnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                        lintSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                        objSharedFolderInfo = Nothing
                        ' A new item has one sub-item, its own text, so Insert(1) adds the flag
                        ' column and then Insert(2) adds the depth column. A depth of 0 is shown
                        ' as "All", and any other depth as its number, for example 3 shows as "3".
                        If lItem.SubItems.Count > 1 Then
                            lItem.SubItems(0).Text = CStr(lblnIncludeSubFolders)
                        Else
                            lItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(lblnIncludeSubFolders)))
                        End If
                        If lintSubFolderLevel = 0 Then
                            If lItem.SubItems.Count > 2 Then
                                lItem.SubItems(1).Text = "All"
                            Else
                                lItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        ElseIf lItem.SubItems.Count > 2 Then
                            lItem.SubItems(1).Text = CStr(lintSubFolderLevel)
                        Else
                            lItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(lintSubFolderLevel)))
                        End If
                        lItem.Checked = True
                    ElseIf objListView.Items.Count < 5 Then
                        lItem = objListView.Items.Add(LCase(strSharedFolder), strSharedFolder, strParentName)
                        Err.Clear()
                        objSharedFolderInfo = New SharedFolderInfo
                        objSharedFolderInfo.SharedFolderName = strSharedFolder
                        lblnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                        lintSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                        objSharedFolderInfo = Nothing
                        If lItem.SubItems.Count > 1 Then
                            lItem.SubItems(0).Text = CStr(lblnIncludeSubFolders)
                        Else
                            lItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(lblnIncludeSubFolders)))
                        End If
                        If lintSubFolderLevel = 0 Then
                            If lItem.SubItems.Count > 2 Then
                                lItem.SubItems(1).Text = "All"
                            Else
                                lItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        ElseIf lItem.SubItems.Count > 2 Then
                            lItem.SubItems(1).Text = CStr(lintSubFolderLevel)
                        Else
                            lItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(lintSubFolderLevel)))
                        End If
                        lItem.Checked = True
                    ElseIf Not _evaluationLimitShown Then
                        _evaluationLimitShown = True
                        MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, GStr_MsgCap)
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Appends a grid row for a folder that ListItemPresentBR does not already find. Column 0 holds
    ''' the path and column 1 holds a blue, underlined "Remove" text, while the row's Tag holds
    ''' strParentName. The row is added through the grid's Invoke when the caller is on another
    ''' thread. In evaluation mode, a row is added only while the row count minus one is below five,
    ''' and the limit message is shown once after that.
    ''' </summary>
    Private Sub AddCollectedSharedFolderToGrid(ByRef objGrid As DataGridView, ByRef strSharedFolder As String, ByVal strParentName As String)
        Dim lblnIncludeSubFolders As Boolean
        Dim lintSubFolderLevel As Short
        Dim larr() As String = Nothing
        Try
            Dim lintRowIndex As Integer
            Dim lobjGrid As DataGridView
            Dim lstrFolder As String
            ' The evaluation flag is refreshed on each call from the global edition type.
            If gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                _isEvaluationLimited = True
            Else
                _isEvaluationLimited = False
            End If
            If Not objGrid Is Nothing Then
                Err.Clear()
                If Not ListItemPresentBR(objGrid, strSharedFolder) AndAlso larr Is Nothing Then
                    Dim objSharedFolderInfo As SharedFolderInfo
                    If Not _isEvaluationLimited Then
                        Err.Clear()
                        objSharedFolderInfo = New SharedFolderInfo
                        objSharedFolderInfo.SharedFolderName = strSharedFolder
                        lblnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                        lintSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                        objSharedFolderInfo = Nothing
                        ' Visual Basic does not allow ByRef parameters inside a lambda, so the
                        ' grid and the folder are copied into locals first. strParentName is ByVal
                        ' and can be used directly. Invoke runs the row creation on the grid's
                        ' thread and waits for it to finish.
                        If objGrid.InvokeRequired Then
                            lobjGrid = objGrid
                            lstrFolder = strSharedFolder
                            objGrid.Invoke(New MethodInvoker(Sub()
                                                                 lintRowIndex = lobjGrid.Rows.Add()
                                                                 lobjGrid.Rows(lintRowIndex).Cells(0).Value = lstrFolder
                                                                 lobjGrid.Rows(lintRowIndex).Cells(1).Value = "Remove"
                                                                 lobjGrid.Rows(lintRowIndex).Cells(1).Style.ForeColor = Color.Blue
                                                                 lobjGrid.Rows(lintRowIndex).Cells(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                 lobjGrid.Rows(lintRowIndex).Tag = strParentName
                                                             End Sub))
                        Else
                            lintRowIndex = objGrid.Rows.Add()
                            objGrid.Rows(lintRowIndex).Cells(0).Value = strSharedFolder
                            objGrid.Rows(lintRowIndex).Cells(1).Value = "Remove"
                            objGrid.Rows(lintRowIndex).Cells(1).Style.ForeColor = Color.Blue
                            objGrid.Rows(lintRowIndex).Cells(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            objGrid.Rows(lintRowIndex).Tag = strParentName
                        End If
                    Else
                        ' One is subtracted from Rows.Count before the comparison. With five rows,
                        ' lintRowCount is 4 and one more row is still added, while with six rows
                        ' the limit branch runs. This branch adds the row directly, without the
                        ' Invoke used above.
                        Dim lintRowCount As Integer = objGrid.Rows.Count - 1
                        If lintRowCount < 5 Then
                            Err.Clear()
                            objSharedFolderInfo = New SharedFolderInfo
                            objSharedFolderInfo.SharedFolderName = strSharedFolder
                            lblnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                            lintSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                            objSharedFolderInfo = Nothing
                            lintRowIndex = objGrid.Rows.Add()
                            objGrid.Rows(lintRowIndex).Cells(0).Value = strSharedFolder
                            objGrid.Rows(lintRowIndex).Cells(1).Value = "Remove"
                            objGrid.Rows(lintRowIndex).Cells(1).Style.ForeColor = Color.Blue
                            objGrid.Rows(lintRowIndex).Cells(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            objGrid.Rows(lintRowIndex).Tag = strParentName
                        ElseIf Not _evaluationLimitShown Then
                            _evaluationLimitShown = True
                            MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, GStr_MsgCap)
                            Exit Sub
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedSharedFolderToListview")
        End Try
    End Sub


#Region " Events"

    ''' <summary>
    ''' Closes the wizard only after the user confirms, and sets DialogResult to Cancel so the
    ''' caller sees the wizard as abandoned.
    ''' </summary>
    Private Sub ConfirmClose(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Dim msgresult As DialogResult = MessageBox.Show("Are you sure you want to close the Share Permissions wizard?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If msgresult = Windows.Forms.DialogResult.Yes Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' After removing rows, cmdNext stays enabled only while lvwFolders still has items.
    ''' </summary>
    Private Sub OnRemoveFolderClick(ByVal sender As Object, ByVal e As EventArgs) Handles _browseButton2.Click
        RemoveListItem(lvwFolders)
        cmdNext.Enabled = (lvwFolders.Items.Count > 0)
    End Sub

    ''' <summary>
    ''' Removes each selected item and then selects the item that moved into its index, or the last
    ''' item if the removed one was at the end. With nothing selected, the last item is selected and
    ''' nothing is removed. On an error, the error is logged and the last item is selected.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        Dim lintSelIndex As Integer = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each lItem As ListViewItem In lvFolder.SelectedItems
                    lintSelIndex = lItem.Index
                    lvFolder.Items.Remove(lItem)
                    If lvFolder.Items.Count > 0 Then
                        If lvFolder.Items.Count > lintSelIndex Then
                            lvFolder.Items(lintSelIndex).Selected = True
                        Else
                            lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                        End If
                    End If
                Next
            Else
                If lvFolder.Items.Count > 0 Then
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            ' The remove button's state follows the item count of lvwFolders, not of the list
            ' passed in.
            _browseButton2.Enabled = (lvwFolders.Items.Count > 0)
        Catch excp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveListItem")
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds the trimmed account name from _accountFilterBox to _selectedAccountsView, keyed by its
    ''' lowercased form. "Everyone", in any letter case, is accepted without validation. Any other
    ''' name must pass IsValidAccountName. Empty text leaves lblnValidUser False and shows the
    ''' format message.
    ''' </summary>
    Private Sub OnAddAccountClick(ByVal sender As Object, ByVal e As EventArgs) Handles _clearSelectionButton.Click
        Dim lblnValidUser As Boolean
        Dim lstrUserName As String = String.Empty

        lstrUserName = Trim(_accountFilterBox.Text)

        If Not String.IsNullOrEmpty(lstrUserName) Then
            If String.Equals("Everyone", lstrUserName, StringComparison.InvariantCultureIgnoreCase) = False Then
                lblnValidUser = IsValidAccountName(lstrUserName)
            Else
                lblnValidUser = True
            End If
        End If

        If lblnValidUser = True Then
            ' A name already in the list is reported and not added, and the text box keeps its
            ' text in that case.
            If (Not (ReportHelpers.ListItemPresent(_selectedAccountsView, lstrUserName))) Then
                _selectedAccountsView.Items.Add(LCase(lstrUserName), lstrUserName, "")
                _accountFilterBox.Text = String.Empty
            Else
                MessageBox.Show(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(lstrUserName) + " already exists in the list.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' The first item is deselected and focus goes back to the text box, so the user can type
        ' the next account.
        If _selectedAccountsView.Items.Count > 0 Then
            _selectedAccountsView.Items(0).Selected = False
        End If

        If _accountFilterBox.Enabled = True Then
            _accountFilterBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected accounts from _selectedAccountsView, each time moving the selection to
    ''' the same index or to the last item. With nothing selected, it only selects the last item.
    ''' </summary>
    Private Sub OnRemoveMultipleClick(ByVal sender As Object, ByVal e As EventArgs) Handles _loadAccountsButton.Click
        Dim lintSelIndex As Integer = 0

        Try
            If _selectedAccountsView.Items.Count > 0 Then
                If _selectedAccountsView.SelectedItems.Count > 0 Then
                    For Each lItem As ListViewItem In _selectedAccountsView.SelectedItems
                        lintSelIndex = lItem.Index
                        RemoveListViewItemAt(_selectedAccountsView, lItem.Index)
                        If _selectedAccountsView.Items.Count > 0 Then
                            If _selectedAccountsView.Items.Count > lintSelIndex Then
                                _selectedAccountsView.Items(lintSelIndex).Selected = True
                            Else
                                _selectedAccountsView.Items(_selectedAccountsView.Items.Count - 1).Selected = True
                            End If
                        End If
                    Next
                Else
                    If _selectedAccountsView.Items.Count > 0 Then
                        _selectedAccountsView.Items(_selectedAccountsView.Items.Count - 1).Selected = True
                    End If
                End If

            End If
        Catch excp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRemovemultiple.Click")
        End Try

    End Sub

    ''' <summary>
    ''' Removes the item at intIndex, which the caller takes from the selected item's current Index.
    ''' </summary>
    Private Sub RemoveListViewItemAt(ByRef lvList As ListView, ByRef intIndex As Integer)
        lvList.Items.RemoveAt(intIndex)
    End Sub

#End Region

    ''' <summary>The invalid-path message, shown on the form's thread.</summary>
    Private Sub ShowInvalidSharePathMessage()
        MsgBox("The share UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
    End Sub
End Class
End Namespace
