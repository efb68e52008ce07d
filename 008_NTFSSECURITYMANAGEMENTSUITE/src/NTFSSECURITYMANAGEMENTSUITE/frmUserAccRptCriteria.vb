' Collects the accounts and date window for a user access report and hands them back through an
' EventsReportSelectionInfo object that is set on the form through ReportSelectionInfoObject.
' Accounts reach the grid in three ways: from the name box, from the account picker's tree, or
' from the selection dialog that the link row opens. That dialog either supplies its own grid to
' copy or hands over a tree, which is walked during a ProcessStatusUpdater process. Every tree
' walk uses one rule: a checked node whose tag starts with the marker prefix is an account, and
' its text, its parent's text and its stripped tag fill one grid row. Row 0 holds the link row, so
' OK reads accounts from the rows after it, fills the selection object and clears its cancel flag,
' while Cancel and an empty list set that flag.
#Region "Imports"

Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

#End Region


Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmUserAccRptCriteria

    ''' <summary>
    ''' Source name that most log calls from this form pass to WriteToLog; a few handlers pass
    ''' "Change Auditor" instead.
    ''' </summary>
    Private mstrFormName As String = "frmUserAccessRpt"
    ''' <summary>
    ''' True only while the date range radio is checked; btnOK uses it to choose between searching
    ''' the whole database and validating the From/To pair.
    ''' </summary>
    Private mblnEnableDateRange As Boolean
    ''' <summary>
    ''' Account names that btnOK builds from the grid rows after the link row and hands to the
    ''' selection object; it stays Nothing until OK finds at least one account.
    ''' </summary>
    Private lstUsersList As List(Of String) = Nothing
    ''' <summary>
    ''' Caller-supplied selection object, set through ReportSelectionInfoObject; while it is
    ''' Nothing, OK builds the list but reports nothing, and Cancel only closes the form.
    ''' </summary>
    Private objReportUsrAccInfo As EventsReportSelectionInfo
    ''' <summary>
    ''' Declared WithEvents so that objStatusUpdater_ProcessStart runs when StartProcess is called
    ''' with "CollectSelectedUsers".
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Accounts gathered by CollectSelectedUsers1 during the status process, keyed by node text.
    ''' Each value holds two items: first the tag without the marker prefix, then the parent node's
    ''' text. Keying by text keeps only the first node seen for a given name.
    ''' </summary>
    Private dctSelectedUsers As Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Tree handed over by the selection dialog and read by the status process; it outlives the
    ''' click handler that set it.
    ''' </summary>
    Private trvShareFolder As TreeView


#Region "Form Load"

    ''' <summary>
    ''' Setting CancelButton makes Esc click CancelCommandButton, so Esc runs the same cancel path
    ''' as the button.
    ''' </summary>
    Private Sub frmUserAccRptCriteria_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.CancelButton = CancelCommandButton
        InitializeGrid()
        InitializeControls()
    End Sub

    ''' <summary>
    ''' Builds the three-column account grid and puts the link row at index 0; the rest of the form
    ''' treats that row as the entry point and never as an account.
    ''' </summary>
    Private Sub InitializeGrid()
        SelectedAccountsGrid.Rows.Clear()
        With SelectedAccountsGrid
            .AllowUserToAddRows = False
            .AllowUserToResizeRows = False
            .ReadOnly = True
            .RowHeadersVisible = False
            .Rows.Clear()
            .Columns.Clear()
            .Columns.Add("Account Name", "Account Name")
            .Columns.Add("Account Type", "Account Type")
            .Columns.Add("Remove", "Remove")

            ' Sorting is turned off so the link row cannot move away from index 0. btnOK
            ' (row.Index > 0) and the Remove click (e.RowIndex <> 0) both depend on that position.
            SelectedAccountsGrid.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            SelectedAccountsGrid.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            SelectedAccountsGrid.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable


            ' Widths are taken as shares of the grid width, converted to twips and back, so they
            ' come to 60% and 30% of the pixel width. A 400-pixel grid gives 240 and 120 pixels,
            ' and the Remove column is fixed at 50.
            SelectedAccountsGrid.Columns(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(SelectedAccountsGrid.Width) * 0.6))
            SelectedAccountsGrid.Columns(1).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(SelectedAccountsGrid.Width) * 0.3))
            SelectedAccountsGrid.Columns(2).Width = 50


            ' Only column 0 of the link row is filled. Clicks, selection and mouse moves recognise
            ' the row by this exact text, so the literal must match in CellClick, SelectionChanged
            ' and OnAccountGridCellMouseMove.
            SelectedAccountsGrid.Rows.Add("Click here to add user or group accounts")
            SelectedAccountsGrid.Rows(0).Cells(0).Style.ForeColor = Color.Blue
            SelectedAccountsGrid.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

            SelectedAccountsGrid.ClearSelection()

        End With


    End Sub

    ''' <summary>
    ''' Sets the date window to the 15 days ending today (with today the 20th, From is the 5th),
    ''' selects all dates and clears the name box. Grid rows are left as they are, so Reset keeps
    ''' the chosen accounts. Checking AllDatesRadio raises optDateRange_CheckedChanged when the
    ''' state changes, and that handler disables the pickers.
    ''' </summary>
    Private Sub InitializeControls()
        Try
            FromDatePicker.Value = Today.AddDays(-15)
            ToDatePicker.Value = Today
            AllDatesRadio.Checked = True
            AccountNameTextBox.Text = String.Empty
            RemoveButton.Enabled = False
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, mstrFormName, "InitializeControl")
        End Try
    End Sub


