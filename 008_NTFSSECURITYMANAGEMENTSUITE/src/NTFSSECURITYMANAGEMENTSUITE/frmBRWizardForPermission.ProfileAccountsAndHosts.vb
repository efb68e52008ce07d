' Loads account lists for the chosen servers from the backend (an Access file over OLE DB or SQL
' Server) into grids, and manages the account, profile and server selections of the
' permission-report wizard. Typed accounts and profile accounts land in grids, and the Remove and
' Cancel buttons are re-enabled from the grids' row counts. Shared-folder rows are written back to
' the database under a report ID after that report's old rows are deleted. Checked computers are
' gathered by a recursive tree walk into a dictionary keyed by node text. Most handlers send
' failures to WriteToLog with the form and routine name rather than raising them.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one SELECT from the server list and optional type filter, then fills the grid through
    ''' whichever adapter matches the configured backend; the grid's DataSource becomes the
    ''' "ResultTable" of a fresh DataSet.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        ' Any failing step is skipped and execution moves to the next line, so the caller never
        ' sees an error; at worst the grid stays cleared.
        On Error Resume Next
        Dim DAAccountComputersList As OleDbDataAdapter
        Dim dsServers As DataSet
        Dim dbConnection As OleDbConnection
        Dim sqlConn As SqlConnection
        Dim DASql As SqlDataAdapter
        Dim AccountComputersList As String = String.Empty
        Dim strServerList As String = String.Empty
        For Each servername As String In Servernames
            ' Each name gets a UNC prefix, is wrapped in single quotes, and has its own quotes
            ' doubled; ["srv1", "o'neil"] becomes '\\srv1','\\o''neil', plus a trailing comma.
            strServerList = strServerList & "'\\" & Replace(servername, "'", "''") & "',"
        Next
        If Not mGlob.ISEmpty(strServerList) Then
            ' Drops the trailing comma left by the loop so the list is valid inside IN ( ).
            strServerList = Strings.Left(strServerList, Len(strServerList) - 1)
        End If
        If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            If mGlob.ISEmpty(strFilter) Then
                ' Without a filter there is no ORDER BY, so row order is whatever the engine
                ' returns.
                AccountComputersList = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strServerList & ")"
            Else
                ' strFilter is inserted as-is into the IN clause, so the caller must pass it
                ' already quoted and comma-separated.
                AccountComputersList = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & strServerList & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            If mGlob.ISEmpty(strFilter) Then
                ' SQL Server needs a three-part name: strDBName has any ] doubled so it stays
                ' inside its brackets, and the table name is the configured prefix plus
                ' EnumerationtblAllAccounts.
                AccountComputersList = "Select distinct [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName] in ( " & strServerList & ")"
            Else
                ' Same filtered query as the Access branch, with the database-qualified table
                ' name.
                AccountComputersList = "Select distinct [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName] in (" & strServerList & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If
        dbConnection = Nothing
        DAAccountComputersList = Nothing
        sqlConn = Nothing
        ' Clearing the grid first means a failed connection leaves it empty instead of showing the
        ' previous server's rows.
        objgrdview.DataSource = Nothing

        If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            ' For Access, strDBName is handed to the connection helper; the grid is bound only if
            ' the connection opens.
            If (NtfsSecurityReports.ReportHelpers.OpenOLEDBConnection(dbConnection, strDBName)) Then
                DAAccountComputersList = New OleDbDataAdapter(AccountComputersList, dbConnection)
                dsServers = New DataSet
                DAAccountComputersList.Fill(dsServers, "ResultTable")
                objgrdview.DataSource = dsServers.Tables("ResultTable")
            End If

            ' Close runs whether or not the open succeeded.
            NtfsSecurityReports.ReportHelpers.CloseOLEDBConnection(dbConnection)
        ElseIf (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            ' No database is named here, because the query's three-part name already selects it.
            If (NtfsSecurityReports.ReportHelpers.OpenSQLConnection(sqlConn, "")) Then
                DASql = New SqlDataAdapter(AccountComputersList, sqlConn)
                dsServers = New DataSet
                DASql.Fill(dsServers, "ResultTable")
                objgrdview.DataSource = dsServers.Tables("ResultTable")
                DASql = Nothing
            End If
            ' Closes the SQL connection on both the success and the failure path.
            NtfsSecurityReports.ReportHelpers.CloseSQLConnection(sqlConn, False)
        End If
    End Sub

    ''' <summary>
    ''' Validates the typed name, adds it in lowercase if it is not already listed, then recomputes
    ''' the state of the Remove and Cancel buttons.
    ''' </summary>
    Private Sub OnAddAccountClick2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        Dim blnStatus As Boolean
        Dim strTempDisplayNode As String = String.Empty
        Dim AccountNameToBeCheck As String
        AccountNameToBeCheck = Trim(ServerNameTextBox.Text)
        ' blnStatus keeps its default False for blank input, so an empty box shows the format
        ' message below.
        If (Not String.IsNullOrEmpty(AccountNameToBeCheck)) Then
            blnStatus = NtfsSecurityReports.ReportHelpers.IsValidAccountNameForPermissionReport(AccountNameToBeCheck)
        End If
        If blnStatus = True Then
            ' The duplicate check runs before the add, so the box is cleared only when a row was
            ' actually added.
            If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.grdSelectedAccounts, AccountNameToBeCheck) = False Then
                Me.grdSelectedAccounts.Rows.Add(LCase(AccountNameToBeCheck))
                ServerNameTextBox.Text = String.Empty
            Else
                MessageBox.Show(mGlob.Quotes(AccountNameToBeCheck) & " already exists in the list.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If grdSelectedAccounts.Rows.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
            ' Adding a row can leave the first row selected; it is deselected so no row looks
            ' picked for removal.
            grdSelectedAccounts.Rows(0).Selected = False
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If
        ' Focus goes back only when the box is enabled, because Focus on a disabled control does
        ' nothing useful.
        If (ServerNameTextBox.Enabled = True) Then
            ServerNameTextBox.Focus()
        End If

        UpdateRemoveButtonState()
        If (grdSelectedAccounts.Rows.Count > 0) Then
            ' Cancel follows the row count: it is on with at least one account and off when the
            ' list is empty.
            cmdCancel.Enabled = True
        Else
            cmdCancel.Enabled = False
        End If
    End Sub


    Private Sub ShowAccountNameTooltip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click

        ' Shows the account-name format help anchored to the account text box.
        ShowToolTip("Enter user or group account names for which you" & vbCrLf & _
                                        "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & _
                                        "Example. " & vbCrLf & _
                                        "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                                        "For domain account, <Domain Name>\<Account Name>" & vbCrLf & _
                                        "For WellKnown SID, <Account Name>" & vbCrLf & _
                                        "For Local account, <Server Name>\<Account Name>", ServerNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub
    ''' <summary>
    ''' Restyles the shared HelpToolTip on every call so that title and icon from an earlier call do
    ''' not carry over.
    ''' </summary>
    Private Sub ShowToolTip(ByVal msg As String, ByRef objControl As System.Windows.Forms.IWin32Window, Optional ByVal Title As String = "", Optional ByRef icontype As ToolTipIcon = ToolTipIcon.None)
        With Me.HelpToolTip
            .ToolTipTitle = Title
            .ToolTipIcon = icontype
            ' With ShowAlways False the tip shows only while the form is active.
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            ' The duration is in milliseconds, so the tip closes by itself after 10 seconds.
            .Show(msg, objControl, 10000)
        End With
    End Sub

    ''' <summary>
    ''' Clicking the form's own surface dismisses any visible help tip; the base call keeps normal
    ''' mouse-down handling.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' RemoveAll clears every tip registered on HelpToolTip, not only the account help.
        HelpToolTip.RemoveAll()
    End Sub

    ''' <summary>
    ''' To make the add account button the default on Enter
    ''' </summary>
    Private Sub OnAccountKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ServerNameTextBox.KeyDown
        ' Enter runs the same add logic as the button, with that button passed as the sender.
        If e.KeyValue = Keys.Enter Then
            OnAddAccountClick2(ResetButton, New System.EventArgs)
        End If
    End Sub

    Private Sub HideTooltipOnMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ServerNameTextBox.MouseDown
        ' Clicks inside the text box do not reach the form's OnMouseDown, so the tip is cleared
        ' here as well.
        HelpToolTip.RemoveAll()
    End Sub

    Private Sub OnCreateProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        Try
            ' The helper receives the profile combo box; any exception is discarded without
            ' logging.
            NtfsSecurityReports.ReportHelpers.CreateAccountProfile(PermissionComboBox)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UpdateCancelButtonState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PermissionComboBox.SelectedIndexChanged
        ' Cancel is changed only in inherit mode with profiles listed; otherwise its current state
        ' is left as it is.
        If ((InheritRadio.Checked = True) AndAlso (PermissionComboBox.Items.Count > 0)) Then
            ' The placeholder entry and blank items count as no choice; the IsNot Nothing test
            ' comes first so ToString is never called on Nothing.
            If PermissionComboBox.SelectedItem IsNot Nothing AndAlso ((PermissionComboBox.SelectedItem.ToString() <> "--Select a Profile--") And (PermissionComboBox.SelectedItem.ToString() <> "")) Then
                cmdCancel.Enabled = True
            Else
                cmdCancel.Enabled = False
            End If
        End If
    End Sub

    Private Sub OnEditProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        Dim strSelectedProfile As String = String.Empty
        Dim strSelectedFilter As String = String.Empty
        Try
            ' Items whose ItemData is -1 are not editable profiles, so nothing opens for them.
            If ((PermissionComboBox.Items.Count > 0) AndAlso PermissionComboBox.SelectedIndex >= 0 AndAlso Not Support.GetItemData(Me.PermissionComboBox, Me.PermissionComboBox.SelectedIndex()) = -1) Then
                ' The profile is identified by its display text, read with the VB6 compatibility
                ' helper.
                strSelectedProfile = Support.GetItemString(Me.PermissionComboBox, Me.PermissionComboBox.SelectedIndex())
                NtfsSecurityReports.ReportHelpers.EditAccountProfile(strSelectedProfile)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdEditAccountProf_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one row per profile account not already in the grid. Each dictionary value must hold at
    ''' least two strings: element 0 fills column 1 and element 1 becomes the row Tag.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim index As Integer
        Dim objGrid As DataGridView = Nothing
        Try
            If dctUserAccounts.Keys.Count > 0 Then
                For Each userName As String In dctUserAccounts.Keys
                    Dim objData As New List(Of String)
                    ' The new List is only a default; TryGetValue replaces it with the stored list
                    ' for this key.
                    dctUserAccounts.TryGetValue(userName, objData)
                    If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(objListView, userName) Then
                        ' When called from a worker thread, the row is built on the grid's UI
                        ' thread through a synchronous Invoke.
                        If objListView.InvokeRequired Then
                            ' A ByRef parameter cannot be used inside a lambda in VB, so a local
                            ' copy of the grid reference is captured instead.
                            objGrid = objListView
                            objListView.Invoke(New MethodInvoker(Sub()
                                                                     With objGrid
                                                                         ' Invoke blocks until the delegate finishes, so
                                                                         ' index is written and read in order even though it
                                                                         ' is shared with the outer method.
                                                                         index = .Rows.Add()
                                                                         .Rows(index).Cells(0).Value = userName
                                                                         .Rows(index).Cells(1).Value = objData(0).ToString()
                                                                         ' Column 2 holds a "Remove" label styled in blue
                                                                         ' underlined Tahoma 9 to look like a link.
                                                                         .Rows(index).Cells(2).Value = "Remove"
                                                                         .Rows(index).Cells(2).Style.ForeColor = Color.FromArgb(0, 0, 255)
                                                                         .Rows(index).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                         .Rows(index).Tag = objData(1).ToString()
                                                                         .ClearSelection()
                                                                     End With
                                                                 End Sub))
                        Else
                            ' This path builds exactly the same row directly, for callers already
                            ' on the UI thread.
                            index = objListView.Rows.Add()
                            objListView.Rows(index).Cells(0).Value = userName
                            objListView.Rows(index).Cells(1).Value = objData(0).ToString()
                            objListView.Rows(index).Cells(2).Value = "Remove"
                            objListView.Rows(index).Cells(2).Style.ForeColor = Color.FromArgb(0, 0, 255)
                            objListView.Rows(index).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            objListView.Rows(index).Tag = objData(1).ToString()
                            objListView.ClearSelection()
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' One failing entry, for example a list with fewer than two elements, ends the loop,
            ' so later accounts are not added.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddAccountFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces this report's shared-folder rows with one row per grid entry found in
    ''' SharedFoldersCollection, recording server, path, subfolder options, domain and the enumerate
    ''' flag.
    ''' </summary>
    Private Sub SaveSharedFoldersToDatabase(ByRef objlvw As DataGridView, ByRef strReportId As String, ByRef SharedFoldersCollection As Microsoft.VisualBasic.Collection, ByRef strDBName As String)
        On Error Resume Next
        Dim blnEnumerateShare As Boolean
        Dim lngCount As Short
        Dim rstViewPermissions As Object = Nothing
        Dim objPath As NTFSSecurityManagementSuiteCommon.SharedFolderInfo
        Dim rstSharedFolder As Object = Nothing
        Dim ArrStr() As String
        Dim strDomainName As String = String.Empty
        Dim strServerName As String
        ' Deleting the report's old rows first makes repeated saves for the same report ID replace
        ' rows instead of duplicating them.
        Call NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "BRtblSharedFoldersList]", strDBName, "[ReportID] = " & mGlob.Quotes(strReportId))
        If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(rstViewPermissions, strDBName) = True Then
            ' The where 1=2 condition returns no rows, only the table's columns, so the recordset
            ' can be used for AddNew.
            If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(rstViewPermissions, rstSharedFolder, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "BRtblSharedFoldersList] where 1=2") Then
                ' The counter is a Short, so row indexes are limited to 32767.
                For lngCount = 0 To objlvw.Rows.Count - 1
                    ' Clearing Err on each pass makes the check after the collection lookup
                    ' reflect only this row.
                    Err.Clear()
                    ' The grid's prompt row is not a folder and is skipped.
                    If (objlvw.Rows(lngCount).Cells(0).Value = "Click here to add server or shared folder") Then
                        Continue For
                    End If
                    If objlvw.Rows(lngCount).Cells(0).Value.Contains(" (All Shares)") Then
                        ' "\\srv1 (All Shares)" splits at "(" into "\\srv1 ", which is trimmed to
                        ' "\\srv1"; the cleaned value is written back into the grid cell too.
                        ArrStr = objlvw.Rows(lngCount).Cells(0).Value.Split("(")
                        objlvw.Rows(lngCount).Cells(0).Value = ArrStr(0).Trim()
                    End If
                    ' A keyed Collection lookup fails for a missing key; under Resume Next that
                    ' sets Err.Number, and the row is skipped below.
                    objPath = SharedFoldersCollection.Item(objlvw.Rows(lngCount).Cells(0).Value)
                    If (Err.Number = 0) Then
                        rstSharedFolder.AddNew()
                        ''if the unc name is ok, strServerName will be set
                        If mGlob.GetComputerNameFromUncPath(objlvw.Rows(lngCount).Cells(0).Value, strServerName) Then
                            ' For a UNC path the host lies between the leading "\\" and the next
                            ' backslash: for "\\srv1\share", InStr gives 7 and Mid(s, 3, 4)
                            ' returns "srv1".
                            strServerName = Mid(objlvw.Rows(lngCount).Cells(0).Value, 3, InStr(3, objlvw.Rows(lngCount).Cells(0).Value, "\") - 3)
                        Else
                            ''it is local, so just assign the value
                            strServerName = objlvw.Rows(lngCount).Cells(0).Value
                            blnEnumerateShare = True ''consider all the shares are there
                        End If
                        ' The row Tag carries the domain name; the marker sequence is stripped
                        ' before it is stored.
                        strDomainName = objlvw.Rows(lngCount).Tag
                        strDomainName = strDomainName.Replace("*$^&@", "")
                        rstSharedFolder("ServerName") = strServerName
                        rstSharedFolder("Folder Path") = objlvw.Rows(lngCount).Cells(0).Value
                        rstSharedFolder("Include subFolders") = objPath.IncludeSubFolders
                        rstSharedFolder("Folder Level") = objPath.SubFolderLevel
                        rstSharedFolder("ReportID") = strReportId
                        rstSharedFolder("DomainName") = strDomainName
                        rstSharedFolder("IsEnumerateShare") = blnEnumerateShare
                        ' Each row is committed as soon as its fields are set, so rows saved
                        ' earlier stay in the table if a later one fails.
                        rstSharedFolder.Update()
                        ' The flag is declared outside the loop, so it is reset after each row
                        ' to keep a local server's mark from carrying over to the next folder.
                        blnEnumerateShare = False
                    End If
                Next
                ' The recordset is closed before its connection.
                NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rstSharedFolder)

            End If
            ' Closes the connection only when it was opened.
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(rstViewPermissions)
        End If
    End Sub

    Private Sub OnNoOpClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub OnPanelPaintPlaceholder(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles frUserListServerSelection.Paint

    End Sub
    ''' <summary>
    ''' Adds Servers to the list of servers from AD
    ''' </summary>
    Private Sub OnAddDomainClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        ' The tree is filled only after forest domains are enumerated successfully; the last
        ' argument passed to the fill helper is False, unlike the toolbar path.
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerateDomainsInForest() Then
                NtfsSecurityReports.ReportHelpers.FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdAddDomain_Click")
        End Try
    End Sub
    Private Sub OnToolbarAddClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolBar.Click
        Dim connectionSettings As String
        Dim LoadSubFolders As Boolean
        Try
            connectionSettings = ""
            LoadSubFolders = False
            ' Fetches the binding options before refilling the computers tree with the last
            ' argument set to True.
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetBindingOptions(connectionSettings, LoadSubFolders, Nothing, True)
            NtfsSecurityReports.ReportHelpers.FillTreeWithDomains(tvwUserListServers, False, False, "computers", True)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "tsAdd_Click")
        End Try
    End Sub

    Private Sub OnTreePaintPlaceholder(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles frFolders.Paint

    End Sub
    ''' <summary>
    ''' Enumerates the selected servers from the Tree view
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        ' chkHost and chkHostChild hold each node's check state, taken from the checkbox or from
        ' an image key of "checked" when checkboxes are hidden.
        Dim chkHost As Boolean
        Dim blnServerSelected As Boolean
        ' Any runtime error jumps to the handler, which logs it; the function then returns its
        ' default, False.
        On Error GoTo Error_Handler
        Dim tnMain As TreeNode
        Dim UnCheckNodeDictionary As Dictionary(Of String, String)
        Dim chkHostChild As Boolean
        Dim strServerName As String
        Dim strParentNodeText As String = String.Empty
        blnServerSelected = False
        chkHost = False

        UnCheckNodeDictionary = New Dictionary(Of String, String)
        ' A missing tree or an empty one also ends with the default False.
        If (Not objTreeview Is Nothing) Then
            If objTreeview.Nodes.Count > 0 Then
                If blnHasRootNode Then
                    ' With a root node, the walk starts at the first child of the second top-level
                    ' node instead of the first top-level node.
                    tnMain = objTreeview.Nodes.Item(1).FirstNode
                Else
                    tnMain = objTreeview.Nodes.Item(0)
                End If
                If Not tnMain Is Nothing Then
                    While Not tnMain Is Nothing

                        Dim ht As TreeNode
                        ht = tnMain.FirstNode
                        ' A group whose first child has the "torch" image key has its children
                        ' skipped; only the group node's own state is read below.
                        If ht.ImageKey <> "torch" Then
                            While Not ht Is Nothing

                                chkHostChild = False
                                If objTreeview.CheckBoxes Then
                                    chkHostChild = ht.Checked
                                Else
                                    chkHostChild = IIf(ht.ImageKey = "checked", True, False)
                                End If

                                If (chkHostChild) Then
                                    strParentNodeText = ht.Parent.Text

                                    strServerName = ht.Text

                                End If
                                ' Children are walked as siblings through NextNode, not
                                ' recursively.
                                ht = ht.NextNode
                            End While

                        End If
                        chkHost = False
                        If objTreeview.CheckBoxes Then
                            chkHost = tnMain.Checked
                        Else
                            chkHost = IIf(tnMain.ImageKey = "checked", True, False)
                        End If

                        If chkHost = True Then
                            strParentNodeText = tnMain.Text

                        End If
                        ' Moves to the next top-level group at the same level.
                        tnMain = tnMain.NextNode
                    End While

                    If (blnServerSelected = False) Then
                        ' Completing the walk without an error returns True when blnServerSelected
                        ' is still False.
                        EnumerateAndValidateHostSelection = True
                    Else
                        EnumerateAndValidateHostSelection = False
                    End If
                End If
            End If
        End If
        Exit Function
Error_Handler:
        Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "EnumerateAndValidateHostSelection")
    End Function
    ''' <summary>
    ''' Collects the selected computers
    ''' </summary>
    ''' <param name="tvwItems"></param>
    ''' <param name="SelectedComputers"></param>
    Public Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
        ' Visits every top-level node, adds it if checked, then walks its whole subtree.
        Try
            For Each ParentNode As TreeNode In tvwItems.Nodes
                If ParentNode.Checked Then
                    AddSelecetedPermisisonstoDictionary(ParentNode, SelectedComputers)
                End If
                ' SearchSubNodes rechecks the node passed to it and each child, so nodes are
                ' tested more than once; the ContainsKey guard keeps the dictionary free of
                ' duplicates.
                SearchSubNodes(ParentNode, SelectedComputers)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "CollectSelectedEvalServers")
        End Try

    End Sub
    ''' <summary>
    ''' Add selected computers to the list
    ''' </summary>
    ''' <param name="CurrentNode"></param>
    ''' <param name="SelectedComputers"></param>
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim strNodeName As String = String.Empty
        Dim strCurrentImageKey As String = String.Empty
        Dim strParentNodeText As String = String.Empty
        Try
            ' The selected image key, not the check state, decides whether a node is a computer
            ' worth keeping.
            strCurrentImageKey = CurrentNode.SelectedImageKey
            ' Only "greencomputer" nodes qualify, compared without regard to case.
            If (String.Equals("greencomputer", strCurrentImageKey, StringComparison.InvariantCultureIgnoreCase)) Then
                strNodeName = CurrentNode.Text
                If (Not CurrentNode.Parent Is Nothing) Then
                    ' A top-level node has no parent, so its value stays an empty string.
                    strParentNodeText = CurrentNode.Parent.Text
                End If
                ' The first occurrence wins: a computer "SRV1" under "domainA" is stored as SRV1
                ' -> domainA, and later nodes with the same text are ignored.
                If (Not SelectedComputers.ContainsKey(strNodeName)) Then
                    SelectedComputers.Add(strNodeName, strParentNodeText)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddSelecetedPermisisonstoList")
        End Try

    End Sub
    ''' <summary>
    ''' Depth-first walk that adds each checked qualifying node under PresentNode.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Try
            If (PresentNode.Checked) Then
                AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each childNode As TreeNode In PresentNode.Nodes
                    If (childNode.Checked) Then
                        AddSelecetedPermisisonstoDictionary(childNode, SelectedComputers)
                    End If
                    ' Recurses into every child whether or not it is checked, so checked
                    ' descendants of unchecked nodes are still found.
                    SearchSubNodes(childNode, SelectedComputers)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "SearchSubNodes")
        End Try

    End Sub

    ''' <summary>
    ''' Finds the first top-level node whose text equals strDomainName exactly; it is either
    ''' expanded or checked with its child handling triggered.
    ''' </summary>
    Private Sub SelectServerNode(ByRef strDomainName As String, Optional ByRef SelectNode As Boolean = False)
        Dim blnExit As Boolean
        ''if the selectnode is false we just want to expand the node
        Dim tnMain As TreeNode = tvwSharedFolderListServers.Nodes(0)
        ' blnExit works as a "keep searching" flag and becomes False after the first match.
        blnExit = True
        While blnExit And tnMain IsNot Nothing
            If tnMain.Text = strDomainName Then
                If SelectNode = False Then
                    tnMain.Expand()
                Else
                    ' Setting False and then True makes the value change to True even when the
                    ' node was already checked.
                    tnMain.Checked = False
                    tnMain.Checked = True
                    ''raise the event that children node must be check.
                    ''like the user has physically expanded the node
                    ToggleSharedFolderNode(tvwSharedFolderListServers, New TreeNodeMouseClickEventArgs(tnMain, MouseButtons.None, 0, 0, 0))
                End If

                blnExit = False
            End If
            tnMain = tnMain.NextNode
        End While
    End Sub


    Private Sub OnLoadAccountsDialogClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click
        ' The dialog offers two trees; its selected tab decides which one is read.
        Dim objSelectDomainForm As New frmAccLoadDlg
        Dim Dresult As DialogResult
        Dresult = Nothing
        Try
            Dresult = objSelectDomainForm.ShowDialog()
            If Dresult = DialogResult.OK Then
                ' Tab 0 supplies the user-list tree and any other tab the scan-profiles tree; both
                ' are simple property reads, so IIf evaluating both is harmless.
                Me.CollectSelectedUsers(IIf(objSelectDomainForm.FileServerTabs.SelectedIndex = 0, objSelectDomainForm.tvwUserListServers, objSelectDomainForm.ScanProfilesTree), False, False)
            End If
            ' The dialog is disposed whether the user pressed OK or cancelled.
            objSelectDomainForm.Dispose()
            objSelectDomainForm = Nothing
            ' The Remove button is re-evaluated after the list may have changed.
            Call UpdateRemoveButtonState()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdLoadDomainAccounts_Click")
        End Try
    End Sub

    Private Sub OnLoadSelectedServersClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Servers are collected from the tree only in folder mode; the button state is
            ' refreshed in every case.
            If (FolderModeRadio.Checked) Then
                Me.GetSelectedServers(tvwUserListServers)
            End If
            Call UpdateRemoveButtonState()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdLoadDomainAccounts_Click")
        End Try
    End Sub

    Private Sub OnProcessCancel(sender As System.Object, e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        ' Only records the cancel request in the form's flag; the handler stops nothing itself.
        _cancelRequested = True
    End Sub
End Class
End Namespace
