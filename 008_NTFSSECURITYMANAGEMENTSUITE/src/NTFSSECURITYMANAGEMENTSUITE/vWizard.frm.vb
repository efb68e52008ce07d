' Backs the share and account selection steps of a wizard form. SearchSharesSubNodes walks the
' selection tree recursively, putting share nodes into the SharedFolders collection and checked
' ones into FolderGridView through AddSharedFolderRow. A change of saved profile loads that
' profile's shares into _profileShares and then asks objStatusUpdater to start "AddProfileShares".
' OnProcessStart receives every such request by name and runs the matching grid update.
' AddAllWksAccountsListToListView reads one server's enumerated accounts from an Access or SQL
' Server back end into AccountGridView, skipping accounts already listed.
Imports System.ComponentModel
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSVWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created anew for each import, with this form as its data collector, so the dialog drives the
    ''' import work against this form.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As NtfsSecurityReports.ProgressDialogController
    ''' <summary>
    ''' Recursive walk. blnCollect controls only the gathering into SharedFolders, and
    ''' blnIsCancelled controls only the adding of grid rows, so a cancelled walk can still collect.
    ''' Each child is handled in the loop below and then handled again as PresentNode by the
    ''' recursive call. Duplicates are prevented by the key check on SharedFolders and by
    ''' AddSharedFolderRow skipping paths already in the grid.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim pNode As TreeNode
        Dim strPresentNode As String = String.Empty
        Dim strNodeTag As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim sharefolderInfo As SharedFolderInfo
        Dim SharesDomainWrapperList As New List(Of ShareDomainWrapper)
        Try
            'Remember the path here
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strNodeTag = PresentNode.Tag
                If blnCollect AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                    sharefolderInfo = New SharedFolderInfo()
                    sharefolderInfo.SharedFolderName = PresentNode.Text
                    blnIncludeSubFolder = sharefolderInfo.IncludeSubFolders
                    intSubFolderLevel = sharefolderInfo.SubFolderLevel
                    ' The key is the lower-cased node text, so "\\A\Data" and "\\a\data" become
                    ' one entry and the first one seen is kept.
                    If SharedFolders.Contains((LCase(PresentNode.Text))) = False Then
                        SharedFolders.Add(sharefolderInfo, (LCase(PresentNode.Text)))
                    End If
                    sharefolderInfo = Nothing
                End If
            End If

            ' strPresentNode stays empty unless the node is checked and not a server, and then
            ' neither branch below runs.
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strPresentNode = PresentNode.Tag
            End If

            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strPresentNode) AndAlso strPresentNode.StartsWith("*$^&@") Then
                ' When the grandparent is a WKC, DC or SERVER grouping node, the tree has one more
                ' level, so the server text comes from the great-grandparent. For share → parent →
                ' "DC" node → domain node, the domain node's text becomes the row Tag; otherwise
                ' the grandparent's text is used.
                If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" _
                    Or PresentNode.Parent.Parent.Tag = "SERVER" Then
                    Call AddSharedFolderRow(FolderGridView, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    Call AddSharedFolderRow(FolderGridView, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strPresentNode) AndAlso PresentNode.Tag = "ShareList" Then
                Call NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(PresentNode.Text, SharesDomainWrapperList)
                _profileShares = SharesDomainWrapperList
                Call AddSharesFromProfile(FolderGridView, SharesDomainWrapperList)
            End If

            'Loop through each child node
            If PresentNode.Nodes.Count > 0 Then
                For Each pNode In PresentNode.Nodes
                    If Not pNode Is Nothing Then
                        strNodeTag = String.Empty
                        strNodeTag = pNode.Tag
                        'Remember the path here
                        If blnCollect AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                            sharefolderInfo = New SharedFolderInfo()
                            sharefolderInfo.SharedFolderName = pNode.Text
                            blnIncludeSubFolder = sharefolderInfo.IncludeSubFolders
                            intSubFolderLevel = sharefolderInfo.SubFolderLevel
                            If SharedFolders.Contains((LCase(pNode.Text))) = False Then
                                SharedFolders.Add(sharefolderInfo, (LCase(pNode.Text)))
                            End If
                            sharefolderInfo = Nothing
                        ElseIf blnCollect AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso pNode.Tag = "scanserver" Then
                            sharefolderInfo = New SharedFolderInfo()
                            sharefolderInfo.SharedFolderName = pNode.Text
                            blnIncludeSubFolder = sharefolderInfo.IncludeSubFolders
                            intSubFolderLevel = sharefolderInfo.SubFolderLevel
                            If SharedFolders.Contains((LCase(pNode.Text))) = False Then
                                SharedFolders.Add(sharefolderInfo, (LCase(pNode.Text)))
                            End If
                            sharefolderInfo = Nothing
                        End If

                        strPresentNode = String.Empty
                        ' Only checked children add grid rows. Share children take their server
                        ' text from the same grandparent rule used above.
                        If pNode.ImageKey = "checked1" And Not (pNode.Tag = "server" Or pNode.Tag = "scanserver") Then
                            strPresentNode = pNode.Tag
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strPresentNode) AndAlso strPresentNode.StartsWith("*$^&@") Then
                                If pNode.Parent.Parent.Tag = "WKC" Or pNode.Parent.Parent.Tag = "DC" _
                                    Or pNode.Parent.Parent.Tag = "SERVER" Then
                                    Call AddSharedFolderRow(FolderGridView, pNode.Text, pNode.Parent.Parent.Parent.Text)
                                Else
                                    Call AddSharedFolderRow(FolderGridView, pNode.Text, pNode.Parent.Parent.Text)
                                End If
                            End If
                        ElseIf pNode.ImageKey = "checked1" And pNode.Tag = "scanserver" Then
                            strPresentNode = pNode.Tag
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strPresentNode) Then
                                Call AddSharedFolderRow(FolderGridView, pNode.Text, pNode.Parent.Text)
                            End If
                        End If
                    End If
                    'Repeat the procedure until all nodes have been searched
                    SearchSharesSubNodes(pNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' An exception ends the walk at this level. The remaining siblings are skipped, and
            ' the error is only logged.
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Add the Shared Folders to the WorkArea Listview
    ''' </summary>
    Private Sub AddSharedFolderRow(ByRef lvwwizard As DataGridView, ByRef sUNCPath As String, ByVal PresentServer As String)
        Dim intNewRowNumber As Integer
        Dim strcomputer As String
        Dim strDescrip As String = String.Empty
        Dim blnIncludeSubFolder As Boolean
        Dim intSubFolderLevel As Short
        Dim lngCount() As String
        Dim sharefolderInfo As SharedFolderInfo
        Dim dgvTarget As DataGridView
        Dim strTargetPath As String
        Try
            'Check to see if we have the item in the list already
            strcomputer = String.Empty
            strDescrip = String.Empty
            If Not lvwwizard Is Nothing Then
                Err.Clear()
                If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(lvwwizard, sUNCPath) Then
                    If lngCount Is Nothing Then
                        Err.Clear()
                        sharefolderInfo = New SharedFolderInfo()
                        sharefolderInfo.SharedFolderName = sUNCPath
                        blnIncludeSubFolder = sharefolderInfo.IncludeSubFolders
                        intSubFolderLevel = sharefolderInfo.SubFolderLevel
                        ' When the helper can read a computer name from the path, the description
                        ' stays empty. Otherwise the whole value is treated as the computer, and
                        ' the cell reads, for example, "X (All Shares)" for a value X.
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(sUNCPath, strcomputer) = False Then
                            strcomputer = sUNCPath
                            strDescrip = " (All Shares)"
                        Else
                            strDescrip = ""
                        End If
                        sharefolderInfo = Nothing
                        ' Calls made from the status updater's process thread must marshal to the
                        ' grid's thread. dgvTarget and strTargetPath are copies because Visual
                        ' Basic does not allow ByRef parameters to be captured in a lambda.
                        If lvwwizard.InvokeRequired Then
                            dgvTarget = lvwwizard
                            strTargetPath = sUNCPath
                            lvwwizard.Invoke(New MethodInvoker(Sub()
                                                                   ' Rows.Add returns the new row's index, and every
                                                                   ' cell assignment below uses that index.
                                                                   intNewRowNumber = dgvTarget.Rows.Add()
                                                                   dgvTarget.Rows(intNewRowNumber).Cells(0).Value = String.Concat(strTargetPath, strDescrip)
                                                                   dgvTarget.Rows(intNewRowNumber).Cells(1).Value = blnIncludeSubFolder
                                                                   dgvTarget.Rows(intNewRowNumber).Cells(2).Value = "All"
                                                                   dgvTarget.Rows(intNewRowNumber).Cells(3).Value = "Edit..."
                                                                   dgvTarget.Rows(intNewRowNumber).Cells(4).Value = "Remove"
                                                                   dgvTarget.Rows(intNewRowNumber).Cells(3).Style.ForeColor = Color.Blue
                                                                   dgvTarget.Rows(intNewRowNumber).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                   dgvTarget.Rows(intNewRowNumber).Cells(4).Style.ForeColor = Color.Blue
                                                                   dgvTarget.Rows(intNewRowNumber).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                   dgvTarget.Rows(intNewRowNumber).Tag = PresentServer
                                                               End Sub))
                        Else
                            intNewRowNumber = lvwwizard.Rows.Add()
                            lvwwizard.Rows(intNewRowNumber).Cells(0).Value = String.Concat(sUNCPath, strDescrip)
                            lvwwizard.Rows(intNewRowNumber).Cells(1).Value = blnIncludeSubFolder
                            lvwwizard.Rows(intNewRowNumber).Cells(2).Value = "All"
                            lvwwizard.Rows(intNewRowNumber).Cells(3).Value = "Edit..."
                            lvwwizard.Rows(intNewRowNumber).Cells(4).Value = "Remove"
                            lvwwizard.Rows(intNewRowNumber).Cells(3).Style.ForeColor = Color.Blue
                            lvwwizard.Rows(intNewRowNumber).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            lvwwizard.Rows(intNewRowNumber).Cells(4).Style.ForeColor = Color.Blue
                            lvwwizard.Rows(intNewRowNumber).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            lvwwizard.Rows(intNewRowNumber).Tag = PresentServer
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ' The log entry names the routine "AddCollectedSharedFolderToListview", so search the
            ' logs under that label.
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a .txt or .csv file through the main form's open dialog and then shows a
    ''' progress dialog. That dialog's controller works with this form and the stored
    ''' _importFilePath.
    ''' </summary>
    Private Sub ImportFolderPathsFromFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo ERR_HANDLER
        MainForm.dlgOpenFile.FileName = ""
        MainForm.dlgOpenFile.Filter = "Text And CSV Documents (*.txt,*.csv)| *.txt;*.csv"
        ' Cleared first, so cancelling the file dialog leaves it empty and no import dialog is
        ' shown.
        _importFilePath = String.Empty
        If MainForm.dlgOpenFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            _importFilePath = MainForm.dlgOpenFile.FileName
        End If

        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(_importFilePath) Then
            mobjProcessingDialog = New NtfsSecurityReports.ProgressDialogController()
            mobjProcessingDialog.DialogCaption = "Importing..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = ProgressDialog
            mobjProcessingDialog.ShowDialog()
        End If
        Exit Sub
ERR_HANDLER:
        Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "cmdImportFolderUNCPathFromFile_Click")
    End Sub
    ''' <summary>
    ''' Ignores the "--Select a Profile--" placeholder and empty text. The saved shares are read
    ''' here on the UI thread, but the grid rows are added by OnProcessStart under the
    ''' "AddProfileShares" process.
    ''' </summary>
    Private Sub OnSavedProfileChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportTypeComboBox.SelectedIndexChanged
        Dim SharesDomainWrapperList As New List(Of ShareDomainWrapper)
        Try
            If ReportTypeComboBox.Items.Count > 0 AndAlso ReportTypeComboBox.Text.ToString() <> "--Select a Profile--" AndAlso ReportTypeComboBox.Text.ToString() <> "" Then
                Call NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(ReportTypeComboBox.Text, SharesDomainWrapperList)
                _profileShares = SharesDomainWrapperList
                objStatusUpdater.StartProcess(Nothing, "AddProfileShares", Nothing)
            End If
            ' Button states are refreshed on every selection change, including the placeholder.
            Call UpdateButtonStates()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "cboSavedUserProfiiles")
        End Try
    End Sub

