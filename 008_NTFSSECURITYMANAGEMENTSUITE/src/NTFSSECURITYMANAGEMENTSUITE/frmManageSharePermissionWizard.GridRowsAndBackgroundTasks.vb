' Fills the share permission wizard's grids and trees and runs its background steps.
' RunBackgroundProcess is raised by statusupdater.ProcessStart and chooses a step by process name:
' it reads each listed share's access entries into the account trees, collects the checked shares,
' or walks the selection tree into _permissionsByShare and adds those accounts to
' _selectedFoldersGrid. Each row addition checks InvokeRequired. When the grid belongs to another
' thread, the values are copied into a small nested carrier object whose method is run on the
' grid's thread through Invoke; otherwise the same cells are written directly.
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6.Support
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports Pelvera.Windows.Application.UI

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManageSharePermissionWizard
    Inherits Form

    ''' -----------------------------------------------------------------------------
    ''' Project	 : NTFSManager
    ''' Class	 : FrmManageSharePermissions
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' To manage share permissions for shares of a server
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------

#Region " Module constants "
#End Region

#Region " Member Variables "

#End Region

#Region " Constants "
    ''' <summary>
    ''' Shown in _warningLabel by UpdateStepBanner while the wizard is on step 1.
    ''' </summary>
    Private Const ShareSelectionHelp As String = "Use the link 'Click here to add share(s)' to add the name of the specific share(s). This will bring up a dialog to input shares in several different ways. After selection, your list of share(s) will be displayed here."
#End Region

#Region "Variables "

#End Region

#Region " Controls "
#End Region


