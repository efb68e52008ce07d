' Partial form code for the replace-permissions wizard that fills its account and folder lists
' from a checked tree, from enumerated domain or profile principals, and from a saved report. Tree
' walks pick up checked nodes whose Tag carries a marker prefix and pass them through
' AddCollectedUserToGrid and AddEntryRowToGrid into AccountsGrid. When the caller is not on the
' grid's thread, ShareRowWriter carries each row onto that thread. Principal enumeration checks
' the Enumerator tables for the active backend (Access or SQL Server) before building account
' filters, and LoadExistingSearch clears the lists and then restores everything saved under a
' report name. Failures are logged through WriteToLog with Err.Number and Err.Description and are
' not rethrown, except in AddEntryRowToGrid, which drops them, and in CopyRowToListView,
' DefaultSelectMethod and LoadReplaceOptions, which have no handler.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSManagerAnalyser
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The walk handles PresentNode first, then tests each child in the loop, then walks that child
    ''' as PresentNode of its own call, so each child is examined twice. AddCollectedUserToGrid adds
    ''' a row only when ReportHelpers.ListItemPresentBR returns False for the name. blnIsCancelled
    ''' only suppresses adding, because the walk still covers the whole subtree, and blnCollect is
    ''' only passed down.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim ServerName As String = String.Empty
        Dim ObjShare As String = String.Empty
        Dim bCollect As Boolean = False
        Dim ldNodeCount As Integer = 0
        Dim sTempStr As String
        Dim strProfileName As String
        Dim dctUserAccounts As New Dictionary(Of String, List(Of String))

        Try
            ' A node counts only when its ImageKey is "checked1" and its Tag is neither "server"
            ' nor "scanserver", so server nodes are walked but never added themselves.
            If ((Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1") And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                ServerName = PresentNode.Tag
            End If
            If (PresentNode.ImageKey = "checked1") And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                ObjShare = PresentNode.Tag
            End If
            ' The marker prefix is removed wherever it occurs and the rest is trimmed, giving the
            ' location written to the row's second column.
            sTempStr = ObjShare.Replace("*$^&@", "").Trim
            ' A marked node becomes an account row with its text as the account, the stripped tag
            ' as the location and its grandparent's text as the row Tag. A marked node with no
            ' grandparent raises an error, which is logged and ends this call, including its child
            ' walk.
            If ((Not blnIsCancelled) AndAlso Not String.IsNullOrEmpty(ObjShare) AndAlso ObjShare.StartsWith("*$^&@")) Then
                Call AddCollectedUserToGrid(PermissionsGrid, PresentNode.Text, sTempStr, PresentNode.Parent.Parent.Text)
            ElseIf (Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(ObjShare) AndAlso PresentNode.Tag = "UserList") Then
                ReportHelpers.GetSavedUserAccounts(PresentNode.Text, dctUserAccounts)
                AddAccountsFromProfile(AccountsGrid, dctUserAccounts)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each TN As TreeNode In PresentNode.Nodes
                    If Not TN Is Nothing Then
                        ServerName = String.Empty
                        ServerName = TN.Tag
                        ObjShare = String.Empty
                        ' Children get only the marker check here; a child tagged "UserList" is
                        ' handled when the recursion reaches it as PresentNode.
                        If (TN.ImageKey = "checked1") And (Not (TN.Tag = "server" Or TN.Tag = "scanserver")) Then
                            ObjShare = TN.Tag
                            sTempStr = ObjShare.Replace("*$^&@", "").Trim
                            If ((Not blnIsCancelled) AndAlso Not String.IsNullOrEmpty(ObjShare) AndAlso ObjShare.StartsWith("*$^&@")) Then
                                Call AddCollectedUserToGrid(PermissionsGrid, TN.Text, sTempStr, TN.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' Every child is walked, checked or not, so marked nodes under unchecked
                    ' parents are still found.
                    SearchSharesSubNodesUsers(TN, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one account row to AccountsGrid unless ReportHelpers.ListItemPresentBR reports
    ''' AccountName as present. ObjectName fills the location column and SharedParent becomes the
    ''' row Tag.
    ''' </summary>
    Private Sub AddCollectedUserToGrid(ByRef ListView As DataGridView, ByRef AccountName As String, ByRef ObjectName As String, ByVal SharedParent As String)
        Dim bExists As Boolean

        Try
            bExists = ReportHelpers.ListItemPresentBR(AccountsGrid, AccountName)

            If bExists = False Then
                AddEntryRowToGrid(AccountsGrid, AccountName, ObjectName, SharedParent)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Adds ObjectName once, keyed by its lower-case form, so "D:\Data" and "d:\data" share one
    ''' entry. It then fills two sub-items from a SharedFolderInfo built for that name, the
    ''' include-subfolders flag and the subfolder level, and checks the item. If the key already
    ''' exists, the item is left untouched.
    ''' </summary>
    Private Sub AddSharedFolderToListView2(ByRef ListView As ListView, ByRef ObjectName As String, ByVal objLeadingImage As String)
        Dim IncludeSubFolders As Boolean
        Dim SubfolderLevel As Int16

        Try
            If Not ListView Is Nothing Then
                Err.Clear()
                Dim ItmX As ListViewItem
                ' Looking up by key returns Nothing when no item has that key, which is the case
                ' that adds a new item.
                ItmX = ListView.Items.Item(LCase$(ObjectName))
                If ItmX Is Nothing Then
                    ItmX = ListView.Items.Add(LCase$(ObjectName), ObjectName, objLeadingImage)
                    Err.Clear()
                    Dim objFolderInfo As New SharedFolderInfo()

                    objFolderInfo.SharedFolderName = ObjectName

                    IncludeSubFolders = objFolderInfo.IncludeSubFolders
                    SubfolderLevel = objFolderInfo.SubFolderLevel

                    objFolderInfo = Nothing
                    ' A new item's SubItems holds only the item's own text at index 0, so Count is
                    ' 1 and the Insert branch runs. Sub-item 1 then holds the flag as text, such
                    ' as "True".
                    If ItmX.SubItems.Count > 1 Then
                        ItmX.SubItems.Item(0).Text = IncludeSubFolders
                    Else
                        ItmX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(IncludeSubFolders)))
                    End If

                    ' Level 0 is shown as "All", and any other level shows its number, so 3
                    ' becomes "3".
                    If SubfolderLevel = 0 Then
                        If ItmX.SubItems.Count > 2 Then
                            ItmX.SubItems.Item(1).Text = "All"
                        Else
                            ItmX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr("All")))
                        End If
                    Else
                        If ItmX.SubItems.Count > 2 Then
                            ItmX.SubItems.Item(1).Text = SubfolderLevel
                        Else
                            ItmX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(SubfolderLevel)))
                        End If
                    End If

                    ItmX.Checked = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Adds ObjectName to AccountsGrid as both account and location, with an empty row Tag, when
    ''' ListItemPresentBR reports it absent, then selects the new last row.
    ''' </summary>
    Private Sub AddSharedFolderToGrid(ByRef ListView As ListView, ByRef ObjectName As String, ByVal objLeadingImage As String)
        Try
            Dim bExists As Boolean

            bExists = ReportHelpers.ListItemPresentBR(AccountsGrid, ObjectName)

            If bExists = False Then
                AddEntryRowToGrid(AccountsGrid, ObjectName, ObjectName, "")

                ' AddEntryRowToGrid clears the selection as its last step, so this selection must
                ' come after it. The new row is the last one even on the cross-thread path,
                ' because Invoke waits for AddShareRow to finish.
                AccountsGrid.Rows(AccountsGrid.Rows.Count - 1).Selected = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Copies a grid row into the ListView, using cell 0 as key and text and cell 1 as the first
    ''' sub-item. There is no handler, so a Nothing cell value raises an error to the caller.
    ''' </summary>
    Private Sub CopyRowToListView(ByRef ListView As ListView, ByRef GridRow As DataGridViewRow)
        Dim objNewItem As ListViewItem

        objNewItem = ListView.Items.Add(GridRow.Cells(0).Value.ToString, GridRow.Cells(0).Value.ToString, "")
        ' A new item has one sub-item, so the Insert branch is the one taken.
        If objNewItem.SubItems.Count > 1 Then
            objNewItem.SubItems.Item(0).Text = GridRow.Cells(1).Value.ToString
        Else
            objNewItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, GridRow.Cells(1).Value.ToString))
        End If

    End Sub

    ''' <summary>
    ''' Adds one row holding the account, the location, a blue underlined "Remove" text and the Tag,
    ''' then clears the grid's selection. A call from another thread is marshalled onto the grid's
    ''' thread through ShareRowWriter.AddShareRow, which writes the same cells, so both paths must
    ''' be kept in step. Exceptions are caught and dropped without logging.
    ''' </summary>
    Private Sub AddEntryRowToGrid(ByRef objGridView As DataGridView, ByVal Str_UserName As String, ByVal Str_ObjectName As String, ByVal ShareParent As String)
        Dim objNewRow As New ShareRowWriter
        objNewRow.Name = Str_UserName
        objNewRow.Location = Str_ObjectName
        objNewRow.RowTag = ShareParent
        Try
            ' InvokeRequired is True when the caller is not on the thread that created the grid.
            ' Invoke blocks until AddShareRow has run there, so the row exists when this method
            ' returns.
            If objGridView.InvokeRequired Then
                objNewRow.Grid = objGridView
                objGridView.Invoke(New MethodInvoker(AddressOf objNewRow.AddShareRow))
            Else
                ' Rows.Add returns the new row's index, which every cell write below uses; the
                ' grid needs at least three columns.
                objNewRow.RowIndex = objGridView.Rows.Add
                objGridView.Rows(objNewRow.RowIndex).Cells(0).Value = objNewRow.Name
                objGridView.Rows(objNewRow.RowIndex).Cells(1).Value = objNewRow.Location
                objGridView.Rows(objNewRow.RowIndex).Cells(2).Value = "Remove"
                objGridView.Rows(objNewRow.RowIndex).Cells(2).Style.ForeColor = Drawing.Color.Blue
                objGridView.Rows(objNewRow.RowIndex).Cells(2).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)
                objGridView.Rows(objNewRow.RowIndex).Tag = objNewRow.RowTag
                objGridView.ClearSelection()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub PlaceholderStep()

    End Sub

    ''' <summary>
    ''' Runs a user-and-group enumeration for strDatabaseName through an Enumerator wired to the
    ''' shared data handler, the connection manager and this form's window handle. The Enumerator
    ''' tables are checked for the active backend before collection, and no table check runs when
    ''' neither Access nor SQL Server is the backend.
    ''' </summary>
    Private Sub CollectUsersAndGroupsForDomain(ByVal strUserName As String, ByVal strDatabaseName As String)
        Dim Collector As NTFSChangeAuditorAnalyser.Enumerator
        Dim strUName As String
        Dim strPWD As String
        Try

            StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
            StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

            Collector = New NTFSChangeAuditorAnalyser.Enumerator

            Collector.GObj_DataHandler = StartupModule.GObj_DataHandler
            Collector.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR
            ' IntPtr.ToInt32 raises OverflowException for a handle beyond Int32 range in a 64-bit
            ' process; the error is caught and logged here.
            Collector.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            strUName = String.Empty
            strPWD = String.Empty

            ' strUName and strPWD start empty and are handed to GetUserNamePasswordForDomain for
            ' strDatabaseName before going to CollectUsersAndGroups, whose last argument is False.
            ADConnectionManager.GetUserNamePasswordForDomain(strDatabaseName, strUName, strPWD)
            With Collector
                .CollectUsersAndGroups(strUserName, strDatabaseName, strUName, strPWD, False)
            End With
            Collector = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "CollectAllUserAndGroupAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the handler's resource to "Power Search", attaches the handler to a new Enumerator,
    ''' keeps the part of the name after the first backslash and checks the Enumerator tables for
    ''' the active backend. Finally drops the references whether or not an error was logged.
    ''' </summary>
    Private Sub CollectPrincipalAccounts(ByVal strDatabaseName As String)
        Dim Collector As NTFSChangeAuditorAnalyser.Enumerator
        Dim strUName As String
        Dim strPWD As String
        Dim ldTemp As Int16
        Dim DBNames As String() = Nothing

        ldTemp = 0
        Try

            StartupModule.GObj_DataHandler.GStr_Resource = "Power Search"
            StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

            Collector = New NTFSChangeAuditorAnalyser.Enumerator

            Collector.GObj_DataHandler = StartupModule.GObj_DataHandler

            ldTemp = 0
            ' ReDim with upper bound ldTemp + 1 gives a two-slot array with indices 0 and 1.
            ReDim DBNames(ldTemp + 1)

            Dim StrS As String = strDatabaseName
            ' InStr returns a 1-based position or 0, and any non-zero result counts as True. For
            ' "DOMAIN\host" the position is 7, and Mid from 8 yields "host". A name without a
            ' backslash is kept whole.
            If InStr(StrS, "\") Then
                StrS = Mid(StrS, InStr(StrS, "\") + 1)
            End If
            DBNames(ldTemp) = StrS


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "CollectAllPrincipalAccounts")
        Finally
            Collector = Nothing
            DBNames = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the dictionary keys: key 0 holds a domain or host name, key 1 holds a profile
    ''' name, and other keys are ignored. Key 0 prepares the Enumerator tables and builds an
    ''' account-type filter into AccountListView. Key 1 resolves the profile's computers, collects
    ''' their hosts and, when any come back, their user and group reports, then builds an
    ''' object-type filter. IsUser, IsLocalGroup and isGlobalGroup pass through to both filter
    ''' builders.
    ''' </summary>
    Public Sub EnumerateSecurityPrincipals(ByVal strDCQuery As String, ByVal dctSelectedItems As Dictionary(Of Int32, String), ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal isGlobalGroup As Boolean)
        Dim szSelectedItem As String = String.Empty
        Dim szSelectedProfile As String
        Dim Index As Integer
        Dim lstProfiles As New List(Of String)
        Dim lstTargetComputers As List(Of String)
        Dim strReportDCs As List(Of String)

        Try

            For Each Item In dctSelectedItems.Keys
                Index = CInt(Item)

                If Index = 0 Then
                    dctSelectedItems.TryGetValue(CInt(Item), szSelectedItem)
                    ' Only the text after the first backslash is kept, so "DOMAIN\host" becomes
                    ' "host".
                    If InStr(szSelectedItem, "\") Then
                        szSelectedItem = Mid(szSelectedItem, InStr(szSelectedItem, "\") + 1)
                    End If
                    If Not String.IsNullOrEmpty(szSelectedItem) Then
                        CollectPrincipalAccounts(szSelectedItem)
                        lstTargetComputers = New List(Of String)
                        ' IIf is an ordinary function, so both DbName and SingleSQLDbName are
                        ' called on every use, and only the value matching the backend is passed.
                        Call BuildAccountTypeFilter(strDCQuery, AccountListView, szSelectedItem, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)
                    End If
                ElseIf Index = 1 Then
                    szSelectedProfile = String.Empty
                    dctSelectedItems.TryGetValue(CInt(Item), szSelectedProfile)
                    ' The prompt entry "--Select a Profile--" means no profile was chosen, so
                    ' nothing is collected for it.
                    If szSelectedProfile <> "--Select a Profile--" Then
                        ' lstProfiles is given to GetComputerListView for the profile's computers,
                        ' and the key 1 filter below reads the same list.
                        ReportHelpers.GetComputerListView(szSelectedProfile, lstProfiles)
                        strReportDCs = New List(Of String)
                        Call CollectHostsWithoutStatus(lstProfiles, "Reports-Enumeration-UserGroups", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), strReportDCs, StartupModule.GObj_DataHandler.GetTableResName("Enumerator"))
                        ' The hosts collected into strReportDCs gate the report step, so an empty
                        ' list skips it.
                        If strReportDCs.Count > 0 Then
                            Call CollectUserGroupReports(strReportDCs)
                        End If
                    End If
                End If
                ' This second dispatch runs whatever the branch above did. For key 0 the
                ' account-type filter is built again, even when the name is empty. For key 1 the
                ' object-type filter runs even for the prompt entry, using whatever lstProfiles
                ' holds.
                If Index = 0 Then
                    Call BuildAccountTypeFilter(strDCQuery, AccountListView, szSelectedItem, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)
                ElseIf Index = 1 Then
                    Call BuildObjectTypeFilter(AccountListView, lstProfiles, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "EnumerateSecurityPrincipals")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the replace-level settings saved under strReportName and applies the first flag that
    ''' is set, in the order tested here, to a new frmReplaceFolderOptionLevels. The up-to, only-on
    ''' and after choices each take intReplaceLevel and the form-level ReplaceSuffix text, while
    ''' leaf nodes take no level. With no flag set, the dialog keeps its defaults.
    ''' </summary>
    Private Sub DefaultSelectMethod(ByVal strReportName As String)
        Dim blnSameDC As Boolean = False
        Dim blnSameProfile As Boolean = False
        Dim blnSameServer As Boolean = False
        Dim blnSameUserGroup As Boolean = False
        Dim intReplaceLevel As Integer
        Dim SelectFrm As frmReplaceFolderOptionLevels = Nothing

        SelectFrm = New frmReplaceFolderOptionLevels()
        Call ReportHelpers.GetSelectedReplaceLevels(strReportName, blnSameDC, blnSameProfile, blnSameServer, blnSameUserGroup, intReplaceLevel, ReplaceSuffix)
        If blnSameDC Then
            SelectFrm.rdoReplaceUpto.Checked = True
            SelectFrm.UDApplyUpto.Value = intReplaceLevel
            SelectFrm.UptoLevelSuffixLabel.Text = ReplaceSuffix
        ElseIf blnSameProfile Then
            SelectFrm.rdoReplaceonlyon.Checked = True
            SelectFrm.UDApplyOnlyon.Value = intReplaceLevel
            SelectFrm.OnLevelSuffixLabel.Text = ReplaceSuffix
        ElseIf blnSameServer Then
            SelectFrm.rdoReplaceafter.Checked = True
            SelectFrm.UDApplyafter.Value = intReplaceLevel
            SelectFrm.AfterLevelSuffixLabel.Text = ReplaceSuffix
        ElseIf blnSameUserGroup Then
            SelectFrm.rdoReplaceLeafnodes.Checked = True
        End If
    End Sub


    ''' <summary>
    ''' Maps two saved flags onto the replace radio buttons: the Everyone flag checks
    ''' ReplaceSelectedRadioButton and the Authenticated flag checks ReplaceAllRadioButton. They are
    ''' applied in that order, so with both set ReplaceAllRadioButton is set last, and with neither
    ''' set both keep their state.
    ''' </summary>
    Private Sub LoadReplaceOptions(ByVal strReportName As String)
        Dim blnGetEveryoneUser As Boolean = False
        Dim blnGetAuthenticatedUser As Boolean = False

        Call ReportHelpers.GetSelectedReplaceOptions(strReportName, blnGetEveryoneUser, blnGetAuthenticatedUser)
        If blnGetEveryoneUser Then
            ReplaceSelectedRadioButton.Checked = True
        End If
        If blnGetAuthenticatedUser Then
            ReplaceAllRadioButton.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Restores the wizard from the report saved as strReportName. Report details and replace
    ''' options come first, then AccountListView and AccountsGrid are cleared and refilled.
    ''' PermissionsGrid is cleared before hosts and folders load, and UpdateButtonStates runs before
    ''' the ACE type, permission, apply-onto and report info initializers. A failure is logged and
    ''' leaves the form partly loaded.
    ''' </summary>
    Public Sub LoadExistingSearch(ByVal strReportName As String)
        Dim strDatabaseName As String = String.Empty
        Dim dctUserAccounts As New Dictionary(Of String, List(Of String))
        Dim lstSelectedUsers As New List(Of String)
        Dim lstSelectedGroups As New List(Of String)
        Dim lstSelectedProfiles As New List(Of String)
        Dim lstSelectedComputers As New List(Of String)
        Dim blnSelectAllUsers As Boolean
        Dim blnSameCriteria As Boolean
        Dim blnIncludeSubFolder As Boolean
        Dim blnWhatIfMode As Boolean
        Dim blnAffectFileSharing As Boolean
        Dim blnMainSearch As Boolean = False
        Dim blnSkipSearch As Boolean = False
        Dim ReportDesc As String = String.Empty
        Dim IsAuditingENabled As String = String.Empty
        Dim FileFolderReplacement As String = String.Empty
        Dim IsIncludeEveryOneAccount As Boolean = False
        Dim IsIncludeAuthenticatedAccount As Boolean = False

        Try

            ' Also fills IsUser, IsLocalGroup and IsGlobalGroup, which are form-level members
            ' rather than locals, for later filter building.
            Call ReportHelpers.GetReportDetailsforReplace(strReportName, blnSelectAllUsers, IsAuditingENabled, ReportDesc, FileFolderReplacement, IsUser, IsLocalGroup, IsGlobalGroup)
            ' Text is set only when the combo has entries, so an empty combo is left unchanged.
            If ModeComboBox.Items.Count > 0 Then
                ModeComboBox.Text = IsAuditingENabled
            End If
            If SourceComboBox.Items.Count > 0 Then
                SourceComboBox.Text = ReportDesc
            End If
            Call LoadReplaceOptions(strReportName)
            Call ReportHelpers.GetSelectedReplaceOptions(strReportName, IsIncludeEveryOneAccount, IsIncludeAuthenticatedAccount)
            AccountListView.Items.Clear()
            AccountsGrid.Rows.Clear()
            ' When the report selects all users, no user or group list is read, and both lists
            ' stay empty after the clears above.
            If Not blnSelectAllUsers Then
                lstSelectedUsers = ReportHelpers.GetSelectedUserAccountsForReplace(strReportName)
                For Each strUserName As String In lstSelectedUsers
                    ' Users are keyed by lower case, and SearchTextBox ends up holding the last
                    ' user name in the list.
                    AccountListView.Items.Add(LCase$(strUserName), strUserName, "")
                    SearchTextBox.Text = strUserName
                Next
            End If

            If Not blnSelectAllUsers Then
                lstSelectedGroups = ReportHelpers.GetSelectedAccountsForReplace(strReportName)
                For Each strSelectedGroup As String In lstSelectedGroups
                    ' Each group row gets three cell values: the lower-cased name, the name as
                    ' saved and an empty third cell.
                    AccountsGrid.Rows.Add(LCase$(strSelectedGroup), strSelectedGroup, "")
                Next
                SelectedUserEnumMode.Clear()
            End If
            PermissionsGrid.Rows.Clear()
            Call LoadComputerHostsForTask(strReportName)

            ' Folders load only while _isReplaceMode is False, and the flag is then set, so later
            ' calls skip this block while it stays True. Hosts are still reloaded on every call.
            If Not _isReplaceMode Then
                Call LoadSharedFoldersForTask(PermissionsGrid, strReportName, _pathCollection, blnIncludeSubFolder, blnSkipSearch)
                _isReplaceMode = True
                ApplyToAllCheckBox.Checked = blnIncludeSubFolder
                IncludeSubfoldersCheckBox.Checked = blnSkipSearch
            End If

            UpdateButtonStates()
            InitializeSelectedAceType(strReportName)
            InitializePermissionSelection(strReportName)
            InitializeApplyontoSelection(strReportName)
            IntializeReportInfo(strReportName, FileFolderReplacement)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "LoadExistingSearch")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the saved ACE type for the report and checks one of the two radio buttons. A value
    ''' other than "Allow" or "Deny", including an empty one, leaves both unchanged.
    ''' </summary>
    Public Sub InitializeSelectedAceType(ByVal ReportName As String)
        Dim SelectedAce As String = String.Empty

        Try
            Call ReportHelpers.GetSelectedAceListforReplace(ReportName, SelectedAce)
            If SelectedAce = "Allow" Then
                DenyRadioButton.Checked = True
            ElseIf SelectedAce = "Deny" Then
                AllowRadioButton.Checked = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "InitializeSelectedAceType")
        End Try
    End Sub

    ''' <summary>
    ''' Checks nodes whose text equals ItemToSelect ignoring case, so "Full Control" matches "full
    ''' control". A top-level match ends the search at once. A match found inside a subtree ends
    ''' only that recursive call, so this loop goes on through the remaining top-level nodes and can
    ''' check another match.
    ''' </summary>
    Public Sub SelectPermissions(ByRef trvItems As TreeView, ByVal ItemToSelect As String)
        Dim TN As TreeNode

        Try
            For Each TN In trvItems.Nodes
                If String.Equals(TN.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                    TN.Checked = True
                    Exit Sub
                Else
                    SelectSubNodePermissions(TN, ItemToSelect)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SelectPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Searches SubNode's descendants depth first for ItemToSelect, ignoring case, and checks the
    ''' first matching child at each level it reaches. Callers compare SubNode's own text before
    ''' recursing, so SubNode is not checked here.
    ''' </summary>
    Public Sub SelectSubNodePermissions(ByRef SubNode As TreeNode, ByVal ItemToSelect As String)
        Dim TN As TreeNode
        Try
            ' Setting Checked again changes nothing; this block only stops the descent under an
            ' already-checked node whose text matches.
            If SubNode.Checked = True Then
                If String.Equals(SubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                    SubNode.Checked = True
                    Exit Sub
                End If
            End If
            If SubNode.Nodes.Count > 0 Then
                For Each TN In SubNode.Nodes
                    If String.Equals(TN.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase) Then
                        TN.Checked = True
                        Exit Sub
                    Else
                        SelectSubNodePermissions(TN, ItemToSelect)
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SelectSubNodePermissions")
        End Try
    End Sub
    ''' <summary>Carries an account row (account, location, "Remove" link, tag) to the grid's thread, where it is added.</summary>
    Private Class ShareRowWriter
        ''' <summary>
        ''' Set only on the Invoke path, and AddShareRow needs it before running.
        ''' </summary>
        Public Grid As DataGridView
        Public Name As String
        Public Location As String
        Public RowTag As String
        ''' <summary>
        ''' Holds the index Rows.Add returned, written by AddShareRow or by AddEntryRowToGrid's
        ''' direct path.
        ''' </summary>
        Public RowIndex As Integer
        ''' <summary>
        ''' Runs on the grid's thread through Control.Invoke and writes the same cells, style and
        ''' Tag as AddEntryRowToGrid's direct path, so a layout change must be made in both.
        ''' </summary>
        Public Sub AddShareRow()
            RowIndex = Grid.Rows.Add
            Grid.Rows(RowIndex).Cells(0).Value = Name
            Grid.Rows(RowIndex).Cells(1).Value = Location
            Grid.Rows(RowIndex).Cells(2).Value = "Remove"
            Grid.Rows(RowIndex).Cells(2).Style.ForeColor = Drawing.Color.Blue
            Grid.Rows(RowIndex).Cells(2).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)
            Grid.Rows(RowIndex).Tag = RowTag
            Grid.ClearSelection()
        End Sub
    End Class
End Class
End Namespace