#Region "Status Update events implemented to update the  status of the current operation."
    ''' <summary>
    ''' Left empty, because OnProcessStart turns off cancelling for every process it runs.
    ''' </summary>
    Private Sub OnProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
    End Sub
    ''' <summary>
    ''' Dispatches on e.ProcessName. The marquee style is used because no process here reports a
    ''' known total up front, and CanCancel is disabled before any work starts.
    ''' </summary>
    Private Sub OnProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart

        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Dim iCount As Integer = 0
        Dim usercounter As Integer
        Dim strDomainName As String
        Dim lvwDomainNames As List(Of String)
        Dim strComplete As String
        Dim kvp As KeyValuePair(Of String, List(Of String))
        Try
            Select Case e.ProcessName
                Case Is = "AddItems"

                    Call AddAllItems()

                Case Is = "AddAllDCAccounts"
                    For Each strDomainName In SelectedDC.Keys
                        ' IIf evaluates both arguments, so both DbName and SingleSQLDbName are
                        ' called each time, and the result matching the back end is passed on.
                        Call AddDCAllAccountsListToListView(strDomainName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
                    For Each strDomainName In Me.SelectedWk.Keys
                        Call AddAllWksAccountsListToListView(strDomainName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next

                Case Is = "AddProfileShares"
                    Call AddSharesFromProfile(FolderGridView, _profileShares)

                Case Is = "CollectSelectedShares"
                    If IsNothing(SharedFolders) Then
                        SharedFolders = New Collection
                    End If
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares....")
                    ' The third argument is True only while SharedFolders is empty, so the shares
                    ' are gathered once and later runs only rebuild the grid rows.
                    Call CollectSelectedShares(SelectionTree, False, IIf(SharedFolders.Count = 0, True, False))
                Case Is = "CollectSelectedUsers"
                    ' Cleared on each run, so the "x of n" counts below reflect only the current
                    ' selection.
                    If IsNothing(CollectedNodes) Then
                        CollectedNodes = New Dictionary(Of String, List(Of String))
                    Else
                        CollectedNodes.Clear()
                    End If
                    Call CollectSelectedUsers1(SelectionTree, False, False)
                    If CollectedNodes.Count > 0 Then
                        strComplete = ""
                        usercounter = CollectedNodes.Count()

                        For Each kvp In CollectedNodes
                            iCount = iCount + 1
                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & iCount & " of " & usercounter)
                            lvwDomainNames = kvp.Value
                            strComplete = kvp.Key
                            ' Each value list must hold at least two entries, because entries 0
                            ' and 1 are passed on. With 10 collected keys, the status text goes
                            ' from "Adding user or group accounts 1 of 10" to "10 of 10".
                            Call AddCollectedUsersToListview(AccountGridView, kvp.Key, lvwDomainNames(0).ToString(), lvwDomainNames(1).ToString())
                        Next
                    End If
            End Select
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "objStatusUpdater_ProcessStart")
        End Try
    End Sub

#End Region

#Region "Add Computer DC All user accounts to list view functions "
    ''' <summary>
    ''' With On Error Resume Next, a failing statement is skipped rather than stopping the routine,
    ''' so a failed query just leaves the grid unchanged. The server filter is "\\" followed by
    ''' ServerName, so "WS1" matches rows whose ServerName is \\WS1. Under SQL Server, the table
    ''' name gets the prefix from GetSQLTablesName and is qualified with strDBName.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim rs As Object
        Dim strAccountName As String
        Dim strSQL As String = String.Empty
        Dim conn As Object
        conn = Nothing
        rs = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' The back end picks both the SQL text and the connection path, and only MSAccess and
            ' SQLServer are handled. For any other value, strSQL stays empty and neither block
            ' below runs.
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            conn = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")
            If NtfsSecurityReports.ReportHelpers.OpenConnection(conn, strDBName) Then
                If NtfsSecurityReports.ReportHelpers.OpenRecordSet(rs, strSQL, conn, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    Do While Not rs.EOF
                        ' Cancellation is checked once per record. Rows added before the request
                        ' stay in the grid.
                        If (_cancelRequested = True) Then
                            Exit Do
                        End If
                        strAccountName = rs("Account Name").value.ToString()
                        ' Accounts already in the grid are skipped by name, and each new account's
                        ' row is left selected.
                        If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(AccountGridView, strAccountName) = False Then
                            Me.AddUserRow(AccountGridView, rs("Account Name").value.ToString(), rs("Account Type").value.ToString(), rs("ServerName").value.ToString())
                            AccountGridView.Rows(AccountGridView.Rows.Count - 1).Selected = True
                        End If
                        rs.MoveNext()
                    Loop
                End If
            End If
            ' The Access connection is closed whether or not it opened, while the SQL Server
            ' connection below is closed only inside the successful-open branch.
            NtfsSecurityReports.ReportHelpers.CloseConnection(conn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(conn, strDBName) Then
                If mGlob.OpenRecordsetEx(conn, rs, strSQL) Then
                    Do While Not rs.EOF
                        If (_cancelRequested = True) Then
                            Exit Do
                        End If
                        strAccountName = rs("Account Name").value.ToString()
                        If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(AccountGridView, strAccountName) = False Then
                            Me.AddUserRow(AccountGridView, rs("Account Name").value.ToString(), rs("Account Type").value.ToString(), rs("ServerName").value.ToString())
                            AccountGridView.Rows(AccountGridView.Rows.Count - 1).Selected = True
                        End If
                        rs.MoveNext()
                    Loop
                End If
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(conn)
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