#Region " Procedures "


    ''' -----------------------------------------------------------------------------
    ''' Procedure:	AddSharedFolderRow
    ''' Description: This function to display the selected shares to the data grid view
    ''' </summary>
    ''' <param name="objDataGridView ">The Data grid view</param>
    ''' <param name="strSharePath">Share path to be displayed</param>
    ''' <param name="objCollection">Selected shares collection</param>
    ''' <param name="strSharenameDisplayed">Value stored as the tag of the added row</param>
    ''' <param name="blnFlag">This flag will be set to TRUE if the maximum  shares reached for evauation version</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddSharedFolderRow(ByRef objDataGridView As DataGridView, ByRef strSharePath As String, ByRef objCollection As Collection, ByVal strSharenameDisplayed As String, ByRef blnFlag As Boolean)
        ' The tag is set before any branch, so both the direct path and the invoked path give the
        ' new row the same Tag value.
        Dim objRowBuilder As New RemovableRowBuilder With {
            .Tag = strSharenameDisplayed
        }

        ' From here on, a runtime error does not leave the procedure; execution goes on with the
        ' next line. If the lowercased path is already a key in objCollection, Collection.Add
        ' raises an error that is passed over, and the grid row is still added.
        On Error Resume Next
        ' The evaluation status is read again from gFennodexEvalType on every call.
        If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
            ' Recomputed on every call, so the limit follows the current value of
            ' gFennodexEvalType rather than a value cached earlier.
            _isEvaluationLimited = True
        Else
            _isEvaluationLimited = False
        End If

        Dim blnIncludeSubFolders As Boolean
        Dim intSubFolderLevel As Short
        Dim objSharedFolderInfo As SharedFolderInfo

        ' Nothing is added and no message is shown when no grid is passed.
        If objDataGridView Is Nothing = False Then
            'Fixed GDI+ error occurred when clicking on "Clear all shares " or "Remove Share" from menu
            Err.Clear()

            If objDataGridView Is Nothing = False Then
                If _isEvaluationLimited Then
                    Dim TotalRows As Integer

                    ' One less than the grid's row count. With 5 rows TotalRows is 4 and the share
                    ' is added. With 6 rows TotalRows is 5, and the share is refused.
                    TotalRows = objDataGridView.Rows.Count - 1

                    If TotalRows < 5 Then
                        Err.Clear()
                        objSharedFolderInfo = New SharedFolderInfo
                        objSharedFolderInfo.SharedFolderName = strSharePath
                        blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                        intSubFolderLevel = objSharedFolderInfo.SubFolderLevel


                        ' The record is keyed by the lowercased path. This lets other code look it
                        ' up by path in any letter case.
                        objCollection.Add(objSharedFolderInfo, LCase(strSharePath))
                        objSharedFolderInfo = Nothing

                        ' Both branches below build the same row: the path in column 0, and an
                        ' underlined blue "Remove" link in column 1.
                        If objDataGridView.InvokeRequired Then
                            'InvokeRequired required compares the thread ID of the
                            'calling thread to the thread ID of the creating thread.
                            'If these threads are different, it returns true.
                            objRowBuilder.Grid = objDataGridView
                            objRowBuilder.AccountName = strSharePath
                            ' Invoke is synchronous, so the row exists when this call returns.
                            objDataGridView.Invoke(New MethodInvoker(AddressOf objRowBuilder.AddRemovableRowWithTag))
                        Else
                            ' Rows.Add() returns the index of the new row, and the following lines
                            ' use that index to fill its cells.
                            objRowBuilder.RowIndex = objDataGridView.Rows.Add()
                            objDataGridView.Rows(objRowBuilder.RowIndex).Cells(0).Value = strSharePath
                            objDataGridView.Rows(objRowBuilder.RowIndex).Cells(1).Value = "Remove"
                            objDataGridView.Rows(objRowBuilder.RowIndex).Cells(1).Style.ForeColor = Color.Blue
                            objDataGridView.Rows(objRowBuilder.RowIndex).Cells(1).Style.Font = New Font("Tahoma", 9.0!, FontStyle.Underline)
                            objDataGridView.Rows(objRowBuilder.RowIndex).Tag = objRowBuilder.Tag
                        End If
                    ElseIf _evaluationLimitShown = False Then
                        _evaluationLimitShown = True
                        MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, GStr_MsgCap)
                        ' Tells the caller that the evaluation limit has been reached. The flag is
                        ' only ever set to True here, never cleared.
                        blnFlag = True
                    End If
                Else
                    ' Non-evaluation path: the same steps as the limited branch, with no row count
                    ' check.
                    Err.Clear()
                    objSharedFolderInfo = New SharedFolderInfo
                    objSharedFolderInfo.SharedFolderName = strSharePath
                    blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                    intSubFolderLevel = objSharedFolderInfo.SubFolderLevel


                    objCollection.Add(objSharedFolderInfo, LCase(strSharePath))
                    objSharedFolderInfo = Nothing

                    If objDataGridView.InvokeRequired Then
                        'InvokeRequired required compares the thread ID of the
                        'calling thread to the thread ID of the creating thread.
                        'If these threads are different, it returns true.
                        objRowBuilder.Grid = objDataGridView
                        objRowBuilder.AccountName = strSharePath
                        ' AddRemovableRow is used here and AddRemovableRowWithTag in the limited
                        ' branch; both run the same code.
                        objDataGridView.Invoke(New MethodInvoker(AddressOf objRowBuilder.AddRemovableRow))
                    Else
                        objRowBuilder.RowIndex = objDataGridView.Rows.Add()
                        objDataGridView.Rows(objRowBuilder.RowIndex).Cells(0).Value = strSharePath
                        objDataGridView.Rows(objRowBuilder.RowIndex).Cells(1).Value() = "Remove"
                        objDataGridView.Rows(objRowBuilder.RowIndex).Cells(1).Style.ForeColor = Color.Blue
                        objDataGridView.Rows(objRowBuilder.RowIndex).Cells(1).Style.Font = New Font("Tahoma", 9.0!, FontStyle.Underline)
                        objDataGridView.Rows(objRowBuilder.RowIndex).Tag = objRowBuilder.Tag
                    End If
                End If

            End If
        End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure:	AddUserAccountsToTree
    ''' Description: function to add category and class nodes to both trees
    ''' </summary>
    ''' <param name="categoryname">The category name</param>
    ''' <param name="classname">The class name</param>
    ''' <param name="datatype">The datatype</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddUserAccountsToTree(categoryname As String, classname As String, datatype As String)
        ' Adds one category node and one class node under it, identically, to both _folderTree and
        ' _accountTree. Nodes are keyed by their text and looked up first, so repeated calls with
        ' the same pair add nothing new.
        Try
            Dim node1 As TreeNode
            Dim node2 As TreeNode
            ' The node key equals its text. ContainsKey and the Nodes(key) lookup therefore find a
            ' node added by an earlier call.
            If Not _folderTree.Nodes.ContainsKey(categoryname) Then
                node1 = _folderTree.Nodes.Add(categoryname, categoryname)
            Else
                node1 = _folderTree.Nodes(categoryname)
            End If

            If Not node1.Nodes.ContainsKey(classname) Then
                ' The child's Tag records the category it sits under.
                node1.Nodes.Add(classname, classname).Tag = categoryname
            End If
            If Not _accountTree.Nodes.ContainsKey(categoryname) Then
                node2 = _accountTree.Nodes.Add(categoryname, categoryname)
            Else
                node2 = _accountTree.Nodes(categoryname)
            End If

            If Not node2.Nodes.ContainsKey(classname) Then
                node2.Nodes.Add(classname, classname).Tag = categoryname
            End If
            ' Both trees are expanded after each call, so every category is shown open.
            _accountTree.ExpandAll()
            _folderTree.ExpandAll()
        Catch ex As Exception
            ' Any exception, for example from a null tree, is logged and not rethrown.
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "AddUserAccountsToListview")
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure:	ShowPermissionReport
    ''' Description: Event handler to handle the report generation functionality
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub ShowPermissionReport(sender As Object, e As EventArgs) Handles _revokeButton.Click
        Dim REPORT_WINDOW As frmManagerReport = Nothing
        Dim Arr_Header As New Dictionary(Of String, String)
        Dim sql As String = ""
        ' The clause starts as "Where". Each share row appends " [Share Path] = <quoted path> Or",
        ' and the trailing "Or" is trimmed afterwards.
        Dim strWheresql = "Where"
        Dim rows As DataGridViewRow
        Dim X As Exception
        Try
            REPORT_WINDOW = New frmManagerReport
            For Each rows In _shareFoldersGrid.Rows
                ' Rows whose first cell equals Share_folder are left out of the filter; every
                ' other row adds one condition.
                If Not rows.Cells(0).Value = Share_folder Then
                    strWheresql = strWheresql & " [Share Path] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rows.Cells(0).Value) & " Or"
                End If
            Next

            ' TrimEnd removes any trailing run of 'O' and 'r' characters. For two shares the text
            ' ends "... Or [Share Path] = 'b' Or" and becomes "... Or [Share Path] = 'b' " after
            ' trimming. With no shares the text stays "Where", which ends in 'e', so nothing is
            ' removed.
            strWheresql = strWheresql.TrimEnd("O"c, "r"c)

            REPORT_WINDOW.Text = "Manage Share Permission Report"

            REPORT_WINDOW.FillDataReportToGridForManagePermission(strWheresql)
            ' Modal: control returns here only after the report window closes.
            REPORT_WINDOW.ShowDialog()
            REPORT_WINDOW.BringToFront()
        Catch X
            mGlob.WriteToLog(Err.Number, X.Message, MODULE_NAME, "ShowPermissionReport")
            MsgBox(X.Message, MsgBoxStyle.Critical, GStr_MsgCap)
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure:	AddCollectedUserRow
    ''' Description: To add a collected user or group account row to the grid
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddCollectedUserRow(ByRef objDataGridView As DataGridView, ByVal strAccountName As String, ByVal strAccountDomain As String, ByVal strAccountType As String)
        ' Columns used: Path goes to column 0, Permission (the strAccountDomain argument) to
        ' column 1, and Tag (the account type) becomes the row's Tag. Column 2 is the "Remove"
        ' link.
        Dim objRowData As New AccountRowData
        objRowData.Path = strAccountName
        objRowData.Permission = strAccountDomain
        objRowData.Tag = strAccountType

        Try
            ' Both branches build the same three-cell row and then clear the selection, so no row
            ' stays highlighted.
            If objDataGridView.InvokeRequired Then
                'InvokeRequired required compares the thread ID of the
                'calling thread to the thread ID of the creating thread.
                'If these threads are different, it returns true.
                objRowData.Grid = objDataGridView
                objDataGridView.Invoke(New MethodInvoker(AddressOf objRowData.AddShareRow))
            Else
                objRowData.RowIndex = objDataGridView.Rows.Add()
                objDataGridView.Rows(objRowData.RowIndex).Cells(0).Value() = objRowData.Path
                objDataGridView.Rows(objRowData.RowIndex).Cells(1).Value() = objRowData.Permission
                objDataGridView.Rows(objRowData.RowIndex).Cells(2).Value() = "Remove"
                objDataGridView.Rows(objRowData.RowIndex).Cells(2).Style.ForeColor = Color.Blue
                objDataGridView.Rows(objRowData.RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9.0!, FontStyle.Underline)
                objDataGridView.Rows(objRowData.RowIndex).Tag = objRowData.Tag
                objDataGridView.ClearSelection()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure:	InitializeShareGrid
    ''' Description: function to intialize the account list view
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub InitializeShareGrid()
        ' Rebuilds _selectedFoldersGrid from nothing: read-only, no user-added rows, no row
        ' headers, and three unsortable columns. Row 0 is always the link-styled prompt row.
        Dim customRuleRows As DataGridViewRowCollection
        Dim shareFolderRow As Object()
        _selectedFoldersGrid.AllowUserToAddRows = False
        _selectedFoldersGrid.AllowUserToResizeRows = False
        _selectedFoldersGrid.ReadOnly = True
        _selectedFoldersGrid.RowHeadersVisible = False
        _selectedFoldersGrid.Rows.Clear()
        _selectedFoldersGrid.Columns.Clear()

        _selectedFoldersGrid.Columns.Add("Account Name", "Account Name")
        _selectedFoldersGrid.Columns.Add("Account Type", "Account Type")
        _selectedFoldersGrid.Columns.Add("Remove", "Remove")
        _selectedFoldersGrid.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
        _selectedFoldersGrid.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        _selectedFoldersGrid.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
        ' Each width is a share of the grid width, converted to twips and back, which keeps it in
        ' pixels. For a 500 px grid, the columns come to about 150, 100 and 40 px, using 38% of
        ' the width.
        _selectedFoldersGrid.Columns(0).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(_selectedFoldersGrid.Width) * 0.3))
        _selectedFoldersGrid.Columns(1).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(_selectedFoldersGrid.Width) * 0.2))
        _selectedFoldersGrid.Columns(2).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(_selectedFoldersGrid.Width) * 0.08))
        customRuleRows = _selectedFoldersGrid.Rows

        ' The prompt row fills only column 0; its other cells stay empty.
        shareFolderRow = New Object() {"Click here to add user or group accounts"}
        customRuleRows.Add(shareFolderRow)
        ' Blue underlined Tahoma 9 makes the prompt look like the "Remove" links used in other
        ' rows.
        _selectedFoldersGrid.Rows(0).Cells(0).Style.ForeColor = Color.Blue
        _selectedFoldersGrid.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9.0!, FontStyle.Underline)
        _selectedFoldersGrid.ClearSelection()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure:	UpdateStepBanner
    ''' Description: Function to update the banner according to the current wizard step
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub UpdateStepBanner()
        Dim ui_select As Int16

        ' Runs only when a step is set. The result is converted to Int16, so REPORT_ID must be
        ' numeric once "Report" is removed from it, or the conversion raises an exception.
        If _currentStep2 > 0 Then
            ui_select = Replace(ReportHelpers.REPORT_ID, "Report", "")
        End If
        ' Only steps 1 and 2 change the texts. Any other value leaves the banner and warning label
        ' as they were.
        If _currentStep2 = 1 Then
            lblBanner.Text = "Step 1 of 2: Select Share(s)"
            _warningLabel.Text = ShareSelectionHelp
        ElseIf _currentStep2 = 2 Then
            lblBanner.Text = "Step 2 of 2: Apply Rule"
            ' The label shows "&&" as a single "&", because a lone "&" marks a mnemonic.
            _warningLabel.Text = "Select Access Type && Permission. Select the below rule using which you would like to manage share permissions to the selected share(s). "
        End If

    End Sub


    ''' <summary>
    ''' Sets the status display to an endless marquee with no cancel option, then runs the step
    ''' named by e.ProcessName. Names other than the three handled below do nothing. Any exception
    ''' is logged, ends the step, and is not rethrown.
    ''' </summary>
    Private Sub RunBackgroundProcess(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles statusupdater.ProcessStart

        statusupdater.MarqueeStyle = True
        statusupdater.CanCancel = False

        Try
            Select Case e.ProcessName
                Case "LoadAccounts"

                    ' Both lists are reused when they already exist, so entries left over from an
                    ' earlier run are cleared first.
                    If IsNothing(_accessEntries) Then
                        _accessEntries = New List(Of NTFSAuditorManager.ACE_ShareInformation)
                    Else
                        _accessEntries.Clear()
                    End If
                    If IsNothing(_aceInformationList) Then
                        _aceInformationList = New List(Of ACE_Information)
                    Else
                        _aceInformationList.Clear()
                    End If

                    Dim spermisson As New NTFSAuditorManager.SharesPermissions()
                    statusupdater.OnProcessStatusUpdate("Loading Accounts....")

                    ' The loop goes through each share row of _shareFoldersGrid except the
                    ' Share_folder row. _accessEntries is cleared for each share and so holds only
                    ' that share's entries. _aceInformationList collects entries from all shares.
                    For Each rows As DataGridViewRow In _shareFoldersGrid.Rows
                        Dim ShareData As New AccountRemovalContext()
                        ShareData.Wizard = Me
                        If Not rows.Cells(0).Value = Share_folder Then
                            ShareData.SharePath = rows.Cells(0).Value
                            _accessEntries.Clear()
                            Dim machineName As String = ""
                            ' Shares whose machine name cannot be taken from the UNC path are
                            ' skipped without a message.
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(ShareData.SharePath, machineName) Then
                                ' The share name is the last path segment; for example,
                                ' "\\srv\data" gives machine "srv" and share "data".
                                Dim shareName As String = Path.GetFileName(ShareData.SharePath)
                                spermisson = New NTFSAuditorManager.SharesPermissions()
                                spermisson.GetShareSecurityInfo(machineName, shareName, ShareData.SharePath, _accessEntries)
                                If _accessEntries.Count > 0 Then
                                    ' Saved only when the share returned at least one entry.
                                    SaveAllAccountsIntoDB(machineName, ShareData.SharePath)
                                End If
                                For Each useraccount As ACE_Information In _accessEntries
                                    ' Each entry gets its own carrier object that links it to the
                                    ' share. The delegate passed to Invoke then has the share path
                                    ' and entry it needs.
                                    Dim objShareFilterData As New AccountRemovalContext.AccountEntryContext()
                                    objShareFilterData.Ace = useraccount
                                    objShareFilterData.Parent = ShareData
                                    _aceInformationList.Add(objShareFilterData.Ace)
                                    ' Entries with an empty user name are kept in
                                    ' _aceInformationList but do not reach the trees.
                                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(objShareFilterData.Ace.UserName) = False Then
                                        ' Me.Invoke runs RemoveAce on the form's thread. That
                                        ' method adds the share path as a category node and the
                                        ' user name as its child in both trees.
                                        Me.Invoke(New MethodInvoker(AddressOf objShareFilterData.RemoveAce))
                                    End If
                                Next
                                spermisson = Nothing
                            End If
                        End If

                    Next


                Case "CollectSelectedShares"

                    If IsNothing(_collectedFolders) = True Then
                        ' An existing collection is kept, not cleared, so shares collected earlier
                        ' stay in it.
                        _collectedFolders = New Collection
                    End If
                    statusupdater.OnProcessStatusUpdate("Loading shares....")
                    ' The third argument is True only when the collection is empty at this point.
                    CollectSelectedShares(_selectionTree, False, IIf(_collectedFolders.Count = 0, True, False))

                Case "CollectSelectedUsers"
                    If IsNothing(_permissionsByShare) = True Then
                        _permissionsByShare = New Dictionary(Of String, List(Of String))
                    Else
                        ' Cleared for each run, so only accounts checked in the current walk are
                        ' added.
                        _permissionsByShare.Clear()
                    End If

                    ' Fills _permissionsByShare: the key is the node text, value(0) is the node
                    ' Tag without its "*$^&@" prefix, and value(1) is the parent node's text.
                    CollectSelectedUsers1(_selectionTree, False, False)

                    If _permissionsByShare.Count > 0 Then
                        Dim strGroup As String = ""
                        Dim intCount As Integer = _permissionsByShare.Count
                        Dim i As Integer = 0
                        For Each KeyValuePair As KeyValuePair(Of String, List(Of String)) In _permissionsByShare
                            i += 1
                            ' The counter is 1-based, so with 3 accounts the status reads "1 of 3"
                            ' through "3 of 3".
                            statusupdater.OnProcessStatusUpdate("Adding user or group accounts " & i & " of " & intCount)
                            Dim lstValues As List(Of String) = KeyValuePair.Value
                            strGroup = KeyValuePair.Key

                            ' value(0) goes to the grid's second column, and value(1) becomes the
                            ' row's Tag.
                            AddCollectedUserIfAbsent(_selectedFoldersGrid, KeyValuePair.Key, lstValues(0).ToString(), lstValues(1).ToString())

                        Next
                    End If

            End Select

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "RunBackgroundProcess")
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure:	AddCollectedUserIfAbsent
    ''' Description: To add a collected user to the selected accounts grid if it is not listed yet
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AddCollectedUserIfAbsent(ByRef objGrid As DataGridView,
                              ByRef strAccountName As String,
                              ByRef strAccountDomain As String,
                              ByVal strAccountType As String)

        ' Checks and fills _selectedFoldersGrid; the account is added only when ListItemPresentBR
        ' returns False for its name.
        Try
            'If the account is already present in the list, then skip it
            If Not ListItemPresentBR(_selectedFoldersGrid, strAccountName) Then
                AddCollectedUserRow(_selectedFoldersGrid, strAccountName, strAccountDomain, strAccountType)
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller's loop goes on with the next
            ' account.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedUsersToListview")
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure:	CollectSelectedUsers1
    ''' Description: To collect the selected users from the input treeview
    ''' </summary>
    ''' <param name="trvShareFolder">The input treeview</param>
    ''' <param name="blnIsCanelled">For the process to be cancelled</param>
    ''' <param name="blnCollect">To collect the selected users</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        ' Walks the top-level nodes of trvShareFolder, records each qualifying node in
        ' _permissionsByShare, and hands every top-level node to SearchSharesSubNodesUsers1 to
        ' search its subtree. Any exception is logged and ends the whole walk.
        Dim strSelectedNodeText As String = String.Empty
        Dim blnSelAll As Boolean = False
        Dim intCntr As Integer = 0
        Dim strTag As String = String.Empty


        Try
            Dim objTrvNode As TreeNode

            ' A node qualifies when its ImageKey is "checked1", its Tag is neither "server" nor
            ' "scanserver", and its Tag starts with "*$^&@".
            For Each objTrvNode In trvShareFolder.Nodes

                If objTrvNode IsNot Nothing And objTrvNode.ImageKey = "checked1" And Not (objTrvNode.Tag = "server" Or objTrvNode.Tag = "scanserver") Then
                    strTag = objTrvNode.Tag
                End If

                If (objTrvNode.ImageKey = "checked1") And Not (objTrvNode.Tag = "server" Or objTrvNode.Tag = "scanserver") Then
                    strSelectedNodeText = objTrvNode.Tag

                    ' Removes every occurrence of the prefix, not just the first, then trims
                    ' spaces.
                    Dim strText As String = strSelectedNodeText.Replace("*$^&@", "").Trim()

                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strSelectedNodeText) AndAlso _
                                        strSelectedNodeText.StartsWith("*$^&@") Then

                        ' Keyed by node text, so when two checked nodes share the same text the
                        ' first one found wins.
                        If Not _permissionsByShare.ContainsKey(objTrvNode.Text) Then
                            Dim lstValues As New List(Of String)
                            lstValues.Add(strText)
                            lstValues.Add(objTrvNode.Parent.Text)
                            _permissionsByShare.Add(objTrvNode.Text, lstValues)
                        End If

                    End If

                End If

                ' Called for every top-level node, checked or not, so checked accounts deeper in
                ' the tree are still found.
                SearchSharesSubNodesUsers1(objTrvNode, blnIsCanelled, blnCollect)

            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedUsers1")
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure:	SearchSharesSubNodesUsers1
    ''' Description: Get the node to be searched and to search the sub-nodes 
    '''              of the corresponding node recursively
    ''' </summary>
    ''' <param name="PresentNode">The input treenode to be searched</param>
    ''' <param name="blnIsCancelled">Identifies if the process is cancelled</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        ' Checks PresentNode and then each child by the same rule as CollectSelectedUsers1. It
        ' then recurses into each child, so every child is checked twice; the ContainsKey test
        ' makes the second check add nothing. A checked node tagged "UserList" brings in the saved
        ' accounts of the scan profile named by its text.
        Dim strDone As String = String.Empty
        Dim strSharePath As String = String.Empty
        Dim blnIsFirstTime As Boolean = False
        Dim i As Integer = 0
        ' A new dictionary is made on each call, so profile accounts do not carry over from one
        ' node to the next.
        Dim dctUserAccounts As New Dictionary(Of String, List(Of String))

        Try

            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSharePath = PresentNode.Tag
            End If

            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strDone = PresentNode.Tag
            End If

            ' When the node does not qualify, strDone is still empty and strText is empty as well.
            Dim strText As String = strDone.Replace("*$^&@", "").Trim()

            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strDone) AndAlso _
                                      strDone.StartsWith("*$^&@") Then

                If Not _permissionsByShare.ContainsKey(PresentNode.Text) Then
                    Dim lstValues As New List(Of String)
                    lstValues.Add(strText)
                    lstValues.Add(PresentNode.Parent.Text)
                    _permissionsByShare.Add(PresentNode.Text, lstValues)
                End If

            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strDone) AndAlso PresentNode.Tag = "UserList" Then
                statusupdater.OnProcessStatusUpdate("Loading... user and group accounts from scan profiles")

                ' Profile accounts skip _permissionsByShare and go straight to
                ' _selectedFoldersGrid.
                Call ReportHelpers.GetSavedUserAccounts(PresentNode.Text, dctUserAccounts)
                Call AddAccountsFromProfile(_selectedFoldersGrid, dctUserAccounts)


            End If

            If PresentNode.Nodes.Count > 0 Then

                For Each node As TreeNode In PresentNode.Nodes
                    If node IsNot Nothing Then
                        strSharePath = String.Empty
                        strSharePath = node.Tag
                        strDone = String.Empty
                        ' Child nodes are recorded here under the same prefix rule, before the
                        ' recursive call below checks them again.
                        If node.ImageKey = "checked1" And Not (node.Tag = "server" Or node.Tag = "scanserver") Then
                            strDone = node.Tag
                            Dim strText1 As String = strDone.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strDone) AndAlso _
                                strDone.StartsWith("*$^&@") Then

                                If Not _permissionsByShare.ContainsKey(node.Text) Then
                                    Dim lstValues As New List(Of String)
                                    lstValues.Add(strText1)
                                    lstValues.Add(node.Parent.Text)
                                    _permissionsByShare.Add(node.Text, lstValues)
                                End If
                            End If
                        End If
                    End If
                    ' Recurses for every child, checked or not. Depth grows with the depth of the
                    ' tree.
                    SearchSharesSubNodesUsers1(node, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' An exception in any node ends the search of this subtree only, after logging; the
            ' caller's loop goes on.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodesUsers1")
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure:	AddAccountsFromProfile
    ''' Description: To add the user and group accounts saved in a scan profile to the grid
    ''' </summary>
    ''' <param name="objListView">The grid to fill</param>
    ''' <param name="dctUserAccounts">The accounts of the scan profile</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub AddAccountsFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        ' One state object is shared by every row added in this call; its AddedRowIndex holds the
        ' index of the row added most recently.
        Dim objRowState As New ProfileRowState
        Dim objEntry As ProfileRowState.ProfileAccountEntry
        Dim objInvoker As ProfileRowState.ProfileAccountEntry.ProfileRowInvoker

        Try
            ' Each dictionary value must have at least two items: item 0 goes to the grid's second
            ' column and item 1 becomes the row Tag.
            If dctUserAccounts.Keys.Count > 0 Then
                For Each strAccountName As String In dctUserAccounts.Keys
                    objEntry = New ProfileRowState.ProfileAccountEntry
                    objEntry.Label = strAccountName
                    objEntry.Entries = New List(Of String)
                    ' The key comes from Keys, so the lookup always succeeds. The dictionary's own
                    ' list replaces the empty list assigned just above.
                    dctUserAccounts.TryGetValue(objEntry.Label, objEntry.Entries)

                    ' Accounts already in the grid, as reported by ListItemPresentBR, are skipped,
                    ' so loading the same profile twice adds no duplicates.
                    If Not ListItemPresentBR(objListView, objEntry.Label) Then
                        objInvoker = New ProfileRowState.ProfileAccountEntry.ProfileRowInvoker
                        objInvoker.Data = objEntry
                        objInvoker.Owner = objRowState
                        If objListView.InvokeRequired Then
                            'InvokeRequired required compares the thread ID of the
                            'calling thread to the thread ID of the creating thread.
                            'If these threads are different, it returns true.
                            objInvoker.Grid = objListView
                            ' Runs AddEntryRow on the grid's thread; it writes the same cells as
                            ' the direct branch below.
                            objListView.Invoke(New MethodInvoker(AddressOf objInvoker.AddEntryRow))
                        Else
                            objRowState.AddedRowIndex = objListView.Rows.Add()
                            objListView.Rows(objRowState.AddedRowIndex).Cells(0).Value() = objEntry.Label
                            objListView.Rows(objRowState.AddedRowIndex).Cells(1).Value() = objEntry.Entries(0).ToString()
                            objListView.Rows(objRowState.AddedRowIndex).Cells(2).Value() = "Remove"
                            objListView.Rows(objRowState.AddedRowIndex).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows(objRowState.AddedRowIndex).Cells(2).Style.Font = New Font("Tahoma", 9.0!, FontStyle.Underline)
                            objListView.Rows(objRowState.AddedRowIndex).Tag = objEntry.Entries(1).ToString()
                            objListView.ClearSelection()
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Errors are logged; rows added before the failure stay in the grid.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddAccountFromProfile")
        End Try
    End Sub


#End Region

#Region "class and event handler"
#End Region
    ''' <summary>Carries a share row (path, "Remove" link, tag) to the grid's thread, where it is added.</summary>
    Private Class RemovableRowBuilder
        ''' <summary>
        ''' Set only on the invoked path; the direct path in AddSharedFolderRow writes the grid
        ''' itself.
        ''' </summary>
        Public Grid As DataGridView
        Public AccountName As String
        Public Tag As String
        ''' <summary>
        ''' Holds the index returned by Rows.Add, used to address the new row's cells.
        ''' </summary>
        Public RowIndex As Integer
        ''' <summary>
        ''' Must run on the grid's thread and needs Grid set first.
        ''' </summary>
        Public Sub AddRemovableRow()
            RowIndex = Grid.Rows.Add()
            Grid.Rows(RowIndex).Cells(0).Value = AccountName
            Grid.Rows(RowIndex).Cells(1).Value = "Remove"
            Grid.Rows(RowIndex).Cells(1).Style.ForeColor = Color.Blue
            Grid.Rows(RowIndex).Cells(1).Style.Font = New Font("Tahoma", 9.0!, FontStyle.Underline)
            Grid.Rows(RowIndex).Tag = Tag
        End Sub
        ''' <summary>
        ''' Runs the same code as AddRemovableRow, so the row gets the same cells and Tag.
        ''' </summary>
        Public Sub AddRemovableRowWithTag()
            AddRemovableRow()
        End Sub
    End Class

    ''' <summary>Carries an account row (name, second value, "Remove" link, tag) to the grid's thread.</summary>
    Private Class AccountRowData
        Public Grid As DataGridView
        Public Path As String
        Public Permission As String
        Public Tag As String
        Public RowIndex As Integer
        ''' <summary>
        ''' Fills three columns, unlike RemovableRowBuilder's two: name, second value, then the
        ''' "Remove" link in column 2. Clears the selection afterwards.
        ''' </summary>
        Public Sub AddShareRow()
            RowIndex = Grid.Rows.Add()
            Grid.Rows(RowIndex).Cells(0).Value = Path
            Grid.Rows(RowIndex).Cells(1).Value = Permission
            Grid.Rows(RowIndex).Cells(2).Value = "Remove"
            Grid.Rows(RowIndex).Cells(2).Style.ForeColor = Color.Blue
            Grid.Rows(RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9.0!, FontStyle.Underline)
            Grid.Rows(RowIndex).Tag = Tag
            Grid.ClearSelection()
        End Sub
    End Class

    ''' <summary>A share whose access entries are listed for removal; each entry is put under the share in the account trees on the form's thread.</summary>
    Private Class AccountRemovalContext
        ''' <summary>
        ''' Gives the nested entry objects access back to the form's tree methods.
        ''' </summary>
        Public Wizard As frmManageSharePermissionWizard
        Public SharePath As String
        Public Class AccountEntryContext
            Public Ace As ACE_Information
            Public Parent As AccountRemovalContext
            ''' <summary>
            ''' Despite its name, adds nodes: the share path becomes the category node and the user
            ''' name its child in both trees. The entry's Permission is passed as the datatype
            ''' argument.
            ''' </summary>
            Public Sub RemoveAce()
                Parent.Wizard.AddUserAccountsToTree(Parent.SharePath, Ace.UserName, Ace.Permission)
            End Sub
        End Class
    End Class

    ''' <summary>Carries a scan profile's account (name, its values) to the grid's thread.</summary>
    Private Class ProfileRowState
        ''' <summary>
        ''' Written by each AddEntryRow call and by the direct branch in AddAccountsFromProfile.
        ''' </summary>
        Public AddedRowIndex As Integer
        Public Class ProfileAccountEntry
            Public Label As String
            ''' <summary>
            ''' Item 0 goes to column 1 and item 1 becomes the row Tag; fewer than two items makes
            ''' the row addition throw.
            ''' </summary>
            Public Entries As List(Of String)
            Public Class ProfileRowInvoker
                Public Data As ProfileAccountEntry
                Public Owner As ProfileRowState
                Public Grid As DataGridView
                ''' <summary>
                ''' Stores the index in the shared Owner rather than in this invoker, so
                ''' Owner.AddedRowIndex always holds the index of the row added most recently.
                ''' </summary>
                Public Sub AddEntryRow()
                    Owner.AddedRowIndex = Grid.Rows.Add()
                    Grid.Rows(Owner.AddedRowIndex).Cells(0).Value = Data.Label
                    Grid.Rows(Owner.AddedRowIndex).Cells(1).Value = Data.Entries(0).ToString()
                    Grid.Rows(Owner.AddedRowIndex).Cells(2).Value = "Remove"
                    Grid.Rows(Owner.AddedRowIndex).Cells(2).Style.ForeColor = Color.Blue
                    Grid.Rows(Owner.AddedRowIndex).Cells(2).Style.Font = New Font("Tahoma", 9.0!, FontStyle.Underline)
                    Grid.Rows(Owner.AddedRowIndex).Tag = Data.Entries(1).ToString()
                    Grid.ClearSelection()
                End Sub
            End Class
        End Class
    End Class
End Class
End Namespace