#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Both radios share this handler. The state is always read from AllDatesRadio, so the pickers
    ''' and mblnEnableDateRange agree with it whichever radio raised the event.
    ''' </summary>
    Private Sub optDateRange_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllDatesRadio.CheckedChanged, DateRangeRadio.CheckedChanged
        If AllDatesRadio.Checked Then
            FromDatePicker.Enabled = False
            ToDatePicker.Enabled = False
            mblnEnableDateRange = False
        Else
            FromDatePicker.Enabled = True
            ToDatePicker.Enabled = True
            mblnEnableDateRange = True
        End If
    End Sub

    ''' <summary>
    ''' Adds the typed account as a bare row: column 0 only, with no Remove text and no row tag. An
    ''' empty box leaves the flag False and shows the format message. "EveryOne", in any letter
    ''' case, skips IsValidAccountName. A name already in the grid is skipped silently and its text
    ''' stays in the box.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        Dim strUsers As String = String.Empty
        Dim blnIsAccountNameValid As Boolean
        Dim strAccountName As String = Trim(AccountNameTextBox.Text)

        Try
            If Not (String.IsNullOrEmpty(strAccountName)) Then
                If Not String.Equals("EveryOne", strAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                    blnIsAccountNameValid = mGlob.IsValidAccountName(strAccountName)
                Else
                    blnIsAccountNameValid = True
                End If

            End If
            If blnIsAccountNameValid Then
                ' ListItemPresentBR decides whether the name is already in the grid; only new
                ' names clear the box.
                If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SelectedAccountsGrid, strAccountName) Then
                    SelectedAccountsGrid.Rows.Add(strAccountName)
                    AccountNameTextBox.Text = ""
                End If
            Else
                MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' Rows.Count includes the link row, so this is true whenever that row is present.
            If SelectedAccountsGrid.Rows.Count > 0 Then RemoveButton.Enabled = True
            If AccountNameTextBox.Enabled Then AccountNameTextBox.Focus()


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, mstrFormName, "btnAdd_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Shows format examples under the name box through ShowToolTip.
    ''' </summary>
    Private Sub cmdUserAcctInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UserAcctInfoButton.Click
        ShowToolTip("Enter User account names." & vbNewLine & "Example. " & vbNewLine & "For Builtin account, BUILTIN\Administrators" & vbNewLine & "For domain account, <Domain Name>\<account Name>" & vbNewLine & "For Local account, <Server Name>\<Account name>", AccountNameTextBox, "Specify User Accounts", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' objWindow and enmIcon are ByRef but are only read. The 5000 passed to Show is the display
    ''' time in milliseconds.
    ''' </summary>
    Private Sub ShowToolTip(ByVal strMessage As String, ByRef objWindow As IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef enmIcon As ToolTipIcon = ToolTipIcon.None)
        With ToolTipHelper
            .IsBalloon = False
            .ToolTipIcon = enmIcon
            .ToolTipTitle = strTitle
            .Show(strMessage, objWindow, 5000)
        End With
    End Sub

    ''' <summary>
    ''' Opens the account picker modally and, on OK, walks its tvwUserListServers tree on the UI
    ''' thread with both flags False. The picker is disposed in Finally whether or not the walk
    ''' succeeds.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Dim objfrmUserAccPicker As New frmUserAccpicker
        Dim objDialogResult As DialogResult
        Try
            objDialogResult = objfrmUserAccPicker.ShowDialog()
            If objDialogResult = Windows.Forms.DialogResult.OK Then CollectSelectedUSers(objfrmUserAccPicker.tvwUserListServers, False, False)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, mstrFormName, "cmdBrowse_Click")
        Finally
            If Not objfrmUserAccPicker Is Nothing Then
                objfrmUserAccPicker.Dispose()
                objfrmUserAccPicker = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Marks the selection as cancelled before closing, so the caller can tell Cancel from OK after
    ''' the dialog returns.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelCommandButton.Click
        If objReportUsrAccInfo IsNot Nothing Then objReportUsrAccInfo.IsDialogCancelled = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Only the date and text controls are reset; see InitializeControls.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        InitializeControls()
    End Sub

    ''' <summary>
    ''' OK needs more than one grid row because row 0 is the link row. With three rows, for example,
    ''' the accounts in rows 1 and 2 become lstUsersList. The date strings are written even when the
    ''' whole database is searched.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            If SelectedAccountsGrid.Rows.Count > 1 Then
                lstUsersList = (From row As DataGridViewRow In SelectedAccountsGrid.Rows _
                               Where row.Index > 0 _
                               Select strAccount = row.Cells(0).Value.ToString).ToList()
            Else
                MessageBox.Show("Select atleast one user account to proceed.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' When there is no selection object, the form stays open after the list is built.
            If objReportUsrAccInfo IsNot Nothing Then
                With objReportUsrAccInfo
                    .SearchEntireDB = Not mblnEnableDateRange
                    .FromDate = FromDatePicker.Value.ToShortDateString()
                    .ToDate = ToDatePicker.Value.ToShortDateString()

                    ' The order check runs after SearchEntireDB, FromDate and ToDate are written.
                    ' A rejected range therefore leaves those values on the object, while
                    ' UsersList and the cancel flag stay unchanged and the form stays open. For
                    ' example, From the 10th and To the 5th shows the message; equal dates pass
                    ' because only a strictly later From is rejected.
                    If mblnEnableDateRange Then
                        If FromDatePicker.Value > ToDatePicker.Value Then
                            MessageBox.Show(String.Format("From Date cannot be greater than To Date."), "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If
                    .UsersList = lstUsersList
                End With
                ' The flag is cleared only here, after every check has passed, so closing through
                ' OK is the one path that reports success.
                objReportUsrAccInfo.IsDialogCancelled = False
                Me.Close()
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, mstrFormName, "btnOK_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Walks each top-level node of the given tree and adds every checked node whose tag starts
    ''' with the marker prefix, then hands that node to SearchSubNodesUsers for its subtree. A node
    ''' can be examined twice, here and again as PresentNode in the recursion; the ListItemPresentBR
    ''' check in AddCollectedUsersToListview drops the repeat add. With blnIsCancelled True nothing
    ''' is added, but the walk still runs.
    ''' </summary>
    Public Sub CollectSelectedUSers(ByVal tvwAccount As TreeView, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strSelectedItem As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnOpen As Boolean = False
        Dim intOpen As Integer = 0
        Try
            For Each tvnModel As TreeNode In tvwAccount.Nodes
                'Case the present node is not a Local Account Node and also not a Server Node.
                If (tvnModel IsNot Nothing) And (tvnModel.ImageKey = "checked1") And (Not ((tvnModel.Tag = "server") Or (tvnModel.Tag = "scanserver"))) Then
                    strServerName = tvnModel.Tag
                End If
                'Case the present node is a Local Account And check mark is present, Then Map selecteditem variable to that particular item.
                If (tvnModel.ImageKey = "checked1") And (Not ((tvnModel.Tag = "server") Or (tvnModel.Tag = "scanserver"))) Then
                    strSelectedItem = tvnModel.Tag
                    ' The prefix is removed to give the name stored as the row tag; the grid shows
                    ' the node text and, as the account type, the parent's text.
                    Dim strItemName As String = strSelectedItem.Replace("*$^&@", "").Trim()
                    If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSelectedItem) Then
                        If strSelectedItem.StartsWith("*$^&@") Then
                            AddCollectedUsersToListview(SelectedAccountsGrid, tvnModel.Text, strItemName, tvnModel.Parent.Text)

                        End If
                    End If
                End If
                SearchSubNodesUsers(tvnModel, blnIsCancelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, mstrFormName, "CollectSelectedUSers")
        End Try

    End Sub


    ''' <summary>
    ''' Recursive step: checks PresentNode itself, then each child, then recurses into each child,
    ''' so every descendant is visited. Each child is examined once in the loop and again as
    ''' PresentNode of its own call, and both go through the same duplicate check.
    ''' </summary>
    Public Sub SearchSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strSelectedItem As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnOpen As Boolean = False
        Dim intOpen As Integer = 0
        Dim tvnSahareFolder As TreeNode
        Dim strItemName As String
        Try
            If (Not PresentNode Is Nothing) And (PresentNode.ImageKey = "checked1") And (Not PresentNode.Tag = "server") Then
                strServerName = PresentNode.Tag
            End If
            If (PresentNode.ImageKey = "checked1") And (Not PresentNode.Tag = "server") Then
                strSelectedItem = PresentNode.Tag
            End If
            ' For an unchecked PresentNode, strSelectedItem stays empty, so nothing is added, but
            ' its children are still checked below.
            strItemName = strSelectedItem.Replace("*$^&@", "").Trim()
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSelectedItem) Then
                If strSelectedItem.StartsWith("*$^&@") Then
                    AddCollectedUsersToListview(SelectedAccountsGrid, PresentNode.Text, strItemName, PresentNode.Parent.Text)

                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each tvnSahareFolder In PresentNode.Nodes
                    If Not tvnSahareFolder Is Nothing Then
                        ' Reset for each child so that a previous sibling's tag never carries into
                        ' this test.
                        strServerName = String.Empty
                        strServerName = tvnSahareFolder.Tag
                        strSelectedItem = String.Empty
                        If (tvnSahareFolder.ImageKey = "checked1") And (Not ((tvnSahareFolder.Tag = "server") Or (tvnSahareFolder.Tag = "scanserver"))) Then
                            strSelectedItem = tvnSahareFolder.Tag
                            strItemName = strSelectedItem.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSelectedItem) Then
                                If strSelectedItem.StartsWith("*$^&@") Then
                                    AddCollectedUsersToListview(SelectedAccountsGrid, tvnSahareFolder.Text, strItemName, tvnSahareFolder.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                    SearchSubNodesUsers(tvnSahareFolder, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, mstrFormName, "SearchSubNodesUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Adds an account row to SelectedAccountsGrid unless ListItemPresentBR already finds
    ''' strItemName, which here is the node text, in that grid.
    ''' </summary>
    Private Sub AddCollectedUsersToListview(ByRef objListView As DataGridView, ByRef strItemName As String, ByRef strSelectedItem As String, ByVal strParent As String)
        Try
            If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SelectedAccountsGrid, strItemName) Then
                AddSelectedRsToListView(SelectedAccountsGrid, strItemName, strSelectedItem, strParent)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, mstrFormName, "AddCollectedUsersToListview")
        End Try


    End Sub

    ''' <summary>
    ''' Fills a new row with the account text in column 0, the parent text as the type, a blue
    ''' underlined "Remove" link in column 2 and the stripped name as the row tag. When called off
    ''' the grid's thread, the same steps run through Invoke, which waits until the UI thread has
    ''' finished them.
    ''' </summary>
    Private Sub AddSelectedRsToListView(ByRef G_MsgCap As DataGridView, ByVal strAccountName As String, ByVal strUserAccountName As String, ByVal strParent As String)
        Dim intItem As Integer

        Try
            If G_MsgCap.InvokeRequired Then
                Dim objGrid As DataGridView = G_MsgCap
                objGrid.Invoke(New MethodInvoker(Sub()
                                                     intItem = objGrid.Rows.Add()

                                                     objGrid.Rows.Item(intItem).Cells(0).Value = strAccountName
                                                     objGrid.Rows.Item(intItem).Cells(1).Value = strParent
                                                     objGrid.Rows.Item(intItem).Cells(2).Value = "Remove"
                                                     objGrid.Rows.Item(intItem).Cells(2).Style.ForeColor = Color.Blue
                                                     objGrid.Rows.Item(intItem).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                     objGrid.Rows(intItem).Tag = strUserAccountName
                                                 End Sub))

            Else
                intItem = G_MsgCap.Rows.Add()
                G_MsgCap.Rows.Item(intItem).Cells(0).Value = strAccountName
                G_MsgCap.Rows.Item(intItem).Cells(1).Value = strParent
                G_MsgCap.Rows.Item(intItem).Cells(2).Value = "Remove"
                G_MsgCap.Rows.Item(intItem).Cells(2).Style.ForeColor = Color.Blue
                G_MsgCap.Rows.Item(intItem).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                G_MsgCap.Rows(intItem).Tag = strUserAccountName
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "Change Auditor", "AddSelectedRsToListView")
        End Try
    End Sub

    ''' <summary>
    ''' Marks the selection cancelled only when the object's UsersList exists and is empty; any
    ''' other close leaves the flag as the last handler set it.
    ''' </summary>
    Private Sub frmUserAccRptCriteria_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If objReportUsrAccInfo IsNot Nothing Then
            If objReportUsrAccInfo.UsersList IsNot Nothing AndAlso objReportUsrAccInfo.UsersList.Count = 0 Then
                objReportUsrAccInfo.IsDialogCancelled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click in column 2 of any row except the link row removes the currently selected rows,
    ''' which need not include the clicked row. A click on the link row's text in column 0 opens the
    ''' selection dialog.
    ''' </summary>
    Private Sub grdSelectedAccounts_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SelectedAccountsGrid.CellClick
        Dim objOpenDiaResult As DialogResult = DialogResult.None
        Try
            If e.ColumnIndex = 2 Then
                If e.RowIndex <> 0 Then
                    For Each grdRow As DataGridViewRow In SelectedAccountsGrid.SelectedRows
                        SelectedAccountsGrid.Rows.RemoveAt(grdRow.Index)
                        If SelectedAccountsGrid.Rows.Count = 0 Then OkButton.Enabled = False
                    Next
                End If
            ElseIf ((e.ColumnIndex = 0) And (SelectedAccountsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts")) Then

                ' SelectedButtonIndex picks the source. Index 0 copies the dialog's grid directly;
                ' 1 takes its UserDomainTree and 2 its ScanProfilesTree, and both trees are walked
                ' in the status process.
                Dim objfrmOpenstap As New frmUserSelection
                objOpenDiaResult = objfrmOpenstap.ShowDialog()
                If objOpenDiaResult = Windows.Forms.DialogResult.OK Then
                    If objfrmOpenstap.SelectedButtonIndex = 0 Then
                        Dim intTemp As Integer
                        Dim strLUname As String
                        For Each grdRow As DataGridViewRow In objfrmOpenstap.SelectedAccountsGrid.Rows
                            strLUname = grdRow.Cells(0).Value
                            If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SelectedAccountsGrid, strLUname) = False Then
                                intTemp = SelectedAccountsGrid.Rows.Add()
                                ' Copied names are stored in lower case with no account type and
                                ' no row tag; a name that ListItemPresentBR already finds shows a
                                ' message instead.
                                SelectedAccountsGrid.Rows(intTemp).Cells(0).Value = LCase(strLUname)
                                SelectedAccountsGrid.Rows(intTemp).Cells(2).Value = "Remove"
                                SelectedAccountsGrid.Rows(intTemp).Cells(2).Style.ForeColor = Color.Blue
                                SelectedAccountsGrid.Rows(intTemp).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            Else
                                MessageBox.Show(mGlob.Quotes(strLUname) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        Next
                        SelectedAccountsGrid.ClearSelection()
                    ElseIf objfrmOpenstap.SelectedButtonIndex = 2 Then
                        trvShareFolder = objfrmOpenstap.ScanProfilesTree
                        ' The tree must be stored in trvShareFolder before StartProcess is called,
                        ' because the ProcessStart handler reads that field rather than receiving
                        ' it.
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                    ElseIf objfrmOpenstap.SelectedButtonIndex = 1 Then
                        trvShareFolder = objfrmOpenstap.UserDomainTree
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                    End If
                End If
                ' The dialog is released unless it handed a tree over. The trees it handed over
                ' stay in trvShareFolder for the status process.
                If trvShareFolder Is Nothing OrElse trvShareFolder.FindForm() IsNot objfrmOpenstap Then objfrmOpenstap.Dispose()
                objfrmOpenstap = Nothing
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "Change Auditor", "grdSelectedAccounts_CellClick")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the tree walk for "CollectSelectedUsers". The dictionary is emptied,
    ''' CollectSelectedUsers1 fills it from trvShareFolder, and then each entry is added to the grid
    ''' with a progress message. Accounts from "UserList" profile nodes are written to the grid
    ''' during the walk itself.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Dim intCtr As Integer = 0
        Try

            Select Case e.ProcessName
                Case "CollectSelectedUsers"
                    ' The dictionary is created on first use and cleared on later runs, so
                    ' accounts from an earlier dialog never reappear.
                    If IsNothing(dctSelectedUsers) Then
                        dctSelectedUsers = New Dictionary(Of String, List(Of String))
                    Else
                        dctSelectedUsers.Clear()
                    End If
                    CollectSelectedUsers1(trvShareFolder, False, False)
                    If dctSelectedUsers.Count > 0 Then
                        Dim presentExUser As String = ""
                        Dim itemCount As Integer = dctSelectedUsers.Count
                        Dim lstCollectedUserInfo As List(Of String)
                        For Each objDic As KeyValuePair(Of String, List(Of String)) In dctSelectedUsers
                            intCtr += 1
                            ' With three collected accounts the messages read "Adding user or
                            ' group accounts 1 of 3", then 2 of 3 and 3 of 3.
                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & intCtr & " of " & itemCount)
                            lstCollectedUserInfo = objDic.Value
                            presentExUser = objDic.Key
                            ' Value(0), the stripped tag, becomes the row tag and Value(1), the
                            ' parent text, becomes the account type, matching the order in which
                            ' CollectSelectedUsers1 stores them.
                            AddCollectedUsersToListview(SelectedAccountsGrid, objDic.Key, lstCollectedUserInfo(0).ToString, lstCollectedUserInfo(1).ToString)
                        Next
                    End If
            End Select
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "Change Auditor", "objStatusUpdater_ProcessStart")
        End Try

    End Sub

    ''' <summary>
    ''' Same walk as CollectSelectedUSers, but accounts go into dctSelectedUsers instead of the
    ''' grid, so they can be counted and added with progress afterwards. Inside this method, the
    ''' trvShareFolder parameter hides the field of the same name.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strSelectedItem As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnOpen As Boolean = False
        Dim intOpen As Integer = 0
        Try
            For Each tvnSahareFolder As TreeNode In trvShareFolder.Nodes
                'Case the present node is not a Local Account Node and also not a Server Node.
                If (tvnSahareFolder IsNot Nothing) And (tvnSahareFolder.ImageKey = "checked1") And (Not ((tvnSahareFolder.Tag = "server") Or (tvnSahareFolder.Tag = "scanserver"))) Then
                    strServerName = tvnSahareFolder.Tag
                End If
                'Case the present node is a Local Account And check mark is present, Then Map selecteditem variable to that particular item.
                If (tvnSahareFolder.ImageKey = "checked1") And (Not ((tvnSahareFolder.Tag = "server") Or (tvnSahareFolder.Tag = "scanserver"))) Then
                    strSelectedItem = tvnSahareFolder.Tag
                    Dim strItemName As String = strSelectedItem.Replace("*$^&@", "").Trim()
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strSelectedItem) AndAlso strSelectedItem.StartsWith("*$^&@") Then
                        ' Node text is the key, so a node met again during recursion, or another
                        ' node with the same text, is not added twice.
                        If Not dctSelectedUsers.ContainsKey(tvnSahareFolder.Text) Then
                            Dim lstselecteduser As New List(Of String)
                            lstselecteduser.Add(strItemName)
                            lstselecteduser.Add(tvnSahareFolder.Parent.Text)
                            dctSelectedUsers.Add(tvnSahareFolder.Text, lstselecteduser)
                        End If

                    End If
                End If
                SearchSharesSubNodesUsers1(tvnSahareFolder, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, mstrFormName, "CollectSelectedUsers1")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive step of CollectSelectedUsers1. Besides accounts with the marker prefix, a checked
    ''' node tagged "UserList" names a saved scan profile. Its stored accounts are loaded into the
    ''' local dctUserAccounts and written straight to the grid, bypassing dctSelectedUsers. Such
    ''' nodes are handled only as PresentNode, which the recursion below makes every descendant in
    ''' turn.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strSelectedItem As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnOpen As Boolean = False
        Dim intOpen As Integer = 0
        Dim dctUserAccounts As New Dictionary(Of String, List(Of String))

        Try
            If (Not PresentNode Is Nothing) And (PresentNode.ImageKey = "checked1") And (Not ((PresentNode.Tag = "server") Or (PresentNode.Tag = "scanserver"))) Then
                strServerName = PresentNode.Tag
            End If
            If (PresentNode.ImageKey = "checked1") And (Not ((PresentNode.Tag = "server") Or (PresentNode.Tag = "scanserver"))) Then
                strSelectedItem = PresentNode.Tag
            End If
            Dim strItemName As String = strSelectedItem.Replace("*$^&@", "").Trim()
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSelectedItem) AndAlso strSelectedItem.StartsWith("*$^&@") Then
                If Not dctSelectedUsers.ContainsKey(PresentNode.Text) Then
                    Dim lstselecteduser As New List(Of String)
                    lstselecteduser.Add(strItemName)
                    lstselecteduser.Add(PresentNode.Parent.Text)
                    dctSelectedUsers.Add(PresentNode.Text, lstselecteduser)
                End If
            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSelectedItem) AndAlso PresentNode.Tag = "UserList" Then

                objStatusUpdater.OnProcessStatusUpdate("Loading... user and group accounts from scan profiles")
                ' GetSavedUserAccounts receives the profile node's text and fills dctUserAccounts,
                ' which is new for each call of this method.
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, dctUserAccounts)
                AddAccountsFromProfile(SelectedAccountsGrid, dctUserAccounts)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each tvnSahareFolder As TreeNode In PresentNode.Nodes
                    If Not tvnSahareFolder Is Nothing Then

                        strServerName = String.Empty
                        strServerName = tvnSahareFolder.Tag
                        strSelectedItem = String.Empty
                        If (tvnSahareFolder.ImageKey = "checked1") And (Not ((tvnSahareFolder.Tag = "server") Or (tvnSahareFolder.Tag = "scanserver"))) Then
                            strSelectedItem = tvnSahareFolder.Tag
                            Dim strRecordName As String = strSelectedItem.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSelectedItem) AndAlso strSelectedItem.StartsWith("*$^&@") Then
                                If Not dctSelectedUsers.ContainsKey(tvnSahareFolder.Text) Then

                                    Dim lstselecteduser As New List(Of String)
                                    lstselecteduser.Add(strRecordName)
                                    lstselecteduser.Add(tvnSahareFolder.Parent.Text)
                                    dctSelectedUsers.Add(tvnSahareFolder.Text, lstselecteduser)

                                End If
                            End If
                        End If
                    End If
                    SearchSharesSubNodesUsers1(tvnSahareFolder, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, mstrFormName, "SearchSharesSubNodesUsers1")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the whole selection whenever it includes the link row, so that row never stays in
    ''' SelectedRows for the Remove click to delete. Errors here are ignored.
    ''' </summary>
    Private Sub grdSelectedAccounts_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectedAccountsGrid.SelectionChanged
        Dim blnIsAddRow As Boolean
        Try
            For Each grdRow As DataGridViewRow In SelectedAccountsGrid.SelectedRows
                If grdRow.Cells(0).Value = "Click here to add user or group accounts" Then blnIsAddRow = True
            Next

            If blnIsAddRow Then
                SelectedAccountsGrid.ClearSelection()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Restores the default cursor, replacing any hand cursor set by OnAccountGridCellMouseMove,
    ''' once the pointer leaves a cell.
    ''' </summary>
    Private Sub grdSelectedAccounts_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SelectedAccountsGrid.CellMouseLeave
        SelectedAccountsGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows a hand over the two link-style texts, the add-accounts text in column 0 and "Remove"
    ''' in column 2; every other cell gets the default cursor.
    ''' </summary>
    Private Sub OnAccountGridCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles SelectedAccountsGrid.CellMouseMove
        Try

            If e.ColumnIndex = 0 Then
                If SelectedAccountsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                    SelectedAccountsGrid.Cursor = Cursors.Hand
                Else
                    SelectedAccountsGrid.Cursor = Cursors.Default
                End If

            ElseIf e.ColumnIndex = 2 Then
                If SelectedAccountsGrid.Rows(e.RowIndex).Cells(2).Value = "Remove" Then
                    SelectedAccountsGrid.Cursor = Cursors.Hand
                Else
                    SelectedAccountsGrid.Cursor = Cursors.Default
                End If
            Else
                SelectedAccountsGrid.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, mstrFormName, "grdSelectedAccounts_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' Adds each profile account that is not already in the grid. The key goes in column 0, value
    ''' item 0 becomes the account type and item 1 the row tag, the reverse of the order used for
    ''' tree accounts. Like AddSelectedRsToListView, it goes through Invoke when called off the
    ''' grid's thread.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim intItem As Integer

        Try
            If dctUserAccounts.Keys.Count > 0 Then
                For Each strUserAccount As String In dctUserAccounts.Keys
                    Dim lstUserInfo As New List(Of String)
                    ' The key comes from the same dictionary, so TryGetValue replaces the new list
                    ' with the stored one.
                    dctUserAccounts.TryGetValue(strUserAccount, lstUserInfo)
                    If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SelectedAccountsGrid, strUserAccount) Then
                        If objListView.InvokeRequired Then
                            Dim objGrid As DataGridView = objListView
                            ' The loop values are copied into locals, and the delegate captures
                            ' those locals.
                            Dim strAccount As String = strUserAccount
                            Dim lstInfo As List(Of String) = lstUserInfo
                            objGrid.Invoke(New MethodInvoker(Sub()
                                                                 intItem = objGrid.Rows.Add()

                                                                 objGrid.Rows.Item(intItem).Cells(0).Value = strAccount

                                                                 objGrid.Rows.Item(intItem).Cells(1).Value = lstInfo(0).ToString
                                                                 objGrid.Rows.Item(intItem).Cells(2).Value = "Remove"
                                                                 objGrid.Rows.Item(intItem).Cells(2).Style.ForeColor = Color.Blue
                                                                 objGrid.Rows.Item(intItem).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                 objGrid.Rows.Item(intItem).Tag = lstInfo(1).ToString
                                                                 objGrid.ClearSelection()
                                                             End Sub))
                        Else
                            intItem = objListView.Rows.Add()

                            objListView.Rows.Item(intItem).Cells(0).Value = strUserAccount

                            objListView.Rows.Item(intItem).Cells(1).Value = lstUserInfo(0).ToString
                            objListView.Rows.Item(intItem).Cells(2).Value = "Remove"
                            objListView.Rows.Item(intItem).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows.Item(intItem).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            objListView.Rows.Item(intItem).Tag = lstUserInfo(1).ToString
                            objListView.ClearSelection()
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, mstrFormName, "AddAccountFromProfile")
        End Try
    End Sub
#End Region


#Region "Property"

    ''' <summary>
    ''' Must be set before the form is shown; without it, OK and Cancel report nothing back to the
    ''' caller.
    ''' </summary>
    Public WriteOnly Property ReportSelectionInfoObject() As EventsReportSelectionInfo
        Set(ByVal value As EventsReportSelectionInfo)
            objReportUsrAccInfo = value
        End Set
    End Property


#End Region
End Class
End Namespace
