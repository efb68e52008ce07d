' Lists saved permission templates of six kinds (Grant, Revoke, Copy, Replace, ApplyCAP,
' RevokeCAP) in lstSavedReports, and lets the user view, edit and run, or delete them.
' ReloadReports fills the list from ReportHelpers kind by kind and writes the kind into subitem 2.
' The delete, edit and details handlers read that column to choose which Remove*, Edit* or
' LoadSearchSummaryfor* path to take, and text they do not match goes to the Revoke path. Each
' Edit* path opens the matching wizard on a fresh PermissionManagerinfo; if the user confirms a
' run, it hands that object to a PermissionAnalyser, logs the run, shows details and writes a
' history row. MObjReportInfo must be assigned from outside before any edit starts, because every
' Edit* path writes to it first.
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Most methods catch and log their own exceptions through mGlob.WriteToLog, so a failure ends the
''' current action and leaves the form open. AddHeaderItem, Check and GetSharedfolderlists have no
''' handler of their own and let errors reach their caller's handler.
''' </summary>
Public Class frmPermissionsTemplate

    ''' <summary>
    ''' Source name passed to mGlob.WriteToLog by this form's handlers.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSManager-Main-frmPermissionTemplate"
    ''' <summary>
    ''' Text of the placeholder row shown when no template of any kind is saved. AddHeaderItem and
    ''' EnableManipulationItems recognise that row by comparing row 0's text to this value ignoring
    ''' case, so the trailing space is part of the match.
    ''' </summary>
    Public Const NO_REPORT As String = "No saved search(s) found. "

    ''' <summary>
    ''' Set to False by each Remove*Search method after it deletes a template and reloads the list;
    ''' nothing in this form sets it to True.
    ''' </summary>
    Public Property IsSearchLoaded As Boolean = False
    ''' <summary>
    ''' Assigned from outside. Each Edit* method writes IsSearchReport and ReportKey on it before
    ''' opening its wizard, so if it is Nothing the exception is logged and no wizard opens. On a
    ''' confirmed run, the Grant, Revoke and Replace paths also refill it from the stored template
    ''' through PrepareReportInputParams.
    ''' </summary>
    Public Property MObjReportInfo As PermissionManagerinfo

    ''' <summary>
    ''' Declared WithEvents so that objStatusUpdater_ProcessStart receives its ProcessStart event;
    ''' showprocessMessage sends status text through the same instance.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)

    ''' <summary>
    ''' InitializeComponent must run first so that lstSavedReports and the three buttons exist
    ''' before Load fires.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Fills the list and sets the button states once, on first load; later refreshes come from the
    ''' Remove* methods, which call ReloadReports again.
    ''' </summary>
    Private Sub frmSearchMain_Load(sender As Object, _
                                        e As EventArgs) _
                                    Handles Me.Load
        Try
            ReloadReports()
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "frmSearchMain_Load")
        End Try


    End Sub

    ''' <summary>
    ''' Appends one row per template name in DctItems, with the dictionary value, the saved date, in
    ''' column 1 and templatetype in column 2. The delete, edit and details handlers read column 2
    ''' to choose a path, so templatetype must be one of the category strings that ReloadReports
    ''' passes. Rows are only appended, so the caller clears the list first. A name saved under two
    ''' categories shows as two rows that differ only in column 2.
    ''' </summary>
    Public Sub AddReportsToListView(ByVal DctItems As Dictionary(Of String, String), ByVal templatetype As String)
        Try
            ' An empty dictionary adds nothing. A Nothing dictionary throws here; the exception is
            ' logged, and ReloadReports goes on to the next kind.
            If DctItems.Count > 0 Then
                For Each pItem As String In DctItems.Keys

                    ' Starts empty, so a key without a value shows a blank date.
                    Dim searchdate As String = String.Empty
                    ' Always succeeds because pItem comes from this dictionary's own keys.
                    DctItems.TryGetValue(pItem, searchdate)

                    ' Skips the unsaved working entry and blank names, so neither can be selected,
                    ' edited or deleted from this list. The name test ignores case.
                    If (Not String.Equals(pItem, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) AndAlso Not String.IsNullOrEmpty(pItem)) Then

                        ' Adds the row with both key and text set to the template name, and with
                        ' the "report" image key from the list's image list.
                        lstSavedReports.Items.Add(pItem, pItem, "report")
                        ' The row just added is always the last one, because Add appends.
                        Dim LviFolder As ListViewItem = lstSavedReports.Items.Item(lstSavedReports.Items.Count - 1)
                        ' A row created by Add holds only its own text, as SubItems(0), so Count
                        ' is 1 and the Else branch builds the date and category columns. The If
                        ' branch applies only to a row that already has more than one subitem.
                        If LviFolder.SubItems.Count > 1 Then
                            LviFolder.SubItems(0).Text = searchdate
                            LviFolder.SubItems(1).Text = templatetype
                        Else
                            Dim subitem As ListViewItem.ListViewSubItem = New ListViewItem.ListViewSubItem()
                            subitem.Text = searchdate
                            Dim subitem1 As ListViewItem.ListViewSubItem = New ListViewItem.ListViewSubItem()
                            subitem1.Text = templatetype
                            ' Inserting at 1 and then at 2 puts the date before the category. The
                            ' row then has three subitems, which the SubItems(2) reads in the
                            ' button handlers depend on.
                            LviFolder.SubItems.Insert(1, subitem)
                            LviFolder.SubItems.Insert(2, subitem1)
                        End If
                    End If

                Next
            End If

        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "AddReportsToListView")
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the whole list from storage. It clears the list, loads the saved templates of each
    ''' kind for the "Permission Manager" category and appends them in a fixed order: Grant, Revoke,
    ''' Copy, Replace, ApplyCAP, RevokeCAP. It then sets the button states and either adds the
    ''' placeholder or selects the first row. If a loader throws, the remaining kinds, the button
    ''' update and the placeholder step are skipped and the error is logged, leaving a partial list.
    ''' </summary>
    Public Sub ReloadReports()
        Dim LDctGrantReports As New Dictionary(Of String, String)
        Dim LDctRevokeReports As New Dictionary(Of String, String)

        Dim LDctCopyReports As New Dictionary(Of String, String)
        Dim LDctReplaceReports As New Dictionary(Of String, String)
        Dim LDctApplyCAPReports As New Dictionary(Of String, String)


        Dim LDctRevokeCAPReports As New Dictionary(Of String, String)

        Try
            ' Clearing first matters because AddReportsToListView only appends; without it, each
            ' reload would add every row again.
            lstSavedReports.Items.Clear()

            ' Each loader returns a dictionary of template names and dates. The second argument to
            ' AddReportsToListView becomes the category text of each row.
            LDctGrantReports = ReportHelpers.LoadSavedReportsforGrant("Permission Manager")
            AddReportsToListView(LDctGrantReports, "Grant")

            LDctRevokeReports = ReportHelpers.LoadSavedReportsforRevoke("Permission Manager")
            AddReportsToListView(LDctRevokeReports, "Revoke")

            LDctCopyReports = ReportHelpers.LoadSavedReportsforCopy("Permission Manager")
            AddReportsToListView(LDctCopyReports, "Copy")

            LDctReplaceReports = ReportHelpers.LoadSavedReportsforReplace("Permission Manager")
            AddReportsToListView(LDctReplaceReports, "Replace")

            LDctApplyCAPReports = ReportHelpers.LoadSavedReportsforApplyCAP("Permission Manager")
            AddReportsToListView(LDctApplyCAPReports, "ApplyCAP")

            LDctRevokeCAPReports = ReportHelpers.LoadSavedReportsforRevokeCAP("Permission Manager")
            AddReportsToListView(LDctRevokeCAPReports, "RevokeCAP")

            ' Runs before AddHeaderItem, so when nothing was loaded it sees an empty list and
            ' disables Edit, Delete and Details. The placeholder added next keeps them disabled,
            ' because its text equals NO_REPORT.
            EnableManipulationItems()
            ' Gets all six dictionaries so that the "nothing saved" decision rests on the loaded
            ' counts rather than on the list rows. For example, if the Grant loader returns only
            ' "<New search(unsaved)>", its count is 1, AddReportsToListView skips that entry, no
            ' placeholder is added and the list stays empty.
            AddHeaderItem(LDctGrantReports, LDctApplyCAPReports, LDctRevokeReports, LDctRevokeCAPReports, LDctCopyReports, LDctReplaceReports)
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "ReloadReports")

        End Try

    End Sub

    ''' <summary>
    ''' Adds the NO_REPORT placeholder when all six dictionaries are empty, then selects the first
    ''' row unless that row is the placeholder. And does not short-circuit, so every Count is read;
    ''' a Nothing dictionary throws, and ReloadReports catches and logs it.
    ''' </summary>
    Private Sub AddHeaderItem(ByVal DctSavedGrantReports As Dictionary(Of String, String), ByVal DctSavedApplyCAPReports As Dictionary(Of String, String), DctSavedRevokeReports As Dictionary(Of String, String), DctSavedRevokeCAPReports As Dictionary(Of String, String), DctSavedCopyReports As Dictionary(Of String, String), DctSavedReplaceReports As Dictionary(Of String, String))
        If (DctSavedGrantReports.Count = 0 And DctSavedApplyCAPReports.Count = 0 And DctSavedRevokeCAPReports.Count = 0 And DctSavedCopyReports.Count = 0 And DctSavedReplaceReports.Count = 0 And DctSavedRevokeReports.Count = 0) Then
            Dim lviItem As New ListViewItem
            ' The placeholder has no subitems, so a SubItems(2) read on it would throw. The
            ' buttons stay disabled while it is the only row, which keeps the handlers from
            ' reaching that read.
            lviItem.Text = NO_REPORT

            lstSavedReports.Items.Add(lviItem)
        End If

        ' Selecting row 0 gives Edit, Delete and Details a default target after each reload. A
        ' real template whose name matched NO_REPORT, ignoring case, would be left unselected.
        If lstSavedReports.Items.Count > 0 AndAlso Not String.Equals(lstSavedReports.Items(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase) Then
            lstSavedReports.Items(0).Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Enables Edit, Delete and Details only when the list has at least one row and row 0 is not
    ''' the placeholder; otherwise it disables all three.
    ''' </summary>
    Public Sub EnableManipulationItems()


        Try
            If lstSavedReports.Items.Count > 0 AndAlso (Not String.Equals(lstSavedReports.Items(0).Text, NO_REPORT, StringComparison.InvariantCultureIgnoreCase)) Then
                ' Inside this branch Count is already above zero, so each IIf yields True. The
                ' Object that IIf returns is converted to Boolean on assignment.
                EditButton.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)
                DeleteButton.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)
                DetailsButton.Enabled = IIf(lstSavedReports.Items.Count > 0, True, False)
            Else
                EditButton.Enabled = False
                DeleteButton.Enabled = False
                DetailsButton.Enabled = False
            End If

        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "EnableManipulationItems")
        End Try
    End Sub

    ''' <summary>
    ''' Reads a stored template by name through the ReportHelpers getters and copies the values into
    ''' ReportInputInfoObject. The Grant getters run first, then the Replace getters run with the
    ''' same locals, so wherever a Replace getter sets a value it replaces what the Grant getter
    ''' left. Errors jump to lblError, are logged, and resume at lblProcessComplete, so the cursor
    ''' is restored on both paths. Properties assigned before a failing step keep their new values.
    ''' </summary>
    Private Sub PrepareReportInputParams(
                        ByRef SearchName As String,
                        ByRef ReportInputInfoObject As PermissionManagerinfo)
        ' From here on, a runtime error jumps to lblError instead of propagating to the caller.
        On Error GoTo lblError
        Dim dbsData As Object() = Nothing
        Dim LAppliedAceTypes As String = String.Empty
        Dim larrSourceShareList As New List(Of String)
        Dim larrObjPermissionList As New List(Of String)
        Dim larrSelectedAccountsForGrant1 As New List(Of String)
        Dim lstrApplyontoVal As String = String.Empty
        Dim lboolAllTarget As Boolean = False
        Dim lrboolIsApplyToFiles As Boolean = False
        Dim lboolApllyTargetchild As Boolean = False
        Dim lrboolApplyImmediate As Boolean = False
        Dim lboolResetallpermissions As Boolean = False
        Dim lboolAddwithexistpermissions As Boolean = False
        Dim lboolRemoveMappedGroups As Boolean = False
        Dim lrboolRemoveChildExplicity As Boolean = False
        Dim lboolAllowInheritance As Boolean = False
        Dim lboolCopyInheritance As Boolean = False
        Dim lrboolRemoveInheritance As Boolean = False
        Dim lboolIncludeDescendants As Boolean = False
        Dim lrboolReplaceExistPermissions As Boolean = False
        Dim lrboolAddNewPermissions As Boolean = False
        Dim lboolIsSourceFoldersGroupExists As Boolean = False
        Dim lboolIsSharedFoldersGroupExists As Boolean = False
        Dim larrSelectedUserList As New List(Of String)

        ' Repaints the form now, before the database reads below keep the UI thread busy.
        Refresh()

        ' Cursor.Current lasts only until the message loop runs again, so the wait cursor shows
        ' while these synchronous reads block. It is set back at lblProcessComplete.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ReportHelpers.GetSavedShareFolderListforGrant(SearchName, larrSourceShareList)

        ReportHelpers.GetSelectedAceListforGrant(SearchName, LAppliedAceTypes)

        ReportHelpers.GetSelectedPermissionsforGrant(SearchName, larrObjPermissionList)

        ' Fills the apply-onto value and the apply-immediately flag in one call.
        ReportHelpers.GetSelectedApplyontooptionforGrant(SearchName, lstrApplyontoVal, lrboolApplyImmediate)

        ' Fills eight Boolean flags by reference. Their order here must match the helper's
        ' parameter order, because a swap between Booleans would compile without complaint.
        ReportHelpers.GetSelectedApplyRules(SearchName,
                                         lboolResetallpermissions,
                                         lrboolRemoveChildExplicity,
                                         lboolRemoveMappedGroups,
                                         lboolAddwithexistpermissions,
                                         lboolAllowInheritance,
                                         lboolCopyInheritance,
                                         lrboolRemoveInheritance,
                                         lboolIncludeDescendants)
        ' Replaced further down by the Replace account list, so only that later result reaches
        ' SelectedAccounts.
        larrSelectedAccountsForGrant1 = ReportHelpers.GetSelectedAccountsForGrant(SearchName)

        ReportHelpers.GetSavedSearchShareFolderListforReplace(SearchName,
                                           lboolIsSourceFoldersGroupExists,
                                           lboolIsSharedFoldersGroupExists)

        ReportHelpers.GetSavedShareFolderListforReplace(SearchName,
                                             larrSourceShareList)
        ReportHelpers.GetSelectedAceListforReplace(SearchName,
                                        LAppliedAceTypes)

        ReportHelpers.GetSelectedPermissionsforReplace(SearchName,
                                            larrObjPermissionList)

        ReportHelpers.GetSelectedApplyontooptionforReplace(SearchName, lstrApplyontoVal, lrboolApplyImmediate)

        ' Overwrites the Grant account list fetched earlier; SelectedAccounts below receives this
        ' one.
        larrSelectedAccountsForGrant1 = ReportHelpers.GetSelectedAccountsForReplace(SearchName)


        ''Get All Replace Users

        larrSelectedUserList = ReportHelpers.GetSelectedUserAccountsForReplace(SearchName)

        ReportInputInfoObject.ReplaceExistPermissions = lrboolReplaceExistPermissions
        ReportInputInfoObject.ReplaceNewPermissions = lrboolAddNewPermissions

        ReportInputInfoObject.ApplyPermissions = larrObjPermissionList

        ' Stores the index of the last share rather than the count. Three shares give 2, and an
        ' empty list gives -1.
        ReportInputInfoObject.SharedFolderCounter = larrSourceShareList.Count - 1
        ' GroupsRequired and IsDialogCancelled are set to False on every call, whatever the object
        ' held before.
        ReportInputInfoObject.GroupsRequired = False
        ReportInputInfoObject.SharedFolderList = larrSourceShareList
        ReportInputInfoObject.IsDialogCancelled = False
        ReportInputInfoObject.SelectedAceTypes = LAppliedAceTypes
        ReportInputInfoObject.SelectedApplyonto = lstrApplyontoVal
        ' ReportKey is always the fixed ReportHelpers.REPORT_ID; it does not depend on the
        ' template.
        ReportInputInfoObject.ReportKey = ReportHelpers.REPORT_ID
        ReportInputInfoObject.SearchReportName = SearchName
        ReportInputInfoObject.SelectedAccounts = larrSelectedAccountsForGrant1
        ReportInputInfoObject.ResetAllPermissions = lboolResetallpermissions
        ReportInputInfoObject.AddwithExistAccPermissions = lboolAddwithexistpermissions
        ReportInputInfoObject.ResetExistAccPermissions = lboolRemoveMappedGroups
        ReportInputInfoObject.RemoveChildExplicity = lrboolRemoveChildExplicity
        ReportInputInfoObject.IncludeDescendants = lboolIncludeDescendants
        ReportInputInfoObject.ApplyImmediate = lrboolApplyImmediate
        ReportInputInfoObject.AllowInheritance = lboolAllowInheritance
        ReportInputInfoObject.CopyInheritance = lboolCopyInheritance
        ReportInputInfoObject.RemoveInheritance = lrboolRemoveInheritance

        ReportHelpers.LockWindowUpdate(0)
