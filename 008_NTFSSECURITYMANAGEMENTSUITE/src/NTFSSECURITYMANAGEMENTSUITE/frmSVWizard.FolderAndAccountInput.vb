' Builds the folder-and-account input step of the Security Vulnerabilities wizard, filling
' FolderGridView with share paths and AccountGridView with account names. OnReportSelected records
' _selectedReport and the step count, and ProcessSpecicUserShareInput then relies on that
' ReportKey to list hosts, check enumeration status and load their shares from the enumeration
' database. AddFolder lets the user add a UNC path after checking its format, duplicates, domain
' and reachability. LoadSharedFolders and AddFolder both pass rows, with the SharedFolders
' collection, through AddSharedFolderToListview, and UpdateButtonStates runs after each so
' controls follow the grid's row count. Accounts come either typed through AddAccount or picked in
' a dialog and gathered by CollectSelectedUsers.
#Region " Imports "

Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NtfsSecurityReports

#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSVWizard
    Inherits System.Windows.Forms.Form

#Region " Variable Declaration "

#End Region

#Region " Methods "

    ''' <summary>
    ''' This method loads the shares of the given servers from the enumeration database into the grid.
    ''' </summary>
    ''' <param name="dgrdView"> datagrid </param>
    ''' <param name="strServerName"> database name </param>
    ''' <param name="colSFolder">Shared Collection</param>
    ''' <param name="ArrlstSharedFolders"> list of servers</param>
    Private Sub LoadSharedFolders(ByRef dgrdView As System.Windows.Forms.DataGridView, ByRef strServerName As String, ByRef colSFolder As Collection, ByVal ArrlstSharedFolders As List(Of String))
        ' Any failure in the connection, the query or a missing field moves on to the next
        ' statement, so a bad database leaves the grid partly filled instead of raising, and the
        ' first-row selection at the end still runs.
        On Error Resume Next
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strServerPath As String
        ' Accumulates the SQL IN list; it starts empty so the length test below can tell whether
        ' any server was given.
        Dim strSharePath As String = ""
        If Not ArrlstSharedFolders Is Nothing Then
            If ArrlstSharedFolders.Count > 0 Then
                Dim strSharedFolder As String
                For Each strSharedFolder In ArrlstSharedFolders
                    strServerPath = strSharedFolder
                    ' Only the text after the first backslash is kept, e.g. "CORP\FS01" becomes
                    ' "FS01", which is then written as "\\FS01" so it compares against ServerName
                    ' values held in \\server form.
                    If InStr(strServerPath, "\") <> 0 Then
                        strServerPath = Mid(strServerPath, InStr(strServerPath, "\") + 1)
                    End If
                    ' Each quoted name is followed by a comma; the trailing one is dropped when
                    ' the list is closed.
                    strSharePath = strSharePath & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerPath) & ","
                Next
            End If
        End If
        ' Len is non-zero only if at least one server was added, so a Nothing or empty list skips
        ' the query and leaves the grid as it was.
        If Len(strSharePath) Then
            ' Drops the last comma and wraps the names in parentheses for the IN clause.
            strSharePath = "(" & Strings.Left(strSharePath, Len(strSharePath) - 1) & ")"
            ' The backend decides both the helpers used and the table: Access reads tblShares from
            ' the database named by strServerName, SQL Server reads the prefixed
            ' EnumerationtblShares table.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                If ReportHelpers.OpenConnection(objConnection, strServerName) Then
                    objRecordSet = CreateObject("ADODB.Recordset")
                    If ReportHelpers.OpenRecordSet(objRecordSet, "Select * from [tblShares] where [ServerName] in " & strSharePath, objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                        ' Forward-only, read-only pass; each row adds its Share Path with that
                        ' row's DomainName, also recorded in colSFolder.
                        Do Until objRecordSet.EOF
                            AddSharedFolderToListview(dgrdView, objRecordSet.Fields("Share Path").value, colSFolder, objRecordSet("DomainName").value)
                            objRecordSet.MoveNext()
                        Loop
                        ReportHelpers.CloseRecordset(objRecordSet, True)
                    End If
                    ReportHelpers.CloseConnection(objConnection)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If ReportHelpers.OpenDBConnectionEx(objConnection, strServerName) Then
                    ' The table name is GetSQLTablesName followed by "EnumerationtblShares".
                    If OpenRecordsetEx(objConnection, objRecordSet, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblShares] where [ServerName] in " & strSharePath) Then
                        Do Until objRecordSet.EOF
                            AddSharedFolderToListview(dgrdView, objRecordSet.Fields("Share Path").value, colSFolder, objRecordSet("DomainName").value)
                            objRecordSet.MoveNext()
                        Loop
                        ReportHelpers.CloseRecordsetEx(objRecordSet)
                    End If
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        End If

        ' Selecting the first row gives selection-based checks such as
        ' IsAnySharedFolderSelectedInListviewBR a selected folder right after loading.
        If dgrdView.Rows.Count > 0 Then
            dgrdView.Rows(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Enables the folder-dependent controls only while FolderGridView has rows; call it after
    ''' every change to that grid.
    ''' </summary>
    Private Sub UpdateButtonStates()

        Me.cmdEditFolderSettings.Enabled = If(FolderGridView.Rows.Count > 0, True, False)
        Me.RunButton.Enabled = If(FolderGridView.Rows.Count > 0, True, False)
        Me.chkSelectAllFolders.Enabled = If(FolderGridView.Rows.Count > 0, True, False)
        Me.chkHideIdenticalPermissions.Enabled = If(FolderGridView.Rows.Count > 0, True, False)
        Me.chkIncludeMembership.Enabled = If(FolderGridView.Rows.Count > 0, True, False)
        Me.chkIncludeSID.Enabled = If(FolderGridView.Rows.Count > 0, True, False)
        Me.chkIncludeMember.Enabled = If(FolderGridView.Rows.Count > 0, True, False)
        Me.ShowAccessCheckBox.Enabled = If(FolderGridView.Rows.Count > 0, True, False)
        ' cmdCancel needs more than one row and a selected shared folder; with And both sides are
        ' evaluated, so the selection helper runs even on an empty grid.
        Me.cmdCancel.Enabled = If(FolderGridView.Rows.Count > 1 And ReportHelpers.IsAnySharedFolderSelectedInListviewBR(FolderGridView), True, False)
        Me.SelectAllButton.Enabled = If(FolderGridView.Rows.Count > 0, True, False)
        Me.BrowseButton.Enabled = If(FolderGridView.Rows.Count > 0, True, False)
    End Sub
    ''' <summary>
    ''' Runs the folder step: hosts for the selected report are listed, their enumeration status
    ''' checked, credentials gathered if needed, shares loaded and buttons refreshed, all depending
    ''' on _selectedReport.ReportKey already being set.
    ''' </summary>
    Public Sub ProcessSpecicUserShareInput()

        Dim iReportNumber As Short = Replace(_selectedReport.ReportKey, "Report", "")
        Dim arrSharedFolders As New List(Of String)
        ' LoadHostNames fills arrSharedFolders for the report key; this one list feeds both the
        ' status check and the IN list of LoadSharedFolders.
        Call LoadHostNames(_selectedReport.ReportKey, arrSharedFolders)

        Cursor.Current = Cursors.WaitCursor
        ' The database name comes from DbName("Enumerator") for Access and
        ' SingleSQLDbName("Enumerator") otherwise; IIf evaluates both calls before choosing. When
        ' status for "Reports-Enumeration-Shares" is missing, credentials are collected before the
        ' shares are read.
        If AnyStatusMissing(arrSharedFolders, "Reports-Enumeration-Shares", CType(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), String)) Then
            CollectDomainCredentials(arrSharedFolders)
        End If
        Call LoadSharedFolders(FolderGridView, CType(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), String), SharedFolders, arrSharedFolders)
        Me.UpdateButtonStates()

        ' Replaces the cmdCancel state set by UpdateButtonStates: here a selected folder is
        ' enough, so a single loaded row, selected in LoadSharedFolders, enables it.
        Me.cmdCancel.Enabled = If(ReportHelpers.IsAnySharedFolderSelectedInListviewBR(FolderGridView), True, False)
        Cursor.Current = Cursors.Default

    End Sub


    ''' <summary>
    ''' Report name and key are stored only during step 1; at later steps the handler only
    ''' recomputes the step count and the step label.
    ''' </summary>
    Private Sub OnReportSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwSecurityReport.AfterSelect
        If _currentStep = 1 Then
            _selectedReport.ReportName = e.Node.Text
            _selectedReport.ReportKey = e.Node.Name
            ' _isProcessing becomes True only when a node other than the last one remembered in
            ' _currentProfileName is chosen.
            If _currentProfileName <> Me.tvwSecurityReport.SelectedNode.Name Then
                _isProcessing = True
                _currentProfileName = Me.tvwSecurityReport.SelectedNode.Name
            Else
                _isProcessing = False
            End If
        End If
        If _selectedReport.ReportKey <> "" Then
            Dim iReportNumber As Integer = CInt(Replace(_selectedReport.ReportKey, "Report", ""))

        End If

        ' These six keys make a two-step wizard, e.g. Report233 shows "Step 1 of 2"; every other
        ' key gives three steps.
        If _selectedReport.ReportKey = "Report232" Or _
            _selectedReport.ReportKey = "Report233" Or _
            _selectedReport.ReportKey = "Report234" Or _
            _selectedReport.ReportKey = "Report237" Or _
            _selectedReport.ReportKey = "Report239" Or _
            _selectedReport.ReportKey = "Report240" Then
            _totalSteps = 2
        Else
            _totalSteps = 3
        End If
        Me.lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
        If _currentStep = 1 Then
            Call UpdateStepBanner()
        End If

        If _currentStep = 1 Then
            ' Nodes whose ImageKey is "Report" are actual reports; any other node resets the title
            ' and description and disables cmdCancel until a report node is chosen.
            If e.Node.ImageKey = "Report" Then
                Me.InfoLabel.Text = "Select a report from the list of Security Vulnerabilities Reports."
                Me.ReportNameTextBox.Text = CStr(e.Node.Tag)
                Me.Text = "Security Vulnerabilities" & " - " & e.Node.Text
                Me.cmdCancel.Enabled = True
                _selectedReport.ReportName = e.Node.Text
                _selectedReport.ReportKey = e.Node.Name
            Else
                Me.cmdCancel.Enabled = False
                Me.Text = "Security Vulnerabilities Reports"
                Me.ReportNameTextBox.Text = "Select a report from the list of Security Vulnerabilities Reports."
            End If
        End If

    End Sub
    ''' <summary>
    ''' This private sub is used to to add shared path and required domain name in to listview or data grid
    ''' </summary>
    Private Sub AddFolder(sender As Object, e As EventArgs) Handles cmdAddFolder.Click
        ' Any runtime error jumps to L2 and is logged; nothing is added to the grid in that case.
        On Error GoTo L2

        Dim ServerNETBIOSName As String = ""
        Dim NETBIOSDomainName As String = ""
        Dim strServerDomainName As String = ""
        Dim strErrorDescription As String = ""
        Dim ObjInvalidUNCPaths As Object = Nothing
        Dim UNCPath As String = Trim(txtFolderPath.Text)
        ' Only one trailing backslash is removed, e.g. "\\SRV\Share\" becomes "\\SRV\Share", so
        ' the duplicate check and existence test see the same form that gets stored.
        If Strings.Right(UNCPath, 1) = "\" Then
            UNCPath = Mid(UNCPath, 1, Len(UNCPath) - 1)
        End If
        If Not ReportHelpers.IsValidUNCPathBR(UNCPath) Then
            Call MsgBox("The Server/Shared folder UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If

        'Checking whether the path is already exist in the list or not

        If ReportHelpers.ListItemPresentBR(FolderGridView, UNCPath) Then
            Call MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If

        ' When GB_FullVersion is False the server's domain must resolve before the path is
        ' accepted; each failure shows a message and exits. The full version skips these gates.
        If Not NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion Then
            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(UNCPath, ServerNETBIOSName) Then
                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ServerNETBIOSName, Nothing, Nothing, True, Me.Handle.ToInt32, strServerDomainName, NETBIOSDomainName, ObjInvalidUNCPaths) Then
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strServerDomainName) Then
                        ' It will not perform any action here
                    Else
                        Call MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    strErrorDescription = "An unknown error occurred."
                    If Not IsNothing(ObjInvalidUNCPaths) Then
                        ' Element 1 of ObjInvalidUNCPaths holds the error text when the lookup
                        ' returns one; otherwise the generic message stays.
                        strErrorDescription = ObjInvalidUNCPaths(1)
                        ObjInvalidUNCPaths = Nothing
                    End If
                    Call MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & _
                     "The following error occurred while connecting to " & Trim(ServerNETBIOSName) & ":" & vbCrLf & _
                            strErrorDescription, MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            Else
                ' When no computer name can be taken from the path, the path without its leading
                ' backslashes is used, e.g. "\\SRV" becomes "SRV".
                ServerNETBIOSName = UNCPath.TrimStart("\"c)
                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ServerNETBIOSName, Nothing, Nothing, True, Me.Handle.ToInt32, strServerDomainName, NETBIOSDomainName, ObjInvalidUNCPaths) Then
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strServerDomainName) Then
                        ' It will not perform any action here
                    Else
                        Call MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    strErrorDescription = "An unknown error occurred."
                    If Not IsNothing(ObjInvalidUNCPaths) Then
                        strErrorDescription = ObjInvalidUNCPaths(1)
                        ObjInvalidUNCPaths = Nothing
                    End If
                    Call MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & _
                     "The following error occurred while connecting to " & Trim(ServerNETBIOSName) & ":" & vbCrLf & _
                            strErrorDescription, MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            End If
        End If

        'To get the computer name from path
        NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(UNCPath, ServerNETBIOSName)
        'To get the doamin name to which the computer belongs to.
        NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ServerNETBIOSName, Nothing, Nothing, True, Me.Handle.ToInt32, strServerDomainName, NETBIOSDomainName, ObjInvalidUNCPaths)

        ' The lookups above run for every edition and their return values are ignored; only the
        ' filled names matter. With both names non-empty the folder is stored with
        ' strServerDomainName, otherwise with an empty domain.
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strServerDomainName) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(NETBIOSDomainName) Then
            Dim strReferredNETBIOSName As String = String.Empty
            strReferredNETBIOSName = "D" & strServerDomainName & "\" & NETBIOSDomainName
            ' Searching from position 3 skips the leading "\\", so a backslash is found only when
            ' a share part follows: "\\SRV\Data" gives 6 and is checked for existence, "\\SRV"
            ' gives 0 and is added unchecked.
            If InStr(3, UNCPath, "\") > 2 Then
                If Not Directory.Exists(UNCPath) And Not File.Exists(UNCPath) Then
                    Call MsgBox("Unable to access """ & UNCPath & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    ' Jumping to chek skips the add, the button refresh and the clearing of the
                    ' text box, so the typed path stays for correction.
                    GoTo chek
                End If
            End If
            Call AddSharedFolderToListview(FolderGridView, UNCPath, SharedFolders, strServerDomainName)
        Else
            If InStr(3, UNCPath, "\") > 2 Then
                If Not Directory.Exists(UNCPath) And Not File.Exists(UNCPath) Then
                    Call MsgBox("Unable to access """ & UNCPath & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    GoTo chek
                End If
            End If
            Call AddSharedFolderToListview(FolderGridView, UNCPath, SharedFolders, "")
        End If
        Call UpdateButtonStates()
        txtFolderPath.Text = Nothing
chek:
        ' ObjInvalidUNCPaths is released on both the success path and the access-failure path.
        If Not IsNothing(ObjInvalidUNCPaths) Then
            ObjInvalidUNCPaths = Nothing
        End If
        Exit Sub
L2:     WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "cmdAddFolder_Click")
    End Sub

    ''' <summary>
    ''' Handles HelpButton.Click by adding the typed account name to AccountGridView once it passes
    ''' validation and the duplicate check.
    ''' </summary>
    Private Sub AddAccount(ByVal e As Object, ByVal m As System.EventArgs) Handles HelpButton.Click
        Dim blnListFound As Boolean
        Dim strAccntName As String = String.Empty
        Dim strUserName As String
        strUserName = Trim(SearchTextBox.Text)

        ' Empty input leaves blnListFound False, so the format message is shown without calling
        ' the validator.
        If Not String.IsNullOrEmpty(strUserName) Then
            blnListFound = ReportHelpers.IsValidAccountNameForPermissionReport(strUserName)
        End If
        If blnListFound Then
            If ReportHelpers.ListItemPresentBR(AccountGridView, strUserName) = False Then
                ' The name is stored in lower case, while the duplicate check above uses the text
                ' as typed.
                AccountGridView.Rows.Add(LCase(strUserName))
                SearchTextBox.Text = String.Empty
            Else
                MessageBox.Show(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strUserName) & " already exists in the list.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If AccountGridView.Rows.Count > 0 Then
            Me.cmdRemoveAccntFromList.Enabled = True
            ' The first row is left unselected after every attempt, whether or not a row was
            ' added.
            AccountGridView.Rows(0).Selected = False
        Else
            Me.cmdRemoveAccntFromList.Enabled = False
        End If

        If SearchTextBox.Enabled Then
            SearchTextBox.Focus()
        End If
        ' ResetAccountInput has an empty body, so this call changes nothing.
        ResetAccountInput()

    End Sub
    Private Sub ResetAccountInput()
    End Sub

    ''' <summary>
    ''' Handles ClearSelectionButton.Click by opening the account picker and, on OK, collecting the
    ''' users marked in it.
    ''' </summary>
    Private Sub BrowseAccounts(ByVal e As Object, ByVal m As System.EventArgs) Handles ClearSelectionButton.Click
        Dim drFrmAccLoadOpen As frmAccLoadDlg = New frmAccLoadDlg
        Dim lReturnValue As DialogResult = New DialogResult
        Try
            lReturnValue = drFrmAccLoadOpen.ShowDialog()
            If lReturnValue = DialogResult.OK Then
                ' Tab index 0 reads tvwUserListServers, any other tab reads ScanProfilesTree;
                ' passing False for the cancel flag lets marked users be added.
                CollectSelectedUsers(CType(IIf(drFrmAccLoadOpen.FileServerTabs.SelectedIndex = 0, drFrmAccLoadOpen.tvwUserListServers, drFrmAccLoadOpen.ScanProfilesTree), System.Windows.Forms.TreeView), False, False)
            End If
            ' The dialog is disposed only after its tree has been read by CollectSelectedUsers.
            drFrmAccLoadOpen.Dispose()
            drFrmAccLoadOpen = Nothing
            Call ResetAccountInput()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "cmdBrowse_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Walks the tree's top-level nodes: a node marked "checked1" whose Tag is not "server" or
    ''' "scanserver" and starts with the "*$^&amp;@" prefix is added to AccountGridView, then
    ''' SearchSharesSubNodesUsers handles that node's subtree with the same flags. blnIsCanelled
    ''' True stops adding at this level.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strSelectedServerName As String = String.Empty
        Dim strSelectedUser As String = String.Empty
        Dim blnIsCollect As Boolean = False
        Dim Counter As Integer = 0
        Try
            Dim noderesult As TreeNode
            Dim strNodeText As String
            For Each noderesult In trvShareFolder.Nodes
                If Not noderesult Is Nothing And noderesult.ImageKey = "checked1" And Not (noderesult.Tag = "server" Or noderesult.Tag = "scanserver") Then
                    strSelectedServerName = noderesult.Tag
                End If
                If noderesult.ImageKey = "checked1" And Not (noderesult.Tag = "server" Or noderesult.Tag = "scanserver") Then
                    strSelectedUser = noderesult.Tag
                    ' The account text is the Tag with the prefix removed and trimmed; the node
                    ' text and its parent's text are passed alongside it.
                    strNodeText = strSelectedUser.Replace("*$^&@", "").Trim()
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strSelectedUser) AndAlso strSelectedUser.StartsWith("*$^&@") Then
                        AddCollectedUsersToListview(AccountGridView, noderesult.Text, strNodeText, noderesult.Parent.Text)
                    End If
                End If
                SearchSharesSubNodesUsers(noderesult, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            ' Errors are logged and end the walk; accounts added before the failure stay in the
            ' grid.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "CollectSelectedUsers")
        End Try
    End Sub
#End Region
End Class
End Namespace
