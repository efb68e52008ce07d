' Manages the share and account lists of a power-search wizard form. Picking a saved profile loads
' its share paths into _shareDomains and starts the "AddProfileShares" status task;
' AddSharesFromProfile checks each path's format, the domain of its host and whether the path
' exists before adding it to the shares grid. Folder-exclusion patterns are read from the Manager
' Power Search database into SearchStartStringlist and SearchEndStringlist, then edited in a
' pattern dialog. Clicks on the two grids edit, remove or add rows, with row 0 acting as the "add"
' link. The grids and dialogs share _sharedFolderCollection and _permissionsTree, and the
' tree-based choices are handed to named status tasks.
Imports System.ServiceProcess
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices
Imports NTFSSecurityManagementSuiteCommon
Imports System.Collections.Generic
Imports Pelvera.Windows.Application.UI
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Placeholder text and empty text skip the profile lookup, so putting "--Select a Profile--"
    ''' back (as AddSharesFromProfile does on errors) starts no reload. UpdateControlStates runs on
    ''' every selection change.
    ''' </summary>
    Private Sub OnSavedProfileChanged(sender As Object, e As EventArgs) Handles ReportTypeComboBox.SelectedIndexChanged

        ' A fresh list is built for each change, filled by GetSavedShareFolders, then kept as
        ' _shareDomains for the "AddProfileShares" task.
        Dim objListView As New List(Of ShareDomainWrapper)
        Try
            If Me.ReportTypeComboBox.Items.Count > 0 Then
                If Me.ReportTypeComboBox.Text.ToString <> "--Select a Profile--" AndAlso Me.ReportTypeComboBox.Text.ToString <> "" Then
                    ReportHelpers.GetSavedShareFolders(Me.ReportTypeComboBox.Text, objListView)
                    Me._shareDomains = objListView
                    objStatusUpdater.StartProcess(Nothing, "AddProfileShares", Nothing)

                End If
            End If
            UpdateControlStates()
        Catch ex As Exception
            ' Failures are logged through the VB Err object and are not rethrown, so the form
            ' stays open.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cboSavedUserProfiiles")
        End Try

    End Sub


    ''' <summary>
    ''' Adds shares or folders from the profile to the grid
    ''' </summary>
    ''' <param name="objListView">The grid</param>
    ''' <param name="dctUserAccounts">The list of shares or folders to be added</param>
    ''' <remarks></remarks>
    Public Sub AddSharesFromProfile(ByRef objListView As DataGridView, dctUserAccounts As List(Of ShareDomainWrapper))
        ' Each wrapper goes through the same steps: drop one trailing backslash, require a valid
        ' UNC path, skip paths already in the grid, resolve the host's domain, check the path
        ' exists, then add a row.
        Dim objShareDomainWrapper As ShareDomainWrapper
        Dim strErrorStr As String
        Try
            Dim strComputerName As String = String.Empty
            Dim objTempAdsiInfo As Object = Nothing
            strErrorStr = String.Empty
            Dim blnIsRemoteComputer As Boolean = False
            ' Holds computer names whose domain lookup failed. Later entries on those hosts skip
            ' the lookup and are never added (see the check after NEXTTSHARE).
            Dim arrDCName As New List(Of String)
            If dctUserAccounts.Count > 0 Then
                blnIsRemoteComputer = False
                For Each objShareDomainWrapper In dctUserAccounts
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile")
                    Dim strUserAccount As String = objShareDomainWrapper.SharePath
                    blnIsRemoteComputer = False
                    ' For example "\\srv\data\" becomes "\\srv\data" for the checks below; the
                    ' grid row still gets the unmodified SharePath.
                    If Strings.Right(strUserAccount, 1) = "\" Then
                        strUserAccount = Mid(strUserAccount, 1, Len(strUserAccount) - 1)
                    End If
                    ' An invalid path stops the whole remaining list (Return), while domain or
                    ' access failures only skip the current entry.
                    If ReportHelpers.IsValidUNCPath(strUserAccount) = False Then
                        MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                        Me.ReportTypeComboBox.Text = "--Select a Profile--"
                        Return
                    End If
                    ' A path the grid already lists is ignored without a message.
                    If ReportHelpers.ListItemPresentBR(objListView, strUserAccount) Then
                    Else
                        Dim htDomain As String = String.Empty
                        Dim strHostName As String = String.Empty
                        ' Both editions reach NEXTDomain. When GB_FullVersion is False this lookup
                        ' runs first, and a failure here moves to the next entry before NEXTDomain
                        ' is reached.
                        If mGlob.GB_FullVersion = False Then
                            If mGlob.GetComputerNameFromUncPath(strUserAccount, strComputerName) Then
                                If arrDCName.Contains(strComputerName) = False Then
                                    ' A True result with an empty htDomain means no domain came
                                    ' back. The entry is skipped, but the host is not put in
                                    ' arrDCName, so later entries on it are looked up again.
                                    If mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, htDomain, strHostName, objTempAdsiInfo) = True Then
                                        If mGlob.ISEmpty(htDomain) = True Then
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                            Me.ReportTypeComboBox.Text = "--Select a Profile--"
                                            Continue For
                                        End If
                                    Else
                                        ' When objTempAdsiInfo is set, index 1 supplies the error
                                        ' text shown. It is then cleared so a later failure
                                        ' doesn't show a stale message.
                                        strErrorStr = "An unknown error occurred."
                                        If IsNothing(objTempAdsiInfo) = False Then
                                            strErrorStr = objTempAdsiInfo(1)
                                            objTempAdsiInfo = Nothing
                                        End If
                                        MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & _
                                               "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorStr, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                        Me.ReportTypeComboBox.Text = "--Select a Profile--"
                                        arrDCName.Add(strComputerName)
                                        Continue For
                                    End If
                                Else
                                    ' A host already known to fail jumps ahead; the same arrDCName
                                    ' test at NEXTDomain then sends it on to NEXTTSHARE, where it
                                    ' is dropped without another message.
                                    GoTo NEXTDomain
                                End If

                            End If
                        End If
NEXTDomain:
                        ' This is the lookup shared by both editions; its failure handling matches
                        ' the block above.
                        If mGlob.GetComputerNameFromUncPath(strUserAccount, strComputerName) Then
                            If arrDCName.Contains(strComputerName) = False Then
                                If mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, htDomain, strHostName, objTempAdsiInfo) = True Then
                                    If mGlob.ISEmpty(htDomain) = True Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                        Me.ReportTypeComboBox.Text = "--Select a Profile--"
                                        Continue For
                                    End If
                                Else
                                    strErrorStr = "An unknown error occurred."
                                    If IsNothing(objTempAdsiInfo) = False Then
                                        strErrorStr = objTempAdsiInfo(1)
                                        objTempAdsiInfo = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & _
                                           "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorStr, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    Me.ReportTypeComboBox.Text = "--Select a Profile--"
                                    arrDCName.Add(strComputerName)
                                    Continue For
                                End If
                            Else
                                GoTo NEXTTSHARE
                            End If
                        End If
NEXTTSHARE:
                        ' Entries whose host failed domain resolution are dropped here without a
                        ' further message.
                        If arrDCName.Contains(strComputerName) = False Then
                            ' Created lazily. The same collection is given to AddSharedFolderRow
                            ' here and to the grid click handlers.
                            If _sharedFolderCollection Is Nothing Then
                                _sharedFolderCollection = New Collection
                            End If
                            ' The path must exist as a folder or a file; otherwise the user is
                            ' told and the next entry is tried.
                            If System.IO.Directory.Exists(strUserAccount) = False And System.IO.File.Exists(strUserAccount) = False Then
                                MsgBox("Unable to access """ & strUserAccount & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                Continue For
                            End If
                            ' The row takes the profile's own SharePath and DomainName, not the
                            ' trimmed strUserAccount.
                            Me.AddSharedFolderRow(objListView, objShareDomainWrapper.SharePath, _sharedFolderCollection, objShareDomainWrapper.DomainName)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' An exception ends the loop, and rows already added stay in the grid.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddSharesFromProfile")

        End Try
    End Sub

    ''' <summary>
    ''' Loads the saved folder search patterns of a task from the database.
    ''' </summary>
    ''' <param name="strTaskName">Specifies the task name.</param>
    ''' <remarks></remarks>
    Public Sub GetSelectedFolderSearchOptions(ByVal strTaskName As String, ByRef SearchStartStringlist As List(Of String), ByRef SearchEndStringlist As List(Of String))
        ' Adds the SearchStartString and SearchEndString values of every row for strTaskName to
        ' the two lists passed in. The lists are not cleared, so repeated calls add only values
        ' not yet present. Matching uses List.Contains, so "Temp" and "temp" count as different
        ' entries.
        Dim blnConnection As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim TempString1 As String
        Dim TempString As String
        blnConnection = False
        Dim blnRecordset As Boolean = False
        Try
            ' The back end decides both the connection type and the table name. A file back end
            ' uses tblPowerSearchFolderSearchoption; any other uses
            ' ManagerPowerSearchtblPowerSearchFolderSearchoption.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection", "")
                ' Access back ends need an ADODB connection object created first; other back ends
                ' are opened by OpenDBConnectionEx, which fills objConnection.
                blnConnection = ReportHelpers.OpenConnection(objConnection, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            Else
                blnConnection = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If
            If blnConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecordset = CreateObject("ADODB.Recordset", "")
                    ' The task name is quoted through mGlob.Quotes. A forward-only cursor is
                    ' enough because each record is read once, in order.
                    blnRecordset = ReportHelpers.OpenRecordSet(objRecordset, "Select * from [tblPowerSearchFolderSearchoption] where [TaskName]=" & mGlob.Quotes(strTaskName), objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    blnRecordset = mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [ManagerPowerSearchtblPowerSearchFolderSearchoption] where [TaskName]=" & mGlob.Quotes(strTaskName))
                End If
                If blnRecordset = True Then
                    ' The loop runs only when the VB Err object holds no error number.
                    If Err.Number = 0 Then
                        Do While Not objRecordset.Eof
                            ' Each column is handled on its own, so a row with only a start
                            ' pattern still adds that pattern. Blank or whitespace-only values are
                            ' never added.
                            If IsDBNull(objRecordset!SearchStartString.value.ToString) <> True Then
                                TempString1 = objRecordset!SearchStartString.value.ToString
                                If SearchStartStringlist.Contains(objRecordset!SearchStartString.value.ToString) = False Then
                                    If Not String.IsNullOrWhiteSpace(objRecordset!SearchStartString.value.ToString) Then
                                        SearchStartStringlist.Add(objRecordset!SearchStartString.value.ToString)
                                    End If
                                End If
                            End If
                            If IsDBNull(objRecordset!SearchEndString.value.ToString) <> True Then
                                TempString = objRecordset!SearchEndString.value.ToString
                                If SearchEndStringlist.Contains(objRecordset!SearchEndString.value.ToString) = False Then
                                    If Not String.IsNullOrWhiteSpace(objRecordset!SearchEndString.value.ToString) Then
                                        SearchEndStringlist.Add(objRecordset!SearchEndString.value.ToString)
                                    End If

                                End If
                            End If

                            ' Advancing is what lets the Eof test end the loop.
                            objRecordset.Movenext()
                        Loop
                    End If
                    ' The recordset is closed only when it opened. The connection is closed
                    ' whenever it opened. Both use the close routine that matches the back end.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRecordset, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "GetSelectedFolderSearchOptions")
        End Try

    End Sub

    ''' <summary>
    ''' Runs on ImportButton clicks. When a saved search is loaded, its stored patterns for
    ''' SearchReportName are merged into the lists first. The lists then fill the dialog's start and
    ''' end list views. After the modal dialog closes, its lists replace the form's lists whatever
    ''' way the dialog was closed.
    ''' </summary>
    Private Sub OnSearchPatternClick(sender As Object, e As EventArgs) Handles ImportButton.Click
        Dim objEO As frmFolderSearchPattern = Nothing
        Dim TempString As String
        Dim TempString1 As String
        Dim ex As Exception

        Try
            objEO = Nothing
            objEO = New frmFolderSearchPattern
            objEO.DescriptionLabel.Text = "Enter search criteria to exclude sub-folders"

            ' The merge adds only patterns not already in the lists, so reopening the dialog does
            ' not duplicate them.
            If IsSearchLoaded = True Then
                GetSelectedFolderSearchOptions(SearchReportName, SearchStartStringlist, SearchEndStringlist)
            End If

            If SearchStartStringlist.Count <> 0 Then

                For Each TempString1 In SearchStartStringlist
                    ' Blank entries are left out. Adding at least one real entry enables that
                    ' side's text box and its remove and reset buttons.
                    If Not String.IsNullOrWhiteSpace(TempString1.Trim()) Then
                        objEO.StartTextBox.Enabled = True
                        objEO.StartListView.Items.Add(TempString1)
                        objEO.btnRemove.Enabled = True
                        objEO.btnReset.Enabled = True
                    End If
                Next

            End If
            If SearchEndStringlist.Count <> 0 Then
                For Each TempString In SearchEndStringlist
                    If Not String.IsNullOrWhiteSpace(TempString.Trim()) Then
                        objEO.EndTextBox.Enabled = True
                        objEO.EndListView.Items.Add(TempString)
                        objEO.btnEndRemove.Enabled = True
                        objEO.btnEndReset.Enabled = True
                    End If
                Next

            End If
            ' Empty lists leave nothing to remove or reset, so those buttons are disabled.
            If SearchStartStringlist.Count = 0 Then
                objEO.btnRemove.Enabled = False
                objEO.btnReset.Enabled = False
            End If
            If SearchEndStringlist.Count = 0 Then
                objEO.btnEndRemove.Enabled = False
                objEO.btnEndReset.Enabled = False
            End If
            objEO.ShowDialog()
            ' The form now holds the dialog's list objects, not copies of them.
            SearchStartStringlist = objEO.SearchStartStringList
            SearchEndStringlist = objEO.SearchEndStringList

            objEO.Dispose()
            objEO = Nothing
        Catch ex1 As Exception
            ex = ex1
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "btnSearchPattern_Click")
        End Try

    End Sub


    ''' <summary>
    ''' Handles CellClick on the shares grid. Row 0 is the "add" row. Column 3 opens folder options,
    ''' column 4 removes the row, and column 0 of the add row opens share selection. Header clicks
    ''' (row -1) are ignored.
    ''' </summary>
    Private Sub OnSharesGridCellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ResultsGrid.CellClick
        Dim objShareFolderInfo As SharedFolderInfo
        Dim strSharePath As String = ""
        Dim strDomainName As String = ""
        Dim objTempAdsiInfo As Object = Nothing
        ResultsGrid.Focus()
        Dim objDialogResult As DialogResult
        Dim objFrmShareSelection As frmShareSelection
        Dim objRow As DataGridViewRow
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 3 Then
                    If e.RowIndex <> 0 Then
                        objShareFolderInfo = New SharedFolderInfo

                        ' Column 0 holds the path, column 1 the include-subfolders flag, and
                        ' column 2 the depth text.
                        objShareFolderInfo.SharedFolderName = ResultsGrid.Rows(e.RowIndex).Cells(0).Value
                        objShareFolderInfo.IncludeSubFolders = ResultsGrid.Rows(e.RowIndex).Cells(1).Value

                        ' "All" and "Not Applicable" both map to level 0. Other text such as "3"
                        ' is converted to the number 3 on assignment.
                        If ResultsGrid.Rows(e.RowIndex).Cells(2).Value = "All" Or ResultsGrid.Rows(e.RowIndex).Cells(2).Value = "Not Applicable" Then
                            objShareFolderInfo.SubFolderLevel = 0
                        Else
                            objShareFolderInfo.SubFolderLevel = ResultsGrid.Rows(e.RowIndex).Cells(2).Value
                        End If


                        ' The dialog gets the shared collection, the grid itself with the clicked
                        ' row selected, and the row index.
                        objShareFolderInfo.SharedFoldersListCollection = _sharedFolderCollection
                        objShareFolderInfo.SourceSharedFoldersDataGridView = ResultsGrid
                        objShareFolderInfo.SourceSharedFoldersDataGridView.Rows(e.RowIndex).Selected = True

                        My.Forms.frmFolderOptions.SelectedRow = e.RowIndex
                        My.Forms.frmFolderOptions.gSharedFolderInfo = objShareFolderInfo

                        My.Forms.frmFolderOptions.ShowDialog()
                        ' Setting a My.Forms instance to Nothing disposes it, so the next click
                        ' builds a fresh frmFolderOptions.
                        My.Forms.frmFolderOptions = Nothing
                    End If
                ElseIf e.ColumnIndex = 4 Then
                    ' Row 0 can never be removed by this handler.
                    If e.RowIndex <> 0 Then
                        If ResultsGrid.Rows.Count > 1 Then
                            ResultsGrid.Rows.RemoveAt(e.RowIndex)
                        End If
                    End If
                ElseIf e.ColumnIndex = 0 And ResultsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                    ' The flag is set before the dialog opens. blnNotEnumerateShare is set through
                    ' the type name, not through objFrmShareSelection.
                    ReportHelpers.IsInputAlreadyGiven = True
                    objFrmShareSelection = New frmShareSelection
                    objDialogResult = New DialogResult

                    frmShareSelection.blnNotEnumerateShare = False

                    objFrmShareSelection.FileServerNotRequire = True
                    objDialogResult = objFrmShareSelection.ShowDialog()

                    If objDialogResult = DialogResult.OK Then

                        If IsNothing(_sharedFolderCollection) Then
                            _sharedFolderCollection = New Collection
                        End If
                        ' Button index 0 adds each ShareGrid row directly, using cell 0 as the
                        ' path and the row Tag as the domain. Index 1 (PermissionTree) and index 2
                        ' (FavoritesTree) store the tree in _permissionsTree for the
                        ' "CollectSelectedShares" task.
                        If objFrmShareSelection.SelectedButtonIndex = 0 Then
                            For Each objRow In objFrmShareSelection.ShareGrid.Rows

                                Me.AddSharedFolderRow(ResultsGrid, objRow.Cells(0).Value, _sharedFolderCollection, objRow.Tag)
                            Next
                        ElseIf objFrmShareSelection.SelectedButtonIndex = 2 Then
                            _permissionsTree = objFrmShareSelection.FavoritesTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                        ElseIf objFrmShareSelection.SelectedButtonIndex = 1 Then
                            _permissionsTree = objFrmShareSelection.PermissionTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                        End If

                    End If
                    ' Control states are refreshed whether or not the dialog returned OK.
                    UpdateControlStates()
                    objFrmShareSelection = Nothing
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "grdFolders_CellContentClick")
        End Try

    End Sub


    ''' <summary>
    ''' Handles CellClick on the accounts grid. Column 2 removes any row but row 0. Column 0 of the
    ''' "add" row opens user selection; its result is added directly or handed off as a tree, as in
    ''' the shares grid handler.
    ''' </summary>
    Private Sub OnAccountsGridCellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles SummaryGrid.CellClick
        Dim objDialogResult As New DialogResult
        Dim rowIndex As Integer
        Dim objfrmActions As frmUserSelection = Nothing
        Dim objRow As DataGridViewRow
        Dim dtrContainer As String
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 2 Then
                    If e.RowIndex <> 0 Then
                        If SummaryGrid.Rows.Count > 1 Then
                            SummaryGrid.Rows.RemoveAt(e.RowIndex)
                        End If
                        ' Cancel is disabled once no rows remain.
                        If SummaryGrid.Rows.Count = 0 Then
                            cmdCancel.Enabled = False
                        End If
                    End If
                ElseIf e.ColumnIndex = 0 And SummaryGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                    objfrmActions = New frmUserSelection
                    objDialogResult = objfrmActions.ShowDialog()

                    If objDialogResult = DialogResult.OK Then
                        If objfrmActions.SelectedButtonIndex = 0 Then
                            For Each objRow In objfrmActions.SelectedAccountsGrid.Rows
                                dtrContainer = objRow.Cells(0).Value
                                ' The duplicate check uses the account text as selected, while the
                                ' stored text is lower-cased.
                                If ReportHelpers.ListItemPresentBR(SummaryGrid, dtrContainer) = False Then
                                    rowIndex = SummaryGrid.Rows.Add

                                    SummaryGrid.Rows(rowIndex).Cells(0).Value = LCase(dtrContainer)

                                    ' Column 2 is styled as a blue, underlined link, since
                                    ' clicking it removes the row.
                                    SummaryGrid.Rows(rowIndex).Cells(2).Value = "Remove"
                                    SummaryGrid.Rows(rowIndex).Cells(2).Style.ForeColor = Color.Blue
                                    SummaryGrid.Rows(rowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

                                Else
                                    MessageBox.Show(mGlob.Quotes(dtrContainer) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            Next

                            ' Clearing selection keeps the newly added rows from showing as
                            ' selected.
                            SummaryGrid.ClearSelection()

                        ElseIf objfrmActions.SelectedButtonIndex = 2 Then
                            ' Index 2 (ScanProfilesTree) and index 1 (UserDomainTree) store the
                            ' tree in _permissionsTree for the "CollectSelectedUsers" task.
                            _permissionsTree = objfrmActions.ScanProfilesTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                        ElseIf objfrmActions.SelectedButtonIndex = 1 Then
                            _permissionsTree = objfrmActions.UserDomainTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                        End If


                    End If

                    objfrmActions = Nothing
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "grdSelectedAccounts_CellContentClick")
        End Try

    End Sub

    ''' <summary>
    ''' Resets the cursor whenever the pointer leaves a cell, so a hand cursor set by
    ''' OnSharesCellMouseMove doesn't linger.
    ''' </summary>
    Private Sub ResetSharesCursor(sender As Object, e As DataGridViewCellEventArgs) Handles ResultsGrid.CellMouseLeave
        ResultsGrid.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Shows a hand over clickable text: the add text in column 0, "Edit..." in column 3, and
    ''' "Remove" in column 4. The column 3 test also accepts a "Remove" value in column 4, so a row
    ''' with Remove but no Edit... still shows a hand over column 3.
    ''' </summary>
    Private Sub OnSharesCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles ResultsGrid.CellMouseMove
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 0 Then
                    If ResultsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                        ResultsGrid.Cursor = Cursors.Hand
                    Else
                        ResultsGrid.Cursor = Cursors.Default
                    End If

                ElseIf e.ColumnIndex = 3 Then
                    If ResultsGrid.Rows(e.RowIndex).Cells(3).Value = "Edit..." Or ResultsGrid.Rows(e.RowIndex).Cells(4).Value = "Remove" Then
                        ResultsGrid.Cursor = Cursors.Hand
                    Else
                        ResultsGrid.Cursor = Cursors.Default
                    End If
                ElseIf e.ColumnIndex = 4 Then
                    If ResultsGrid.Rows(e.RowIndex).Cells(4).Value = "Remove" Then
                        ResultsGrid.Cursor = Cursors.Hand
                    Else
                        ResultsGrid.Cursor = Cursors.Default
                    End If
                Else
                    ResultsGrid.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "grdFolders_CellMouseMove")
        End Try

    End Sub

    ''' <summary>
    ''' Resets the accounts grid cursor whenever the pointer leaves one of its cells.
    ''' </summary>
    Private Sub ResetAccountsCursor(sender As Object, e As DataGridViewCellEventArgs) Handles SummaryGrid.CellMouseLeave
        SummaryGrid.Cursor = Cursors.Default
    End Sub


End Class
End Namespace