' Shared exit for both paths: the normal path falls through into it, and lblError resumes here.
lblProcessComplete:

        If Not IsNothing(dbsData) Then
            dbsData = Nothing
        End If

        ' Restores the default cursor on both paths, which is why the error handler resumes here
        ' instead of exiting.
        System.Windows.Forms.Cursor.Current = Cursors.Default

        ' Passing 0 runs on the shared exit path, so it also runs after an error.
        ReportHelpers.LockWindowUpdate(0)
        Exit Sub
' Logs under its own source and routine names rather than MODULE_NAME, so look for these entries
' under those names.
lblError:
        mGlob.WriteToLog(Err.Number, _
                         Err.Description, _
                         "frmARKBuiltinReport", _
                         "PrepareFolderPermissionsReport")

        ' Resume clears the error and continues at the exit label, so the cursor reset still runs.
        Resume lblProcessComplete

    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only where a handler is attached elsewhere. It closes the
    ''' form only when a row is selected; with no selection it does nothing.
    ''' </summary>
    Private Sub Cmdclose_Click(sender As Object, _
                                        e As EventArgs)
        Dim strReportName As String = String.Empty
        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                strReportName = lstSavedReports.SelectedItems(0).Text
                Me.Close()
            End If
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "cmdGenerate_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the selected template after a Yes/No confirmation, choosing the delete method by the
    ''' row's category in column 2. Each Remove* method reloads the list itself, so the selection
    ''' moves to the new first row afterwards. With no selection, a warning is shown instead.
    ''' </summary>
    Private Sub CmdDelete_Click(sender As Object, _
                                        e As EventArgs) Handles DeleteButton.Click
        Dim LStrSearchName As String = String.Empty
        Dim LStrReportCategory As String = String.Empty
        Dim LDlgResult As DialogResult = Nothing

        Try
            ' Removing Saved Report
            If lstSavedReports.SelectedItems.Count > 0 Then
                LStrSearchName = lstSavedReports.SelectedItems(0).Text
                ' Reads the category column filled by AddReportsToListView. On the placeholder row
                ' SubItems(2) throws, but Delete is disabled while that row is shown.
                LStrReportCategory = (lstSavedReports.SelectedItems(0).SubItems(2).Text)

                LDlgResult = MessageBox.Show("Do you want to delete search " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(LStrSearchName) & "?",
                                             GStr_MsgCap,
                                             MessageBoxButtons.YesNo,
                                             MessageBoxIcon.Question)
                ' Only an explicit Yes deletes; answering No leaves both storage and the list
                ' unchanged.
                If LDlgResult = Windows.Forms.DialogResult.Yes Then

                    ' Categories are compared ignoring case. Anything other than Grant, Copy,
                    ' Replace, ApplyCAP or RevokeCAP goes to the last branch.
                    If String.Equals(LStrReportCategory, "Grant", StringComparison.InvariantCultureIgnoreCase) Then
                        RemoveGrantSearch(LStrSearchName)
                    ElseIf String.Equals(LStrReportCategory, "Copy", StringComparison.InvariantCultureIgnoreCase) Then
                        RemoveCopySearch(LStrSearchName)
                    ElseIf String.Equals(LStrReportCategory, "Replace", StringComparison.InvariantCultureIgnoreCase) Then
                        RemoveReplaceSearch(LStrSearchName)
                    ElseIf String.Equals(LStrReportCategory, "ApplyCAP", StringComparison.InvariantCultureIgnoreCase) Then
                        ' CAP templates go to RemoveCAPSearch with their own table lists. ApplyCAP
                        ' clears two tables and RevokeCAP clears three, and each list ends with
                        ' its SearchReports table.
                        RemoveCAPSearch(LStrSearchName, New String() {"tblApplyCAPSharedFoldersList", "tblApplyCAPSearchReports"})
                    ElseIf String.Equals(LStrReportCategory, "RevokeCAP", StringComparison.InvariantCultureIgnoreCase) Then
                        RemoveCAPSearch(LStrSearchName, New String() {"tblRevokeCAPSharedFoldersList", "tblRevokeCAPOptions", "tblRevokeCAPSearchReports"})
                    Else
                        RemoveRevokeSearch(LStrSearchName)
                    End If
                End If
            Else
                ' Reached only when no row is selected. After a reload that means the user cleared
                ' the selection, because AddHeaderItem selects row 0.
                MessageBox.Show("Select any one report from the list of report.",
                                GStr_MsgCap,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "CmdDelete_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every row whose TaskName equals SearchName from the thirteen Replace tables, one
    ''' table at a time, then reloads the list and clears IsSearchLoaded. With the Access back end,
    ''' rows are removed from the PermissionManager.dat file. Otherwise, the SQL path prefixes
    ''' "PermissionManager" to each table name and uses a per-machine name built from NTFS_AUDITOR
    ''' and My.Computer.Name. Returns True unless a delete throws; a failure partway through leaves
    ''' the earlier tables cleared, skips the reload and returns False.
    ''' </summary>
    Public Function RemoveReplaceSearch(SearchName As String, Optional ParentWindow As IWin32Window = Nothing) As Boolean
        Dim rboolRemoveSearch As Boolean = False

        Try
            Dim arrTableNames() As String = New String() {"tblReplaceSharedFoldersList",
                                                         "tblReplaceAccountsList",
                                                         "tblReplaceReportHostInputSettings",
                                                         "tblReplaceSearchStringlist",
                                                         "tblReplaceHostsListForObjectEnum",
                                                         "tblReplaceLevels",
                                                         "tblReplaceSelectedAceTypes",
                                                         "tblReplaceUserAccountsList",
                                                         "tblReplaceoptions",
                                                         "tblReplaceSelectedApplyontoOption",
                                                         "tblReplaceAccountEnumerationInfo",
                                                         "tblReplaceSearchReports",
                                                         "tblReplaceSelectedPermissions"}
            ' The same TaskName filter is applied to every table, so all rows of this template are
            ' removed and rows of other templates stay.
            For Each pTable As String In arrTableNames
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.DeleteTableRows(pTable,
                           mGlob.CurrentPath("PermissionManager" & ".dat", True),
                           "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                Else
                    ReportHelpers.ZapSQLTable("PermissionManager" & pTable,
                                   mGlob.NTFS_AUDITOR & "-" & My.Computer.Name,
                                   "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                End If
            Next

            ' Reloading after the loop rebuilds the list from storage. The deleted row drops out,
            ' and the first remaining row is selected or the placeholder is shown.
            ReloadReports()
            IsSearchLoaded = False

            rboolRemoveSearch = True
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "RemoveSearch")
        End Try
        Return rboolRemoveSearch
    End Function
    ''' <summary>
    ''' Same deletion steps as RemoveReplaceSearch, over the twelve Revoke tables, which include the
    ''' orphaned-SID, folder-search and folder-level tables. CmdDelete_Click also uses it for any
    ''' category text it does not match.
    ''' </summary>
    Public Function RemoveRevokeSearch(SearchName As String, Optional ParentWindow As IWin32Window = Nothing) As Boolean
        Dim rboolRemoveSearch As Boolean = False

        Try
            Dim arrTableNames() As String = New String() {"tblRevokeSharedFoldersList",
                                                          "tblRevokeAccountsList",
                                                          "tblRevokeReportHostInputSettings", "tblRevokeSelectedOrphanedSIDs",
                                                          "tblRevokeHostsListForObjectEnum", "tblRevokeFolderSearch",
                                                          "tblRevokeSelectedAceTypes", "tblRevokeFolderLevels",
                                                          "tblRevokeSearchReports",
                                                          "tblRevokeoptions",
                                                          "tblRevokeSelectedPermissions", "tblRevokeAccountEnumerationInfo"
                                                         }
            For Each pTable As String In arrTableNames
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.DeleteTableRows(pTable,
                           mGlob.CurrentPath("PermissionManager" & ".dat", True),
                           "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                Else
                    ReportHelpers.ZapSQLTable("PermissionManager" & pTable,
                                   mGlob.NTFS_AUDITOR & "-" & My.Computer.Name,
                                   "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                End If
            Next

            ReloadReports()
            IsSearchLoaded = False

            rboolRemoveSearch = True
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "RemoveSearch")
        End Try
        Return rboolRemoveSearch
    End Function
    ''' <summary>
    ''' Same deletion pattern as RemoveReplaceSearch, over the given tables of a CAP template.
    ''' </summary>
    Public Function RemoveCAPSearch(SearchName As String, arrTableNames() As String) As Boolean
        Dim rboolRemoveSearch As Boolean = False

        Try
            ' arrTableNames comes from the caller. An empty array deletes nothing but still
            ' reloads and returns True; a Nothing array throws in For Each, so the method returns
            ' False.
            For Each pTable As String In arrTableNames
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.DeleteTableRows(pTable,
                           mGlob.CurrentPath("PermissionManager" & ".dat", True),
                           "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                Else
                    ReportHelpers.ZapSQLTable("PermissionManager" & pTable,
                                   mGlob.NTFS_AUDITOR & "-" & My.Computer.Name,
                                   "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                End If
            Next

            ReloadReports()
            IsSearchLoaded = False

            rboolRemoveSearch = True
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "RemoveSearch")
        End Try
        Return rboolRemoveSearch
    End Function
    ''' <summary>
    ''' Same deletion steps as RemoveReplaceSearch, over the ten Grant tables, including the
    ''' apply-rules and apply-onto tables.
    ''' </summary>
    Public Function RemoveGrantSearch(SearchName As String, Optional ParentWindow As IWin32Window = Nothing) As Boolean
        Dim rboolRemoveSearch As Boolean = False

        Try
            Dim arrTableNames() As String = New String() {"tblGrantSharedFoldersList",
                                                          "tblGrantAccountsList",
                                                          "tblGrantReportHostInputSettings",
                                                         "tblGrantHostsListForObjectEnum",
                                                         "tblGrantSelectedAceTypes", "tblGrantSelectedApplyRules", "tblGrantSelectedApplyontoOption",
                                                         "tblGrantAccountEnumerationInfo", "tblGrantSearchReports",
                                                         "tblGrantSelectedPermissions"}
            For Each pTable As String In arrTableNames
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.DeleteTableRows(pTable,
                           mGlob.CurrentPath("PermissionManager" & ".dat", True),
                           "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                Else
                    ReportHelpers.ZapSQLTable("PermissionManager" & pTable,
                                   mGlob.NTFS_AUDITOR & "-" & My.Computer.Name,
                                   "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                End If
            Next
            ReloadReports()
            IsSearchLoaded = False

            rboolRemoveSearch = True
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "RemoveSearch")
        End Try
        Return rboolRemoveSearch
    End Function
    ''' <summary>
    ''' Opens the wizard for the selected template according to its category. Matching here is
    ''' ordinal and case-sensitive, unlike in delete and details. It still matches because
    ''' ReloadReports writes the category strings with exactly this casing. ApplyCAP and RevokeCAP
    ''' also need Check to pass. Copy in an evaluation build also needs CheckCopy to pass.
    ''' </summary>
    Private Sub CmdEdit_Click(sender As Object, _
                              e As EventArgs) Handles EditButton.Click

        Dim LOSMajorVersion As Integer
        Dim LOSMinorVersion As Integer
        Dim LStrReportCategory As String = String.Empty
        ' The OS version is read once here and passed to Check; Check reads the build number
        ' itself.
        LOSMajorVersion = Environment.OSVersion.Version.Major
        LOSMinorVersion = Environment.OSVersion.Version.Minor
        Try
            ' Every Edit* method reads SelectedItems(0) again and is called only from here, so
            ' this check covers them too.
            If lstSavedReports.SelectedItems.Count > 0 Then
                LStrReportCategory = (lstSavedReports.SelectedItems(0).SubItems(2).Text)
                If String.Equals("Grant", LStrReportCategory) Then
                    EditGrantReport()
                ElseIf String.Equals("Replace", LStrReportCategory) Then
                    EditReplaceReport()
                ElseIf String.Equals("ApplyCAP", LStrReportCategory) Then
                    If Check(LOSMajorVersion, LOSMinorVersion) = True Then
                        EditApplyCAP()
                    End If
                ElseIf String.Equals("RevokeCAP", LStrReportCategory) Then
                    If Check(LOSMajorVersion, LOSMinorVersion) = True Then
                        EditRevokeCAP()
                    End If
                ElseIf String.Equals("Copy", LStrReportCategory) Then
                    ' Only evaluation builds are limited; other builds open Copy templates
                    ' directly.
                    If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.EVALUATION Then
                        ' CheckCopy returns False when ten or more copy runs are already recorded,
                        ' and also when it cannot open the connection or the recordset.
                        If CheckCopy() = False Then
                            MsgBox("This Evaluation version allows you to perform up to a maximum of 10 copy operations during the Evaluation period.",
                            MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, GStr_MsgCap)
                        Else
                            EditCopyReport()
                        End If
                    Else
                        EditCopyReport()
                    End If
                Else
                    ' Rows with category "Revoke" reach this branch, as does any text not matched
                    ' above.
                    EditRevokeReport()
                End If
            Else
                MessageBox.Show("Select any one report from the list of report.",
                                GStr_MsgCap,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "cmdEdit_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Counts history rows in tblViewReport whose TaskName starts with "&lt;Copy Permissions&gt;"
    ''' and returns True while fewer than ten exist. For Access it opens an ADODB connection; for
    ''' SQL Server it uses the helper's connection and puts the GetTableResName prefix before the
    ''' table name. Under On Error Resume Next a failing statement is skipped rather than raised.
    ''' When the connection or the recordset does not open, the function reaches its end without a
    ''' Return and yields False.
    ''' </summary>
    Private Function CheckCopy() As Boolean
        On Error Resume Next
        Dim objConnection As Object = Nothing
        Dim lrblnConnectionopened As Boolean = False
        Dim lstrSQL As String
        Dim larrSearchListSource As Object = Nothing
        Dim lrblnRecordsetOpened As Boolean = False
        ' Increased once for each matching row.
        Dim COunter As Integer = 0
        Dim tableResName As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            lrblnConnectionopened = ReportHelpers.OpenConnection(objConnection, StartupModule.GObj_DataHandler.DbName("ViewReport"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            lrblnConnectionopened = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("ViewReport"))
            tableResName = StartupModule.GObj_DataHandler.GetTableResName("ViewReport")
        End If
        If lrblnConnectionopened Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                larrSearchListSource = CreateObject("ADODB.Recordset")
                ' EditCopyReport writes its history rows under a task name that starts with "<Copy
                ' Permissions>", the prefix matched here.
                lstrSQL = "Select * from [tblViewReport] Where TaskName like '<Copy Permissions>%' ORDER BY Date"
                lrblnRecordsetOpened = (ReportHelpers.OpenRecordSet(larrSearchListSource, lstrSQL, objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' On SQL Server, the table name carries the prefix from GetTableResName in front
                ' of tblViewReport.
                lstrSQL = "Select * from [" & tableResName & "tblViewReport] Where TaskName like '<Copy Permissions>%' ORDER BY Date"
                lrblnRecordsetOpened = (mGlob.OpenRecordsetEx(objConnection, larrSearchListSource, lstrSQL))
            End If
            If lrblnRecordsetOpened = True Then
                ' A forward-only read; EOF turns True after the last row has been passed.
                Do Until larrSearchListSource.EOF
                    COunter += 1
                    ' Stops at the tenth row. With nine rows the loop ends with COunter at 9 and
                    ' returns True; a tenth row makes COunter 10 and returns False.
                    If COunter >= 10 Then
                        Return False
                    End If
                    larrSearchListSource.MoveNext()
                Loop
                Return True
            Else
                ' Closes the recordset with the helper that matches the back end that opened it.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(larrSearchListSource, True)
                Else
                    ReportHelpers.CloseRecordsetEx(larrSearchListSource)
                End If
            End If
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ReportHelpers.CloseConnection(objConnection)
        Else
            ReportHelpers.CloseDBConnectionEx(objConnection)
        End If
    End Function

    ''' <summary>
    ''' Allows the CAP wizards only on Windows version 6.2 with build 9200 or 8400. Any other minor
    ''' version or build under major 6 shows a warning and returns False. A major version other than
    ''' 6 returns False without a message, because the function ends without a Return. Examples: 6.2
    ''' with build 9200 gives True; 6.1 gives the warning and False; 10.0 gives False silently.
    ''' </summary>
    Private Function Check(LOSMajorVersion As Integer, LosMinorVersion As Integer) As Boolean
        If LOSMajorVersion = 6 Then
            If LosMinorVersion = 2 Then
                ' Build is read here directly; it is not passed in like major and minor.
                If (Environment.OSVersion.Version.Build = 9200) Or (Environment.OSVersion.Version.Build = 8400) Then
                    Return True
                Else
                    MsgBox("The DAC feature can run on either Windows 8 or Windows Sever 2012 computer only.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Return False

                End If
            Else
                MsgBox("The DAC feature can run on either Windows 8 or Windows Sever 2012 computer only.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Opens the Replace wizard on the selected template with a fresh PermissionManagerinfo, which
    ''' the wizard fills. If the wizard is not cancelled, it asks whether to run now. On Yes it
    ''' refills MObjReportInfo from the stored template, checks the share domains and runs the
    ''' analyser's "CopyAccountRules" on the wizard's object. It then logs, reports status, shows
    ''' details and adds a history row. Replace templates are therefore run and logged as Copy
    ''' Account operations.
    ''' </summary>
    Private Sub EditReplaceReport()
        Dim lstrSearchName As String = String.Empty
        Dim DlgReplacePermissionsWizard As frmReplacePermissionsWizard
        Dim ManagerSelectionInfoObject As New PermissionManagerinfo
        Dim lDlgResult As DialogResult
        Dim lprojectObj As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Try
            lstrSearchName = lstSavedReports.SelectedItems(0).Text
            DlgReplacePermissionsWizard = New frmReplacePermissionsWizard()
            ' MObjReportInfo must be set before this call. If it is Nothing, this line throws
            ' before the wizard is shown, and the error is logged.
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = ReportHelpers.REPORT_ID





            ' The wizard gets this object and fills it; everything after ShowDialog reads the
            ' user's choices from it.
            DlgReplacePermissionsWizard.ManagerSelectionInfoObject = ManagerSelectionInfoObject
            DlgReplacePermissionsWizard.IsSearchLoaded = True
            DlgReplacePermissionsWizard.SearchReportName = lstrSearchName

            lDlgResult = DlgReplacePermissionsWizard.ShowDialog()

            ' Both checks must pass: a Cancel result, or IsDialogCancelled set on the object,
            ' leaves without asking to run.
            If lDlgResult <> Windows.Forms.DialogResult.Cancel AndAlso Not ManagerSelectionInfoObject.IsDialogCancelled Then

                Dim result As DialogResult = MessageBox.Show("Search '" & lstrSearchName & "' updated successfully. Do you want to run this Changes now?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = Windows.Forms.DialogResult.Yes Then
                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lstrSearchName = lstSavedReports.SelectedItems(0).Text
                    ' Refills MObjReportInfo from the stored template; the analyser below gets
                    ' ManagerSelectionInfoObject, the wizard's object, instead.
                    PrepareReportInputParams(lstrSearchName, MObjReportInfo)
                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = lstrSearchName
                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lprojectObj.BRSelectionInfoObject = ManagerSelectionInfoObject
                    ' Warns for each share whose computer's domain cannot be found; the run
                    ' continues whatever the result.
                    GetSharedfolderlists(ManagerSelectionInfoObject.SharedFolderList)
                    ' The string chooses which rule set the analyser runs on the object assigned
                    ' just above.
                    lprojectObj.Collect("CopyAccountRules")
                    mGlob.CopyAccountpermissionlognew("<Copy Account permissions>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.SelectedReplaceAccounts, ManagerSelectionInfoObject.SelectedAccounts,
                    ManagerSelectionInfoObject.ApplyPermissions, ManagerSelectionInfoObject.SelectedAceTypes, ManagerSelectionInfoObject.SelectedApplyonto, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.ReplaceExistPermissions)
                    ' Reports the status and error text that the run left on the wizard's object.
                    mGlob.TaskStatusReport(ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    ReportHelpers.LoadAppliedCopyAccountpermissionsDetail("<Copy Account permissions Report>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.SelectedReplaceAccounts, ManagerSelectionInfoObject.SelectedAccounts, ManagerSelectionInfoObject.ApplyPermissions, ManagerSelectionInfoObject.SelectedAceTypes, ManagerSelectionInfoObject.SelectedApplyonto, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    ' The history row's task name ends with the template's name (the history view picks the kind by the name's start).
                    ReportHelpers.AddCopyAccountReport("<Copy Account permissions> " & lstrSearchName, ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.SelectedReplaceAccounts, ManagerSelectionInfoObject.SelectedAccounts, ManagerSelectionInfoObject.ApplyPermissions, ManagerSelectionInfoObject.SelectedAceTypes, ManagerSelectionInfoObject.SelectedApplyonto, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    lprojectObj = Nothing
                End If
                ' Reached after any wizard that was not cancelled, whether the user chose to run
                ' or not; the cancel path exits before these lines.
                ManagerSelectionInfoObject = Nothing
                DlgReplacePermissionsWizard.Close()
                DlgReplacePermissionsWizard = Nothing
            Else
                Exit Sub
            End If

        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "EditCopyAccountReport")


        End Try
    End Sub

    ''' <summary>
    ''' Same flow as EditReplaceReport with the Revoke wizard and "RevokeRules", except that the
    ''' wizard also gets new scheduled-task settings before it opens. Its log, detail and history
    ''' calls pass the orphaned SIDs, the ACE type list and the replace-entries map along with the
    ''' usual lists.
    ''' </summary>
    Private Sub EditRevokeReport()
        Dim lstrSearchName As String = String.Empty

        Dim DlgRevokePermissionsWizard As RevokePermissionWizard

        Dim ManagerSelectionInfoObject As New PermissionManagerinfo
        Dim lDlgResult As DialogResult
        Dim lprojectObj As NTFSManagerAnalyser.PermissionAnalyser = Nothing

        Try
            lstrSearchName = lstSavedReports.SelectedItems(0).Text
            DlgRevokePermissionsWizard = New RevokePermissionWizard()
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = ReportHelpers.REPORT_ID





            DlgRevokePermissionsWizard.ManagerSelectionInfoObject = ManagerSelectionInfoObject
            DlgRevokePermissionsWizard.IsSearchLoaded = True
            DlgRevokePermissionsWizard.SearchReportName = lstrSearchName
            ' Run later creates a new task, as from the main window.
            DlgRevokePermissionsWizard.gTaskSettings = New ScheduledTaskInfo2 With {.Mode = "Create", .TaskType = ReportHelpers.PermissionType.PermissionTypeRevoke, .ScheduledPermissionCategory = ReportHelpers.PermissionCategory.PERMISSIONS_REVOKE_PERMISSIONS}
            ' Gets the settings built on the line above and runs before ShowDialog, so whatever it
            ' stages is in place while the wizard is open.
            ReportHelpers.MoveDataForRevokeTask("Temp", DlgRevokePermissionsWizard.gTaskSettings)
            lDlgResult = DlgRevokePermissionsWizard.ShowDialog()

            If lDlgResult <> Windows.Forms.DialogResult.Cancel AndAlso Not ManagerSelectionInfoObject.IsDialogCancelled Then

                Dim result As DialogResult = MessageBox.Show("Search '" & lstrSearchName & "' updated successfully. Do you want to run this Changes now?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = Windows.Forms.DialogResult.Yes Then
                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lstrSearchName = lstSavedReports.SelectedItems(0).Text
                    PrepareReportInputParams(lstrSearchName, MObjReportInfo)
                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = lstrSearchName

                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lprojectObj.BRSelectionInfoObject = ManagerSelectionInfoObject
                    GetSharedfolderlists(ManagerSelectionInfoObject.SharedFolderList)
                    ' Runs the revoke rules on the wizard's object; the calls below pass values
                    ' such as SelectedAceTypeList and ReplacePermissionsEntries from that same
                    ' object.
                    lprojectObj.Collect("RevokeRules")
                    mGlob.Revokepermissionlognew("<Revoke permissions>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.SelectedAccounts, ManagerSelectionInfoObject.ApplyPermissions, ManagerSelectionInfoObject.SelectedAceTypeList, ManagerSelectionInfoObject.SelectedApplyonto, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.OrphanedSID, ManagerSelectionInfoObject.SelectedAceTypes, ManagerSelectionInfoObject.ReplacePermissionsEntries)
                    mGlob.TaskStatusReport(ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    ' Shows this form's own modal detail dialog, so the history row below is
                    ' written only after the user closes it.
                    LoadAppliedRevokepermissionDetail("<Revoke permission Report>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.SelectedAccounts, ManagerSelectionInfoObject.ApplyPermissions, ManagerSelectionInfoObject.SelectedAceTypeList, ManagerSelectionInfoObject.SelectedApplyonto, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.OrphanedSID, ManagerSelectionInfoObject.SelectedAceTypes, ManagerSelectionInfoObject.ReplacePermissionsEntries)
                    ' The history row's task name ends with the template's name (the history view picks the kind by the name's start).
                    ReportHelpers.AddRevokeReport("<Revoke permissions> " & lstrSearchName, ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.SelectedAccounts, ManagerSelectionInfoObject.ApplyPermissions, ManagerSelectionInfoObject.SelectedAceTypeList, ManagerSelectionInfoObject.SelectedApplyonto, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription, ManagerSelectionInfoObject.OrphanedSID, ManagerSelectionInfoObject.SelectedAceTypes, ManagerSelectionInfoObject.ReplacePermissionsEntries)
                    lprojectObj = Nothing
                End If
                ManagerSelectionInfoObject = Nothing
                DlgRevokePermissionsWizard.Close()
                DlgRevokePermissionsWizard = Nothing
            Else
                Exit Sub
            End If
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "EditRevokeReport")

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as EditReplaceReport with the Grant wizard and "GrantRules". The details come from
    ''' this form's modal LoadAppliedGrantpermissionsDetail, and the history row follows after that
    ''' dialog closes.
    ''' </summary>
    Private Sub EditGrantReport()
        Dim lstrSearchName As String = String.Empty

        Dim DlgGrantpermissionsWizard As GrantPermissionWizard

        Dim ManagerSelectionInfoObject As New PermissionManagerinfo
        Dim lDlgResult As DialogResult
        Dim lprojectObj As NTFSManagerAnalyser.PermissionAnalyser = Nothing

        Try
            lstrSearchName = lstSavedReports.SelectedItems(0).Text
            DlgGrantpermissionsWizard = New GrantPermissionWizard
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = ReportHelpers.REPORT_ID





            DlgGrantpermissionsWizard.ManagerSelectionInfoObject = ManagerSelectionInfoObject
            DlgGrantpermissionsWizard.IsSearchLoaded = True
            DlgGrantpermissionsWizard.SearchReportName = lstrSearchName
            lDlgResult = DlgGrantpermissionsWizard.ShowDialog()

            If lDlgResult <> Windows.Forms.DialogResult.Cancel AndAlso Not ManagerSelectionInfoObject.IsDialogCancelled Then

                Dim result As DialogResult = MessageBox.Show("Search '" & lstrSearchName & "' updated successfully. Do you want to run this Changes now?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = Windows.Forms.DialogResult.Yes Then
                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lstrSearchName = lstSavedReports.SelectedItems(0).Text
                    PrepareReportInputParams(lstrSearchName, MObjReportInfo)
                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = lstrSearchName

                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lprojectObj.BRSelectionInfoObject = ManagerSelectionInfoObject
                    GetSharedfolderlists(ManagerSelectionInfoObject.SharedFolderList)
                    lprojectObj.Collect("GrantRules")
                    mGlob.Grantpermissionlognew("<Grant permissions>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.SelectedAccounts, ManagerSelectionInfoObject.ApplyPermissions, ManagerSelectionInfoObject.SelectedAceTypes, ManagerSelectionInfoObject.SelectedApplyonto, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions)
                    mGlob.TaskStatusReport(ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    ' The detail form gets the report title as its name argument and the template
                    ' name in the ReportKey position.
                    LoadAppliedGrantpermissionsDetail("<Grant permissions Report>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.SelectedAccounts, ManagerSelectionInfoObject.ApplyPermissions, ManagerSelectionInfoObject.SelectedAceTypes, ManagerSelectionInfoObject.SelectedApplyonto, ManagerSelectionInfoObject.SearchReportName)
                    ' The history row's task name ends with the template's name (the history view picks the kind by the name's start).
                    ReportHelpers.AddGrantReport("<Grant permissions> " & lstrSearchName, ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.SelectedAccounts, ManagerSelectionInfoObject.ApplyPermissions, ManagerSelectionInfoObject.SelectedAceTypes, ManagerSelectionInfoObject.SelectedApplyonto, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    lprojectObj = Nothing
                End If
                ManagerSelectionInfoObject = Nothing
                DlgGrantpermissionsWizard.Close()
                DlgGrantpermissionsWizard = Nothing
            Else
                Exit Sub
            End If

        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "EditGrantReport")

        End Try
    End Sub

    ''' <summary>
    ''' For each share path in the list, extracts the computer name and looks up its domain, warning
    ''' the user when the domain is empty or the lookup fails. A path from which no computer name
    ''' can be extracted is skipped without a message. Nothing is returned or stored; the only
    ''' effects are the warnings and the cursor. A Nothing list throws, and the calling Edit* method
    ''' logs it.
    ''' </summary>
    Private Sub GetSharedfolderlists(ByVal larrListViewTarget As List(Of String))
        Dim ComputerName As String = String.Empty
        Dim errorDescription As String = String.Empty

        ' Uses Me.Cursor, which lasts until it is set again, unlike Cursor.Current; it is set back
        ' to the arrow at the end.
        Me.Cursor = Cursors.WaitCursor


        Dim itm As String
        Dim strDomain As String
        Dim strError As String
        Dim larrErr As Object

        For Each itm In larrListViewTarget
            If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(itm, ComputerName)) Then
                strDomain = String.Empty
                strError = String.Empty
                ' The outputs for each share are reset on every pass so that a previous share's
                ' domain or error does not carry over.
                larrErr = Nothing
                If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ComputerName, _
                                            Nothing, _
                                            Nothing, _
                                            True, _
                                            Me.Handle.ToInt32, _
                                            strDomain, _
                                            strError, _
                                            larrErr)) Then
                    ' A successful lookup that returns an empty domain still gets a warning naming
                    ' the share.
                    If (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain)) Then
                        MsgBox("Unable to determine the domain to which the computer belongs for the share " & itm, MsgBoxStyle.Exclamation, GStr_MsgCap)
                    End If
                Else
                    errorDescription = "An unknown error occurred."
                    If (Not IsNothing(larrErr)) Then
                        errorDescription = larrErr(1)
                        larrErr = Nothing
                    End If
                    ' The warning names the share path, so the user can tell which entry failed.
                    MsgBox("Unable to determine domain name to which the computer belongs for the share " & itm, MsgBoxStyle.Exclamation, GStr_MsgCap)

                End If
            End If
        Next

        ' Puts back the arrow cursor once every share has been checked.
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Shows the stored summary of the selected template in a modal SearchSummaryForm. The loader
    ''' is chosen by the category column, with the same case-insensitive matching and Revoke
    ''' fallback as delete. The form is created before the selection test, so with no selection it
    ''' is created but never shown.
    ''' </summary>
    Private Sub CmdDetails_Click(sender As Object, _
                                        e As EventArgs) Handles DetailsButton.Click
        Dim rfrmReportDetails As New SearchSummaryForm
        Dim lStrSearchName As String = String.Empty
        Dim lStrReportCategory As String = String.Empty
        Try
            If lstSavedReports.SelectedItems.Count > 0 Then
                lStrSearchName = lstSavedReports.SelectedItems(0).Text
                lStrReportCategory = (lstSavedReports.SelectedItems(0).SubItems(2).Text)
                If String.Equals(lStrReportCategory, "Grant", StringComparison.InvariantCultureIgnoreCase) Then
                    rfrmReportDetails.LoadSearchSummaryforGrant(lStrSearchName)
                    ' ShowDialog blocks until the summary closes. The form is then disposed,
                    ' because closing a modal form does not dispose it.
                    rfrmReportDetails.ShowDialog()
                    rfrmReportDetails.Dispose()
                    rfrmReportDetails = Nothing
                ElseIf String.Equals(lStrReportCategory, "Copy", StringComparison.InvariantCultureIgnoreCase) Then
                    rfrmReportDetails.LoadSearchSummaryforCopy(lStrSearchName)
                    rfrmReportDetails.ShowDialog()
                    rfrmReportDetails.Dispose()
                    rfrmReportDetails = Nothing
                ElseIf String.Equals(lStrReportCategory, "Replace", StringComparison.InvariantCultureIgnoreCase) Then
                    rfrmReportDetails.LoadSearchSummaryforReplace(lStrSearchName)
                    rfrmReportDetails.ShowDialog()
                    rfrmReportDetails.Dispose()
                    rfrmReportDetails = Nothing
                ElseIf String.Equals(lStrReportCategory, "ApplyCAP", StringComparison.InvariantCultureIgnoreCase) Then
                    rfrmReportDetails.LoadSearchSummaryforApplyCAP(lStrSearchName)
                    rfrmReportDetails.ShowDialog()
                    rfrmReportDetails.Dispose()
                    rfrmReportDetails = Nothing
                ElseIf String.Equals(lStrReportCategory, "RevokeCAP", StringComparison.InvariantCultureIgnoreCase) Then
                    rfrmReportDetails.LoadSearchSummaryforRevokeCAP(lStrSearchName)
                    rfrmReportDetails.ShowDialog()
                    rfrmReportDetails.Dispose()
                    rfrmReportDetails = Nothing
                Else
                    rfrmReportDetails.LoadSearchSummaryforRevoke(lStrSearchName)
                    rfrmReportDetails.ShowDialog()
                    rfrmReportDetails.Dispose()
                    rfrmReportDetails = Nothing
                End If
            Else
                MessageBox.Show("Select any one report from the list of report.",
                                GStr_MsgCap,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "CmdDetails_Click")
        End Try
    End Sub


    ''' <summary>
    ''' When the status updater raises ProcessStart, runs GrantRules on a new PermissionAnalyser
    ''' that has no BRSelectionInfoObject assigned here, apart from the Edit* runs.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As Object, _
                                               ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        Dim lprojectObj As NTFSManagerAnalyser.PermissionAnalyser = New NTFSManagerAnalyser.PermissionAnalyser()
        lprojectObj.GrantRules()


    End Sub


    ''' <summary>
    ''' Public method that passes a status message to objStatusUpdater.
    ''' </summary>
    Public Sub showprocessMessage(ByVal ProcessMessage As String)
        objStatusUpdater.OnProcessStatusUpdate(ProcessMessage)

    End Sub


    ''' <summary>
    ''' Shows the applied Grant details in a modal SearchSummaryForm with its lus control made
    ''' visible, then disposes the form. EditGrantReport passes the report title as SearchName and
    ''' the template name as ReportKey.
    ''' </summary>
    Private Sub LoadAppliedGrantpermissionsDetail(ByVal SearchName As String, ByVal SharedFolderList As List(Of String), ByVal SelectedAccounts As List(Of String), ByVal ApplyPermissions As List(Of String), ByVal SelectedAceTypes As String, ByVal SelectedApplyonto As String, ByVal ReportKey As String)
        Try
            Dim DlgReportDetail As New SearchSummaryForm
            DlgReportDetail.LoadAppliedpermissionDetailsforGrant(SearchName, SharedFolderList, SelectedAccounts, ApplyPermissions, SelectedAceTypes, SelectedApplyonto, ReportKey)
            DlgReportDetail.lus.Visible = True
            DlgReportDetail.ShowDialog()
            DlgReportDetail.Dispose()
            DlgReportDetail = Nothing
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "LoadAppliedGrantpermissionsDetail")

        End Try
    End Sub
    ''' <summary>
    ''' Copy Account version of the Grant detail loader; it forwards the replace-account list,
    ''' options, replace-existing flag and ACE type list to the summary form.
    ''' </summary>
    Private Sub LoadAppliedCopyAccountpermissionsDetail(ByVal SearchName As String, ByVal SharedFolderList As List(Of String), ByVal SelectedReplaceAccounts As List(Of String), ByVal SelectedAccounts As List(Of String), ByVal ApplyPermissions As List(Of String), ByVal SelectedAceTypes As String, ByVal SelectedApplyonto As String, ByVal ReportKey As String, ByVal SelectedOptions As List(Of String), ByVal IsReplaceexistingentry As Boolean, ByVal SelectedAceTypeList As List(Of String))
        Dim DlgReportDetail As New SearchSummaryForm
        Try
            DlgReportDetail.LoadAppliedpermissionDetailforCopyAccount(SearchName, SharedFolderList, SelectedReplaceAccounts, SelectedAccounts, ApplyPermissions, SelectedAceTypes, SelectedApplyonto, ReportKey, SelectedOptions, IsReplaceexistingentry, SelectedAceTypeList)
            DlgReportDetail.lus.Visible = True
            DlgReportDetail.ShowDialog()
            DlgReportDetail.Dispose()
            DlgReportDetail = Nothing
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "CmdDetails_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Revoke version; it forwards the ACE type list and string, the orphaned SIDs and the
    ''' replace-entries map, whose keys and values are lists of strings.
    ''' </summary>
    Private Sub LoadAppliedRevokepermissionDetail(ByVal SearchName As String, ByVal SharedFolderList As List(Of String), ByVal SelectedAccounts As List(Of String), ByVal ApplyPermissions As List(Of String), ByVal SelectedAceTypeList As List(Of String), ByVal SelectedApplyonto As String, ByVal ReportKey As String, ByVal OrphanedSID As List(Of String), ByVal SelectedAceTypes As String, ByVal ReplacePermissionsEntries As Dictionary(Of List(Of String), List(Of String)))
        Dim DlgReportDetail As New SearchSummaryForm
        Try
            DlgReportDetail.loadAppliedpermissionDetailforRevoke(SearchName, SharedFolderList, SelectedAccounts, ApplyPermissions, SelectedAceTypeList, SelectedApplyonto, ReportKey, OrphanedSID, SelectedAceTypes, ReplacePermissionsEntries)
            DlgReportDetail.lus.Visible = True
            DlgReportDetail.ShowDialog()
            DlgReportDetail.Dispose()
            DlgReportDetail = Nothing
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "CmdDetails_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as EditReplaceReport with the RevokeCAP wizard and "RevokeCAPRules", but without
    ''' PrepareReportInputParams. The history row is added before the detail call, the reverse of
    ''' the Grant, Revoke and Copy paths.
    ''' </summary>
    Private Sub EditRevokeCAP()
        Dim lstrSearchName As String = String.Empty

        Dim DlgRevokeCAPWizard As frmRevokeCAP

        Dim ManagerSelectionInfoObject As New PermissionManagerinfo
        Dim lDlgResult As DialogResult
        Dim lprojectObj As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Try
            lstrSearchName = lstSavedReports.SelectedItems(0).Text

            DlgRevokeCAPWizard = New frmRevokeCAP
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = ReportHelpers.REPORT_ID

            DlgRevokeCAPWizard.ManagerSelectionInfoObject = ManagerSelectionInfoObject
            DlgRevokeCAPWizard.IsSearchLoaded = True
            DlgRevokeCAPWizard.SearchReportName = lstrSearchName
            lDlgResult = DlgRevokeCAPWizard.ShowDialog()

            If lDlgResult <> Windows.Forms.DialogResult.Cancel AndAlso Not ManagerSelectionInfoObject.IsDialogCancelled Then

                Dim result As DialogResult = MessageBox.Show("Search '" & lstrSearchName & "' updated successfully. Do you want to run this Changes now?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = Windows.Forms.DialogResult.Yes Then
                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    ' MObjReportInfo only gets its flags and name on this path; its other values
                    ' are not refreshed here.
                    lstrSearchName = lstSavedReports.SelectedItems(0).Text

                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = lstrSearchName

                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lprojectObj.BRSelectionInfoObject = ManagerSelectionInfoObject
                    GetSharedfolderlists(ManagerSelectionInfoObject.SharedFolderList)
                    lprojectObj.Collect("RevokeCAPRules")

                    ' Logs the policy name with the revoke choices and whether sub-directories and
                    ' sub-files were included.
                    mGlob.RevokeCAPlognew("<Revoke Central Access Policy>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.PolicyName, ManagerSelectionInfoObject.RevokeCAP, ManagerSelectionInfoObject.RevokeSpecifiedCAP, ManagerSelectionInfoObject.ApplySubDirs, ManagerSelectionInfoObject.ApplySubFiles, ManagerSelectionInfoObject.SearchReportName)
                    mGlob.TaskStatusReport(ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)

                    ' Both the history row and the details come from ReportHelpers here, and the
                    ' history call comes first.
                    ReportHelpers.AddRevokeCAPReport("<Revoke Central Access Policy>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.PolicyName, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    ReportHelpers.LoadAppliedRevokeCAPDetail("<Revoke Central Access Policy Report>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.PolicyName, ManagerSelectionInfoObject.RevokeCAP, ManagerSelectionInfoObject.RevokeSpecifiedCAP, ManagerSelectionInfoObject.ApplySubDirs, ManagerSelectionInfoObject.ApplySubFiles, ManagerSelectionInfoObject.SearchReportName)

                    lprojectObj = Nothing
                End If
                ManagerSelectionInfoObject = Nothing
                DlgRevokeCAPWizard.Close()
                DlgRevokeCAPWizard = Nothing
            Else
                Exit Sub
            End If
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "EditRevokeCAP")

        End Try
    End Sub


    ''' <summary>
    ''' Same steps as EditRevokeCAP, with the ApplyCAP wizard and the "ApplyCAP" rule name; the log,
    ''' history and detail calls get the policy name and options.
    ''' </summary>
    Private Sub EditApplyCAP()
        Dim lstrSearchName As String = String.Empty

        Dim DlgApplyCAPWizard As frmApplyCAP

        Dim ManagerSelectionInfoObject As New PermissionManagerinfo
        Dim lDlgResult As DialogResult
        Dim lprojectObj As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Try
            lstrSearchName = lstSavedReports.SelectedItems(0).Text

            DlgApplyCAPWizard = New frmApplyCAP
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = ReportHelpers.REPORT_ID

            DlgApplyCAPWizard.ManagerSelectionInfoObject = ManagerSelectionInfoObject
            DlgApplyCAPWizard.IsSearchLoaded = True
            DlgApplyCAPWizard.SearchReportName = lstrSearchName
            lDlgResult = DlgApplyCAPWizard.ShowDialog()

            If lDlgResult <> Windows.Forms.DialogResult.Cancel AndAlso Not ManagerSelectionInfoObject.IsDialogCancelled Then

                Dim result As DialogResult = MessageBox.Show("Search '" & lstrSearchName & "' updated successfully. Do you want to run this Changes now?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = Windows.Forms.DialogResult.Yes Then
                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lstrSearchName = lstSavedReports.SelectedItems(0).Text

                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = lstrSearchName

                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lprojectObj.BRSelectionInfoObject = ManagerSelectionInfoObject

                    GetSharedfolderlists(ManagerSelectionInfoObject.SharedFolderList)
                    ' The rule name is "ApplyCAP", the same text as the category, not a name
                    ' ending in "Rules".
                    lprojectObj.Collect("ApplyCAP")

                    mGlob.ApplyCAPlognew("<Apply Central Access Policy>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.PolicyName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.SearchReportName)
                    mGlob.TaskStatusReport(ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    ReportHelpers.AddApplyCAPReport("<Apply Central Access Policy>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.PolicyName, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    ReportHelpers.LoadAppliedApplyCAPDetail("<Apply Central Access Policy Report>", ManagerSelectionInfoObject.SharedFolderList, ManagerSelectionInfoObject.PolicyName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.SearchReportName)
                    lprojectObj = Nothing
                End If
                ManagerSelectionInfoObject = Nothing
                DlgApplyCAPWizard.Close()
                DlgApplyCAPWizard = Nothing
            Else
                Exit Sub
            End If
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "EditApplyCAP")

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as EditRevokeCAP, with the Copy wizard and "Copyrules", and also without
    ''' PrepareReportInputParams. The log, detail and history calls use the source and target folder
    ''' lists and the CopyPermission list view, while the domain check runs over SharedFolderList.
    ''' </summary>
    Private Sub EditCopyReport()
        Dim lstrSearchName As String = String.Empty

        Dim DlgCopyPermissionWizard As FrmCopyPermissionsWizard

        Dim ManagerSelectionInfoObject As New PermissionManagerinfo
        Dim lDlgResult As DialogResult
        Dim lprojectObj As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Try
            lstrSearchName = lstSavedReports.SelectedItems(0).Text
            DlgCopyPermissionWizard = New FrmCopyPermissionsWizard()
            MObjReportInfo.IsSearchReport = True
            MObjReportInfo.ReportKey = ReportHelpers.REPORT_ID

            DlgCopyPermissionWizard.ManagerSelectionInfoObject = ManagerSelectionInfoObject
            DlgCopyPermissionWizard.IsSearchLoaded = True
            DlgCopyPermissionWizard.SearchReportName = lstrSearchName
            lDlgResult = DlgCopyPermissionWizard.ShowDialog()

            If lDlgResult <> Windows.Forms.DialogResult.Cancel AndAlso Not ManagerSelectionInfoObject.IsDialogCancelled Then

                Dim result As DialogResult = MessageBox.Show("Search '" & lstrSearchName & "' updated successfully. Do you want to run this Changes now?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = Windows.Forms.DialogResult.Yes Then
                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lstrSearchName = lstSavedReports.SelectedItems(0).Text

                    MObjReportInfo.ReportCategory = "Permission Manager"
                    MObjReportInfo.IspermissionReport = True
                    MObjReportInfo.IsSearchReport = True
                    MObjReportInfo.SearchReportName = lstrSearchName

                    lprojectObj = New NTFSManagerAnalyser.PermissionAnalyser
                    lprojectObj.BRSelectionInfoObject = ManagerSelectionInfoObject

                    GetSharedfolderlists(ManagerSelectionInfoObject.SharedFolderList)
                    ' "Copyrules" starts the copy run on the wizard's object.
                    lprojectObj.Collect("Copyrules")
                    ' Logs the source and target lists, not SharedFolderList.
                    mGlob.Copypermissionlognew("<Copy permissions>", ManagerSelectionInfoObject.SourceFolderList, ManagerSelectionInfoObject.TargetFolderList, ManagerSelectionInfoObject.CopyPermission, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions)
                    mGlob.TaskStatusReport(ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    LoadAppliedCopytpermissionsDetail("<Copy permissions Report>", ManagerSelectionInfoObject.SourceFolderList, ManagerSelectionInfoObject.TargetFolderList, ManagerSelectionInfoObject.CopyPermission, ManagerSelectionInfoObject.SearchReportName)
                    ' The task name passed here starts with "<Copy Permissions>", the same prefix
                    ' CheckCopy counts in tblViewReport.
                    ReportHelpers.AddCopyPermisssionReport("<Copy Permissions>", ManagerSelectionInfoObject.SourceFolderList, ManagerSelectionInfoObject.TargetFolderList, ManagerSelectionInfoObject.CopyPermission, ManagerSelectionInfoObject.SearchReportName, ManagerSelectionInfoObject.SelectedOptions, ManagerSelectionInfoObject.IsErrorFreeStatus, ManagerSelectionInfoObject.ErrorDescription)
                    lprojectObj = Nothing
                End If
                ManagerSelectionInfoObject = Nothing
                DlgCopyPermissionWizard.Close()
                DlgCopyPermissionWizard = Nothing
            Else
                Exit Sub
            End If
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "EditCopyReport")

        End Try
    End Sub


    ''' <summary>
    ''' Shows the applied Copy details modally; the third argument is the wizard's CopyPermission
    ''' list view, passed straight to the summary form.
    ''' </summary>
    Private Sub LoadAppliedCopytpermissionsDetail(ByVal SearchName As String, ByVal SharedFolderList As List(Of String), ByVal TargetFolderlist As List(Of String), ByVal ListviewObject As ListView, ByVal ReportKey As String)

        Dim DlgReportDetail As New SearchSummaryForm
        Try

            DlgReportDetail.LoadAppliedpermissionDetailsforCopy(SearchName, SharedFolderList, TargetFolderlist, ListviewObject, ReportKey)
            DlgReportDetail.lus.Visible = True
            DlgReportDetail.ShowDialog()
            DlgReportDetail.Dispose()
            DlgReportDetail = Nothing


        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "LoadAppliedCopytpermissionsDetail")

        End Try
    End Sub

    ''' <summary>
    ''' Same deletion steps as RemoveReplaceSearch, over the thirteen Copy tables. These cover the
    ''' source and target folder lists, the owner, the share and account indexes and the checked
    ''' accounts.
    ''' </summary>
    Public Function RemoveCopySearch(SearchName As String, Optional ParentWindow As IWin32Window = Nothing) As Boolean
        Dim rboolRemoveSearch As Boolean = False

        Try
            Dim arrTableNames() As String = New String() {"tblCopySourceFoldersList",
                                                          "tblCopyTargetFoldersList",
                                                          "tblCopyAccountsList",
                                                          "tblCopyReportHostInputSettings",
                                                         "tblCopyHostsListForObjectEnum",
                                                         "tblCopySelectedAccounts",
                                                         "tblCopySelectedApplyRules",
                                                         "tblCopyOwner",
                                                         "tblCopyAccountEnumerationInfo",
                                                         "tblCopySearchReports",
                                                         "tblCopyShareIndex",
                                                         "tblCopyAccountIndex",
                                                         "tblCopyCheckedAccounts"}
            For Each pTable As String In arrTableNames
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.DeleteTableRows(pTable,
                           mGlob.CurrentPath("PermissionManager" & ".dat", True),
                           "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                Else
                    ReportHelpers.ZapSQLTable("PermissionManager" & pTable,
                                   mGlob.NTFS_AUDITOR & "-" & My.Computer.Name,
                                   "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SearchName))
                End If
            Next

            ' Reloads only after all tables are cleared, and IsSearchLoaded is reset once the list
            ' is current.
            ReloadReports()
            IsSearchLoaded = False

            rboolRemoveSearch = True
        Catch ex As Exception
            ' Catch all kinds of exceptions here and log errors.
            mGlob.WriteToLog(Err.Number, _
                             Err.Description, _
                             MODULE_NAME, _
                             "RemoveSearch")
        End Try
        Return rboolRemoveSearch
    End Function


End Class
End Namespace
