' Loads account lists from an Access or SQL Server backend and lets the user build account lists
' by typing names, loading them from profiles or picking them in a dialog. It also saves selected
' shared folders to a report table and walks server trees to collect the checked computers. A
' typed account is validated and checked for duplicates, added in lowercase to UserGrid, and then
' the button states are refreshed from the grid's row count. Checked computers are gathered by
' CollectSelectedEvalServers, which recurses through SearchSubNodes, and each hit is recorded by
' AddSelecetedPermisisonstoDictionary into one shared dictionary. Most handlers catch failures and
' log them through mGlob.WriteToLog instead of raising them. Tooltips shown by ShowToolTip are
' cleared when the mouse is pressed on the form or on the account text box.
Imports Microsoft.VisualBasic.PowerPacks
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports System.Data.OleDb
Imports System.Management
Imports System.Security.AccessControl
Imports Pelvera.Common.DirectorySecurity.AccessControlLists

Imports System.Reflection
Imports System.ComponentModel
Imports System.IO
Imports System.DirectoryServices
Imports Pelvera.DirectoryServices
Imports microsoft.win32
Imports System.Runtime.InteropServices
Imports Pelvera.Common.NTFSManager
Imports Pelvera.NTFSManager.PermissionsOnFilesFolders
Imports Pelvera.NTFSManager
Imports Pelvera.Common.NTFSAuditor.Auditing


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a query for distinct account name, type and server rows matching the given servers
    ''' and, if one is given, the account types in strFilter. It runs the query against whichever
    ''' backend ADConnectionManager reports and binds the grid to the resulting "ResultTable".
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        ' Any failure moves on to the next statement, so an open or fill that fails leaves the
        ' grid with the Nothing data source set below.
        On Error Resume Next
        Dim objOLEdbDataAdapter As OleDbDataAdapter
        Dim objOLEDBConnection As OleDbConnection
        Dim objSQLConnection As SqlClient.SqlConnection 'Object that will be used to connect to SQL database
        Dim objDataset As DataSet 'Object that will be used to bind data
        Dim objSqlDataAdapter As SqlClient.SqlDataAdapter


        Dim strSelectData As String = String.Empty 'stores the SQL query
        Dim strHostString As String = String.Empty
        ' Each server becomes a quoted UNC host with embedded quotes doubled. For example, servers
        ' srv1 and o'neil give '\\srv1','\\o''neil', with a trailing comma that is removed next.
        For Each serverName As String In Servernames
            strHostString += "'\\" & Replace(serverName, "'", "''") & "',"
        Next
        ' With no servers the string stays empty and nothing is trimmed.
        If mGlob.ISEmpty(strHostString) = False Then
            strHostString = VB.Left(strHostString, VB.Len(strHostString) - 1)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' strFilter goes into the IN clause unchanged, so the caller must pass an already
            ' quoted, comma-separated list of account types.
            If mGlob.ISEmpty(strFilter) Then
                ' Only the filtered form adds an ORDER BY on account name, so unfiltered rows come
                ' back in backend order.
                strSelectData = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strHostString & ")"
            Else
                strSelectData = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & strHostString & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If mGlob.ISEmpty(strFilter) Then
                ' The database name is bracket-escaped by doubling "]" and used as a three-part
                ' qualifier, and the table name is prefixed with the configured SQL table prefix.
                strSelectData = "Select distinct [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblAllAccounts] where [ServerName] in ( " & strHostString & ")"
            Else
                strSelectData = "Select distinct [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblAllAccounts] where [ServerName] in (" & strHostString & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If
        ' The grid is unbound first, so it shows nothing when the backend matches neither case or
        ' the connection cannot be opened.
        objOLEDBConnection = Nothing
        objOLEdbDataAdapter = Nothing
        objSQLConnection = Nothing
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' For Access, strDBName is what opens the connection. The SQL Server branch below
            ' passes an empty string and names the database inside the query instead.
            If ReportHelpers.OpenOLEDBConnection(objOLEDBConnection, strDBName) = True Then
                objOLEdbDataAdapter = New OleDbDataAdapter(strSelectData, objOLEDBConnection)

                objDataset = New DataSet
                objOLEdbDataAdapter.Fill(objDataset, "ResultTable")
                objgrdview.DataSource = objDataset.Tables("ResultTable")
            End If
            ' Close is called whether or not the open succeeded.
            ReportHelpers.CloseOLEDBConnection(objOLEDBConnection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If ReportHelpers.OpenSQLConnection(objSQLConnection, "") = True Then
                objSqlDataAdapter = New SqlClient.SqlDataAdapter(strSelectData, objSQLConnection)
                objDataset = New DataSet
                objSqlDataAdapter.Fill(objDataset, "ResultTable")
                objgrdview.DataSource = objDataset.Tables("ResultTable")
                objSqlDataAdapter = Nothing
            End If
            ReportHelpers.CloseSQLConnection(objSQLConnection, False)
        End If


    End Sub


    ''' <summary>
    ''' Validates the trimmed text in _txtServerName as an account name, adds it in lowercase to
    ''' UserGrid unless it is already listed, and then refreshes the remove, cancel and other
    ''' account-list buttons.
    ''' </summary>
    Private Sub AddAccountClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdShowHelp.Click
        Dim blnValid As Boolean
        Dim strAccount As String

        Dim strName As String = String.Empty



        strAccount = Trim(_txtServerName.Text)


        ' blnValid starts False, so empty input falls through to the invalid-format message.
        If Not String.IsNullOrEmpty(strAccount) Then
            blnValid = ReportHelpers.IsValidAccountNameForPermissionReport(strAccount)
        End If
        If blnValid = True Then
            ' The duplicate check is made before the row is added, so an existing entry produces a
            ' message and leaves the text box unchanged.
            If ReportHelpers.ListItemPresentBR(UserGrid, strAccount) = False Then
                UserGrid.Rows.Add(LCase(strAccount))

                _txtServerName.Text = String.Empty

            Else

                MessageBox.Show(mGlob.Quotes(strAccount) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
        Else

            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
        ' The remove button follows the row count. Clearing the selection on the first row leaves
        ' no row highlighted after an add.
        If UserGrid.Rows.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
            UserGrid.Rows(0).Selected = False
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If
        If _txtServerName.Enabled Then
            Me._txtServerName.Focus()
        End If

        'Enable or disable command buttons
        UpdateAccountListButtons()

        ' Cancel is enabled only while at least one account is listed.
        cmdCancel.Enabled = UserGrid.Rows.Count > 0
    End Sub

    ''' <summary>
    ''' Shows the account-name format hint as a tooltip anchored to the account text box.
    ''' </summary>
    Private Sub ShowAccountNameTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdApplyPermissions.Click
        Call ShowToolTip("Enter user or group account names for which you" & vbCrLf _
         & "would like to view permissions on files/folders. " & vbCrLf _
        & vbCrLf _
         & "Example. " & vbCrLf _
        & "For Builtin account, BUILTIN\Administrators" & vbCrLf _
        & "For domain account, <Domain Name>\<Account Name>" & vbCrLf _
        & "For WellKnown SID, <Account Name>" & vbCrLf _
        & "For Local account, <Server Name>\<Account Name>", _txtServerName, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Reconfigures the shared ToolTipHints component on every call, so the title and icon of the
    ''' last call win. The hint is displayed for 10000 ms, which is 10 seconds.
    ''' </summary>
    Private Sub ShowToolTip(ByVal message As String, ByRef ctrl As IWin32Window, Optional ByVal titleText As String = "", Optional ByRef ParentToolTipIcon As ToolTipIcon = ToolTipIcon.None)
        With ToolTipHints
            .ToolTipTitle = titleText
            .ToolTipIcon = ParentToolTipIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(message, ctrl, 10000)
        End With
    End Sub


    ''' <summary>
    ''' Any mouse press on the form itself removes the active hint.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        ToolTipHints.RemoveAll()
    End Sub

    ''' <summary>
    ''' Pressing Enter in the account box runs the same add logic as the button, passing
    ''' _cmdShowHelp as the sender.
    ''' </summary>
    Private Sub AccountKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _txtServerName.KeyDown
        If e.KeyValue = System.Windows.Forms.Keys.Return Then
            AddAccountClick(_cmdShowHelp, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Clicking into the account box also dismisses any visible hint.
    ''' </summary>
    Private Sub ClearToolTipsOnMouse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _txtServerName.MouseDown
        ToolTipHints.RemoveAll()
    End Sub

    ''' <summary>
    ''' Asks ReportHelpers to create an account profile for CmbAccountType. Any exception is
    ''' discarded with no log entry.
    ''' </summary>
    Private Sub CreateProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdSkip.Click
        Try

            ReportHelpers.CreateAccountProfile(CmbAccountType)


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Does anything only when RadioOptionThree is checked and the combo has items; otherwise
    ''' cmdCancel keeps its current state.
    ''' </summary>
    Private Sub UpdateCancelState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbAccountType.SelectedIndexChanged

        If RadioOptionThree.Checked = True Then
            If CmbAccountType.Items.Count > 0 Then
                ' Only applies in option three. Cancel is disabled while the placeholder profile
                ' or an empty entry is selected.
                If CmbAccountType.SelectedItem.ToString = "--Select a Profile--" Or CmbAccountType.SelectedItem.ToString = "" Then
                    cmdCancel.Enabled = False
                Else
                    cmdCancel.Enabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits the profile currently selected in CmbAccountType, identified by its display text.
    ''' </summary>
    Private Sub EditProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdRetry.Click
        Dim strProfileName As String = String.Empty
        Dim strSelectedProfile As String = String.Empty
        Try

            ' A SelectedIndex of -1 means nothing is selected, so no edit is attempted.
            If CmbAccountType.Items.Count > 0 AndAlso CmbAccountType.SelectedIndex >= 0 Then

                ' Entries whose item data is -1 are never passed to the editor.
                If VB6.GetItemData(CmbAccountType, CmbAccountType.SelectedIndex) <> -1 Then
                    strSelectedProfile = VB6.GetItemString(CmbAccountType, CmbAccountType.SelectedIndex)
                    ReportHelpers.EditAccountProfile(strSelectedProfile)



                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdEditAccountProf_Click")
        End Try


    End Sub

    ''' <summary>
    ''' Adds one grid row per dictionary key that is not already listed. From each key's list,
    ''' element 0 goes into column 1 and element 1 goes into the row's Tag, so every list needs at
    ''' least two entries. A shorter list throws, which is logged and ends the loop early.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim objGrid As DataGridView
        Try
            If dctUserAccounts.Keys.Count > 0 Then
                For Each users As String In dctUserAccounts.Keys
                    Dim idxItem As Integer
                    Dim lstUserAccounts As New List(Of String)
                    dctUserAccounts.TryGetValue(users, lstUserAccounts)

                    ' Accounts already in the grid are skipped, so reloading a profile does not
                    ' duplicate rows.
                    If ReportHelpers.ListItemPresentBR(objListView, users) = False Then
                        ' When called from a worker thread, the row is added on the grid's UI
                        ' thread. Invoke waits for completion, so idxItem is set before the next
                        ' key is processed.
                        If objListView.InvokeRequired Then
                            ' A local copy is needed because Visual Basic does not allow a ByRef
                            ' parameter to be used inside a lambda.
                            objGrid = objListView
                            objListView.Invoke(New MethodInvoker(Sub()
                                                                     'add a new row in the grid
                                                                     idxItem = objGrid.Rows.Add()
                                                                     objGrid.Rows(idxItem).Cells(0).Value = users

                                                                     objGrid.Rows(idxItem).Cells(1).Value = lstUserAccounts.Item(0).ToString
                                                                     ' Column 2 holds a "Remove" label styled like a
                                                                     ' link, in blue underlined Tahoma at 9 points.
                                                                     objGrid.Rows(idxItem).Cells(2).Value = "Remove"
                                                                     objGrid.Rows(idxItem).Cells(2).Style.ForeColor = Color.Blue
                                                                     objGrid.Rows(idxItem).Cells(2).Style.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Underline)

                                                                     objGrid.Rows(idxItem).Tag = lstUserAccounts.Item(1).ToString
                                                                 End Sub))
                        Else
                            'add a new row in the grid
                            idxItem = objListView.Rows.Add()
                            objListView.Rows(idxItem).Cells(0).Value = users

                            objListView.Rows(idxItem).Cells(1).Value = lstUserAccounts.Item(0).ToString
                            objListView.Rows(idxItem).Cells(2).Value = "Remove"
                            objListView.Rows(idxItem).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows(idxItem).Cells(2).Style.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Underline)

                            objListView.Rows(idxItem).Tag = lstUserAccounts.Item(1).ToString
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddAccountFromProfile")
        End Try
    End Sub


    ''' <summary>
    ''' It adds the servername and shared folder path to the reporting table which
    ''' will be used in creating the selected server and shared folder report
    ''' </summary>
    ''' <param name="objTreeview"></param>
    ''' <param name="ReportId"></param>
    ''' <param name="dctSharedFolderDetails"></param>
    ''' <param name="strSQLDatabaseName"></param>
    ''' <remarks></remarks>
    Private Sub SaveSharedFolderEntries(ByRef objTreeview As DataGridView, ByRef ReportId As String, ByRef dctSharedFolderDetails As Collection, ByRef strSQLDatabaseName As String)
        ' Errors do not stop the loop. A row whose lookup or insert fails is simply not written.
        On Error Resume Next
        Dim blnIsEnumerateShare As Boolean
        Dim cnt As Short
        Dim cnUserProfiles As Object = Nothing
        Dim objsharedFolderDetails As SharedFolderInfo
        Dim rsSharedfolderList As Object = Nothing
        Dim strf As String()
        Dim strDomainName As String = String.Empty
        Dim strComputerName As String
        ' Deletes any earlier rows for this ReportId first, so rerunning a report replaces its
        ' folder list rather than appending to it.
        ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "BRtblSharedFoldersList]", strSQLDatabaseName, "[ReportID] = " & mGlob.Quotes(ReportId))
        If ReportHelpers.OpenDBConnectionEx(cnUserProfiles, strSQLDatabaseName) Then
            ' The 1=2 condition returns no rows but gives a recordset with the table's columns,
            ' which is then used only to append new rows.
            If mGlob.OpenRecordsetEx(cnUserProfiles, rsSharedfolderList, "Select * from [" & ADConnectionManager.GetSQLTablesName & "BRtblSharedFoldersList] where 1=2") = True Then
                For cnt = 0 To objTreeview.Rows.Count - 1

                    ' The placeholder prompt row is not a real entry.
                    If objTreeview.Rows(cnt).Cells(0).Value = "Click here to add server or shared folder" Then
                        Continue For
                    End If

                    ' Removes the " (All Shares)" suffix and writes the stripped text back into
                    ' the grid cell. For example, "srv1 (All Shares)" splits at "(" into "srv1 ",
                    ' which trims to "srv1".
                    If objTreeview.Rows(cnt).Cells(0).Value.Contains(" (All Shares)") Then
                        strf = objTreeview.Rows(cnt).Cells(0).Value.Split("(")
                        objTreeview.Rows(cnt).Cells(0).Value = strf(0).Trim()
                    End If

                    ' Clearing Err makes the check below reflect only the collection lookup. A
                    ' value with no matching key raises an error, so that row is skipped.
                    Err.Clear()

                    objsharedFolderDetails = DirectCast(dctSharedFolderDetails(objTreeview.Rows(cnt).Cells(0).Value), SharedFolderInfo)

                    If Err.Number = 0 Then

                        'Insert folder name details in the database

                        rsSharedfolderList.AddNew()
                        blnIsEnumerateShare = False
                        ' For a UNC path, the computer name is the text between the leading "\\"
                        ' and the next "\". For "\\srv1\share", InStr from position 3 finds "\" at
                        ' 7, and Mid(value, 3, 4) gives "srv1". Anything else is treated as a bare
                        ' host whose shares are to be enumerated.
                        If mGlob.GetComputerNameFromUncPath(objTreeview.Rows(cnt).Cells(0).Value, strComputerName) Then
                            strComputerName = VB.Mid(objTreeview.Rows(cnt).Cells(0).Value, 3, VB.InStr(3, objTreeview.Rows(cnt).Cells(0).Value, "\") - 3)
                        Else
                            strComputerName = objTreeview.Rows(cnt).Cells(0).Value
                            blnIsEnumerateShare = True

                        End If

                        ' The domain comes from the row's Tag, with the literal marker sequence
                        ' removed.
                        strDomainName = CStr(objTreeview.Rows(cnt).Tag)
                        strDomainName = strDomainName.Replace("*$^&@", "")
                        rsSharedfolderList("ServerName") = strComputerName
                        rsSharedfolderList("Folder Path") = objTreeview.Rows(cnt).Cells(0).Value
                        rsSharedfolderList("Include subFolders") = objsharedFolderDetails.IncludeSubFolders
                        rsSharedfolderList("Folder Level") = objsharedFolderDetails.SubFolderLevel
                        rsSharedfolderList("ReportID") = ReportId
                        rsSharedfolderList("DomainName") = strDomainName
                        rsSharedfolderList("IsEnumerateShare") = blnIsEnumerateShare

                        ' Each row is committed as soon as it is filled.
                        rsSharedfolderList.Update()

                    End If
                Next
                ReportHelpers.CloseRecordsetEx(rsSharedfolderList)
            End If

            ReportHelpers.CloseDBConnectionEx(cnUserProfiles)
        End If

    End Sub


    ''' <summary>
    ''' Has no body; raising it does nothing.
    ''' </summary>
    Private Sub OnEmptyEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub OnPanelPaint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles frUserListServerSelection.Paint

    End Sub

    ''' <summary>
    ''' Refills the server tree only when forest domain enumeration reports success.
    ''' </summary>
    Private Sub AddDomainClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdReset.Click

        Try
            If ADConnectionManager.EnumerateDomainsInForest() Then
                ReportHelpers.FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdAddDomain_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Gets binding options and then refills the server tree. It passes True as the last fill
    ''' argument, where the domain handler passes False.
    ''' </summary>
    Private Sub AddServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolBarMain.Click
        Try

            Dim strServerName As String = ""
            Dim blnIncludeSubFolders As Boolean = False
            ADConnectionManager.GetBindingOptions(strServerName, blnIncludeSubFolders, Nothing, True)
            ReportHelpers.FillTreeWithDomains(tvwUserListServers, False, False, "computers", True)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "tsAdd_Click")
        End Try
    End Sub

    Private Sub OnTreePaint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles frFolders.Paint

    End Sub

    ''' <summary>
    ''' Enumerates the treeview elements and validates the number of nodes selected.
    ''' </summary>
    ''' <param name="objTreeview"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        Dim blnHasInvalidSelection As Boolean
        ' On an error the handler below logs it, and the function returns its default of False.
        On Error GoTo ErrorHandler

        Dim blnIsServerSelected As Boolean
        blnIsServerSelected = False
        Dim blnIsShareSelected As Boolean = False
        Dim myDictionary As New Dictionary(Of String, String)
        Dim strHostName As String
        Dim currentChildNode As TreeNode
        Dim strShareName As String = String.Empty

        ' A missing or empty tree returns the default False.
        If objTreeview IsNot Nothing AndAlso objTreeview.Nodes.Count > 0 Then
            ' With a root node, the walk starts at the first child of the second top-level node,
            ' which therefore must exist. Otherwise it starts at the first top-level node.
            If blnHasRootNode Then
                currentChildNode = objTreeview.Nodes(1).FirstNode
            Else
                currentChildNode = objTreeview.Nodes(0)
            End If

            If currentChildNode IsNot Nothing Then
                Do While currentChildNode IsNot Nothing
                    Dim ChildNode As TreeNode
                    ChildNode = currentChildNode.FirstNode
                    ' Children are scanned only when the node's first child does not use the
                    ' "torch" image.
                    If ChildNode.ImageKey <> "torch" Then

                        Do While ChildNode IsNot Nothing

                            blnIsShareSelected = False

                            ' Selection means the Checked state when the tree shows check boxes;
                            ' otherwise it means the node uses the "checked" image.
                            If objTreeview.CheckBoxes Then
                                blnIsShareSelected = ChildNode.Checked
                            Else
                                blnIsShareSelected = IIf(ChildNode.ImageKey = "checked", True, False)
                            End If
                            If blnIsShareSelected Then

                                If ChildNode.Parent IsNot Nothing Then

                                    strHostName = ChildNode.Parent.Text
                                    strShareName = ChildNode.Text

                                End If
                            End If


                            ChildNode = ChildNode.NextNode
                        Loop

                    End If

                    ' The host node is tested for selection the same way as its children.
                    blnIsServerSelected = False

                    If objTreeview.CheckBoxes Then
                        blnIsServerSelected = currentChildNode.Checked
                    Else
                        blnIsServerSelected = IIf(currentChildNode.ImageKey = "checked", True, False)
                    End If

                    If blnIsServerSelected Then

                        strHostName = currentChildNode.Text

                    End If
                    currentChildNode = currentChildNode.NextNode
                Loop
                If blnHasInvalidSelection = False Then
                    EnumerateAndValidateHostSelection = True
                Else
                    EnumerateAndValidateHostSelection = False
                End If

            End If

        End If
        Exit Function

' Errors are logged under this function's name.
ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "EnumerateAndValidateHostSelection")
    End Function


    ''' <summary>
    ''' Walks every top-level node and all of its descendants, and records checked computer nodes in
    ''' SelectedComputers as computer name mapped to parent node text.
    ''' </summary>
    Public Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))

        Try
            Dim CurrentNode As TreeNode

            For Each CurrentNode In tvwItems.Nodes
                ' A checked top-level node is reported here and again inside SearchSubNodes; the
                ' ContainsKey test stops the second report from adding a duplicate.
                If CurrentNode.Checked = True Then
                    AddSelecetedPermisisonstoDictionary(CurrentNode, SelectedComputers)
                End If

                SearchSubNodes(CurrentNode, SelectedComputers)
            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "CollectSelectedEvalServers")
        End Try

    End Sub

    ''' <summary>
    ''' Records a node only when its selected image key equals "greencomputer", ignoring case.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        ' Adding computer names to the shared folder permission vista compliant collection dictonary 
        Dim computerName As String = String.Empty
        Dim ImageType As String = String.Empty
        Dim DomainName As String = String.Empty
        Try


            ImageType = CurrentNode.SelectedImageKey

            If String.Equals("greencomputer", ImageType, StringComparison.InvariantCultureIgnoreCase) Then
                computerName = CurrentNode.Text
                ' A top-level computer node has no parent, so its domain stays empty.
                If CurrentNode.Parent IsNot Nothing Then
                    DomainName = CurrentNode.Parent.Text
                End If
                ' The first domain recorded for a computer name is kept, and later hits with the
                ' same name are ignored.
                If Not SelectedComputers.ContainsKey(computerName) Then
                    SelectedComputers.Add(computerName, DomainName)
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddSelecetedPermisisonstoList")
        End Try

    End Sub


    ''' <summary>
    ''' Depth-first recursion. Each checked child is reported both in this loop and again at the
    ''' start of its own recursive call, which relies on the duplicate guard in the add method.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))

        Dim node As TreeNode
        Try
            ' Collecting shared folder permissions details from the local and remote computers.
            If PresentNode.Checked = True Then
                AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If
            If PresentNode.Nodes.Count > 0 Then

                For Each node In PresentNode.Nodes
                    If node.Checked = True Then
                        AddSelecetedPermisisonstoDictionary(node, SelectedComputers)
                    End If
                    SearchSubNodes(node, SelectedComputers)
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "SearchSubNodes")
        End Try

    End Sub

    ''' <summary>
    ''' Scans only the top-level nodes of tvwSharedFolderListServers for an exact text match and
    ''' acts on the first match only. The tree must have at least one node, because Item(0) is read
    ''' unconditionally.
    ''' </summary>
    Private Sub SelectServerNode(ByRef strSharedFolderName As String, Optional ByRef blnCheckOption As Boolean = False)

        Dim pnode As TreeNode
        'Traverse only the host nodes.
        Dim blnFoundSharedFolder As Boolean
        pnode = tvwSharedFolderListServers.Nodes.Item(0)
        blnFoundSharedFolder = True

        Do While blnFoundSharedFolder And Not pnode Is Nothing

            If pnode.Text = strSharedFolderName Then

                If blnCheckOption = False Then

                    pnode.Expand()

                Else
                    ' Unchecking before checking makes the node pass through an unchecked state,
                    ' so a change to checked happens even if it was already checked.
                    pnode.Checked = False
                    pnode.Checked = True
                    ' Runs the tree's click handling for the node as if it had been clicked, with
                    ' no mouse button.
                    OnSharedFolderTreeNodeClick(tvwSharedFolderListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(pnode, MouseButtons.None, 0, 0, 0))
                End If

                blnFoundSharedFolder = False
            End If
            pnode = pnode.NextNode
        Loop


    End Sub

    ''' <summary>
    ''' Opens the account loading dialog and, on OK, collects users from whichever of its trees is
    ''' on the active tab.
    ''' </summary>
    Private Sub LoadDomainAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdRefresh.Click

        Dim resultDialog As New DialogResult 'container to store the result of the dialogbox

        Dim objAccLoadDlg As New frmAccLoadDlg

        Try
            resultDialog = objAccLoadDlg.ShowDialog()
            If resultDialog = DialogResult.OK Then

                ' Tab 0 selects the server tree; any other tab selects the scan profiles tree.
                CollectSelectedUsers(IIf(objAccLoadDlg.FileServerTabs.SelectedIndex = 0, objAccLoadDlg.tvwUserListServers, objAccLoadDlg.ScanProfilesTree), False, False)

            End If
            ' The dialog is disposed whether or not OK was chosen, before the button states are
            ' refreshed.
            objAccLoadDlg.Dispose()
            objAccLoadDlg = Nothing
            UpdateAccountListButtons()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdLoadDomainAccounts_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Reads selected servers from the tree only when RadioOptionTwo is checked, and refreshes the
    ''' account-list buttons in every case.
    ''' </summary>
    Private Sub SelectServersClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If RadioOptionTwo.Checked Then

                GetSelectedServers(tvwUserListServers)
            End If
            UpdateAccountListButtons()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdLoadDomainAccounts_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Records the cancel request in _cancelRequested; nothing in this handler stops work directly.
    ''' </summary>
    Private Sub OnProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        _cancelRequested = True
    End Sub
    ''' <summary>
    ''' The Try block is empty, so a call has no effect.
    ''' </summary>
    Public Sub AddAllItems()
        Try


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddAllItems")
        End Try
    End Sub

End Class
End Namespace
