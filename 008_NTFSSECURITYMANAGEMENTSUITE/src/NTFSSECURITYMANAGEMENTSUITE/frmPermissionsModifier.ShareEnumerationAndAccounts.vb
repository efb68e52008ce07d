' Fills a share tree and the account grids of the permissions form from enumerated share data. The
' tree-walk methods find nodes tagged "scanserver", pass each one's path through
' ProcessManualUserServerInput, and that method runs share collection through
' CollectSharesForServers when IsReportStatusMissing finds no status row or when a refresh is
' asked for. LoadSharesToTreeView then reads tblShares from the Access or SQL Server back end and
' adds one node per share under the reference node. LoadUsersForDirectory loads a directory's
' access rules into mGlob.shareEnum, and FillAccountGrid copies those entries into the two grids
' on the UI thread through AddGridRow.
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPermissionsModifier
    Inherits Form

#Region "Variables"
#End Region

#Region "Methods"

#Region "Permission Modification"
    ''' <summary>
    ''' Visits only the direct children of RootNode here and hands deeper levels to
    ''' TraverseSubNodeAndEnumerateShares, so a "scanserver" child is processed in this loop and
    ''' then again when the recursive call reaches it.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateShares(ByRef RootNode As TreeNode)
        Try
            Dim myResultNode As TreeNode
            If RootNode.Nodes.Count > 0 Then
                For Each myResultNode In RootNode.Nodes
                    If myResultNode.Tag = "scanserver" Then
                        ' Removes the placeholder children before shares are loaded, so the node
                        ' holds only the share nodes added by LoadSharesToTreeView.
                        If myResultNode.Nodes.ContainsKey("#SHARE#") Then myResultNode.Nodes("#SHARE#").Remove()
                        If myResultNode.Nodes.ContainsKey("#USER_NAME#") Then myResultNode.Nodes("#USER_NAME#").Remove()
                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & myResultNode.Text & "' ..."
                        ' The server argument is built from the parent's text and the node's text,
                        ' for example "CORP" and "FS01" give "CORP\FS01", which the later steps
                        ' split at the first backslash.
                        ProcessManualUserServerInput(myResultNode.Parent.Text & "\" & myResultNode.Text, False, myResultNode, True)
                        ' Lets the form repaint the status text between servers, because the whole
                        ' walk runs on the UI thread.
                        Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                    End If
                    TraverseSubNodeAndEnumerateShares(myResultNode)
                Next
            End If
        Catch ex As Exception
            ' Any failure inside the loop, including one raised by the recursive walk, ends the
            ' whole traversal and is only logged.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TraverseEachServerNodeAndEnumerateShares")
        End Try
    End Sub
    ''' <summary>
    ''' Has no Try block of its own, so an exception raised here goes up to the caller's handler.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateShares(ByRef SubNode As TreeNode)
        If SubNode.Tag = "scanserver" Then
            If SubNode.Nodes.ContainsKey("#SHARE#") Then SubNode.Nodes("#SHARE#").Remove()
            If SubNode.Nodes.ContainsKey("#USER_NAME#") Then SubNode.Nodes("#USER_NAME#").Remove()
            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & SubNode.Text & "' ..."
            ProcessManualUserServerInput(SubNode.Parent.Text & "\" & SubNode.Text, False, SubNode, True)
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If

        Dim myResultNode As TreeNode
        If SubNode.Nodes.Count > 0 Then
            ' Runs after the shares have been loaded, so the share nodes just added are also
            ' walked, and their "#FOLDER#" children with them.
            For Each myResultNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateShares(myResultNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Follows the same collection steps as ProcessManualUserServerInput but never loads the
    ''' results into the tree, and it logs errors under that method's name.
    ''' </summary>
    Public Sub ProcessshareinputandConnect(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
        Try
            If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection

            Dim REPORT_VERSION As Short
            ' The report ID with "Report" removed must parse as a Short; for example "Report230"
            ' gives 230. A text that does not parse throws, and the Catch below logs it.
            REPORT_VERSION = CShort(Replace(ReportHelpers.REPORT_ID, "Report", ""))
            ' When the version is 220 or lower, nothing is collected and the cursor is left as it
            ' was.
            If REPORT_VERSION > 220 Then
                Dim DCollection As New List(Of String)
                Dim IColl_USERDATA As New Dictionary(Of String, String)

                ' The list is new on each call, so it always holds only the one server passed in.
                If Not DCollection.Contains(strServerName) Then DCollection.Add(strServerName)


                Cursor.Current = Cursors.WaitCursor
                If blnIsRefresh = False Then
                    ' Get Report Details ID/PATH.

                    If Me.IsReportStatusMissing(DCollection, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) = True Then
                        ' Call process factory method.
                        CollectSharesForServers(DCollection, False)
                    End If
                Else
                    ' A refresh always runs collection again, whatever the status table holds.
                    CollectSharesForServers(DCollection, True)
                End If
                Cursor.Current = Cursors.Default
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ProcessManualUserServerInput")
        End Try
    End Sub

    ''' <summary>
    ''' Collection runs only when no status row exists or when blnIsRefresh is True. The tree load
    ''' below runs on every call, so existing data is still shown when collection is skipped.
    ''' </summary>
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
        Try
            If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection

            Dim REPORT_VERSION As Short
            REPORT_VERSION = CShort(Replace(ReportHelpers.REPORT_ID, "Report", ""))
            If REPORT_VERSION > 220 Then
                Dim DCollection As New List(Of String)
                Dim IColl_USERDATA As New Dictionary(Of String, String)

                If Not DCollection.Contains(strServerName) Then DCollection.Add(strServerName)


                Cursor.Current = Cursors.WaitCursor
                If blnIsRefresh = False Then
                    ' Get Report Details ID/PATH.

                    If Me.IsReportStatusMissing(DCollection, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) = True Then
                        ' Call process factory method.
                        CollectSharesForServers(DCollection, False)
                    End If
                Else
                    CollectSharesForServers(DCollection, True)
                End If

                ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called
                ' whichever back end is active.
                LoadSharesToTreeView(DCollection, ReferenceNode, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.GObj_DataHandler.GetTableResName("Enumerator"), True, ISProfile)

                ' Only reached when no exception occurs, because the Catch does not reset the
                ' cursor.
                Cursor.Current = Cursors.Default
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ProcessManualUserServerInput")
        End Try
    End Sub

    ''' <summary>
    ''' Checks and adds the shares to respective domain 
    ''' </summary>
    ''' <remarks></remarks>
    Private Function LoadSharesToTreeView(ByVal pColl_Servers As List(Of String), ByVal pTRS As TreeNode, ByVal pStr_DBName As String, ByVal pStr_TableName As String, ByVal pBln_IsInventory As Boolean, ByVal ISProfile As Boolean) As Boolean

        ' Builds one IN list from every server and reads all matching share rows in one query. The
        ' function never assigns its return value, so callers get the default False.
        Try
            Dim blnIsContinue As Boolean = False
            Dim blnAdded As Boolean = False
            Dim myadoconn As Object = Nothing
            Dim myadoDataReader As Object = Nothing
            Dim strShareNames = String.Empty

            If pColl_Servers IsNot Nothing AndAlso pColl_Servers.Count > 0 Then
                Dim strServerName As String = String.Empty
                Dim gstrServername = String.Empty
                For Each strServer In pColl_Servers
                    strServerName = strServer
                    ' Everything up to and including the first backslash is dropped: "CORP\FS01"
                    ' becomes "FS01", which is written as "\\FS01" through mGlob.Quotes.
                    If InStr(strServerName, "\", CompareMethod.Binary) <> 0 Then
                        strServerName = Mid(strServerName, InStr(strServerName, "\") + 1)
                    End If
                    strShareNames = strShareNames & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" + strServerName) & ","
                Next
            End If

            If Len(strShareNames) <> 0 Then

                If strShareNames.EndsWith(",") Then
                    ' Removes the comma left after the last server so the IN list is valid SQL.
                    strShareNames = strShareNames.Remove(Len(strShareNames) - 1, 1)
                End If
                ' Replaces the shared colSharedFoldersInfo collection on every load that has at
                ' least one server.
                colSharedFoldersInfo = New Collection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' ADODB objects are created by late binding, so their members are resolved at
                    ' run time through Object.
                    myadoconn = CreateObject("ADODB.Connection")
                    If ReportHelpers.OpenConnection(myadoconn, pStr_DBName) = True Then
                        Try
                            myadoDataReader = CreateObject("ADODB.Recordset")
                            ' On Access the table name is plain tblShares, and pStr_TableName is
                            ' not used in this branch.
                            If ReportHelpers.OpenRecordSet(myadoDataReader, "Select * from [tblShares] where [ServerName] in (" + strShareNames + ")", myadoconn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                                Try
                                    While Not myadoDataReader.EOF
                                        AddSharesToRespectiveDomain(myadoDataReader("DomainName").Value, myadoDataReader("ServerName").Value, myadoDataReader("Share Path").Value, pTRS, pBln_IsInventory, ISProfile)
                                        myadoDataReader.MoveNext()
                                    End While
                                Finally
                                    ' The nested Finally blocks close the recordset and then the
                                    ' connection even when adding a node throws.
                                    ReportHelpers.CloseRecordset(myadoDataReader, True)
                                End Try
                            End If
                        Finally
                            ReportHelpers.CloseConnection(myadoconn)
                        End Try
                    End If
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If ReportHelpers.OpenDBConnectionEx(myadoconn, pStr_DBName) Then

                        ' The SQL Server table name joins the configured table-name prefix, the
                        ' result table name and "tblShares".
                        Dim strQuery As String = "Select * from [" & ADConnectionManager.GetSQLTablesName & pStr_TableName & "tblShares] where [ServerName] in (" + strShareNames + ")"
                        If mGlob.OpenRecordsetEx(myadoconn, myadoDataReader, strQuery) Then
                            While Not myadoDataReader.EOF
                                AddSharesToRespectiveDomain(myadoDataReader("DomainName").Value, myadoDataReader("ServerName").Value, myadoDataReader("Share Path").Value, pTRS, pBln_IsInventory, ISProfile)
                                myadoDataReader.MoveNext()
                            End While
                            ' This branch has no Finally, so an exception while reading skips
                            ' these close calls and goes to the outer Catch.
                            ReportHelpers.CloseRecordsetEx(myadoDataReader)
                        End If
                        ReportHelpers.CloseDBConnectionEx(myadoconn)
                    End If
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")
        End Try

    End Function

    ''' <summary>
    ''' Adds the shares to respective domain and server
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddSharesToRespectiveDomain(ByVal strDomainName As String, ByVal strServerName As String, ByVal strSharePath As String, ByRef pTRS As TreeNode, ByVal pBln_IsInventory As Boolean, ByVal ISProfile As Boolean)
        ' Adds one tree node per distinct share path under pTRS. The domain name, the server name
        ' and the inventory and profile flags are accepted but are not used to place the node.
        Dim initShareName As String
        Dim blnFound As Boolean
        Dim statusLoadingShares As Integer
        Dim myTreeNode As TreeNode
        Dim gstrServername = String.Empty
        initShareName = String.Empty
        blnFound = False
        statusLoadingShares = 0

        Try

            If strServerName.StartsWith("\\") Then
                gstrServername = strServerName.Remove(0, 2)
            End If

            ' Keys are the marker prefix plus the share path, so a second row with the same path
            ' adds nothing.
            If pTRS.Nodes.ContainsKey("*$^&@" + strSharePath) = False Then
                myTreeNode = pTRS.Nodes.Add("*$^&@" + strSharePath, strSharePath, "shares", "shares")
                'Add _ folder
                If myTreeNode.Nodes.ContainsKey("#FOLDER#") = False Then
                    ' The empty "#FOLDER#" child gives the share node something to expand before
                    ' any folders are loaded under it.
                    myTreeNode.Nodes.Add("#FOLDER#", "").Tag = "#FOLDER#"
                    myTreeNode.Nodes("#FOLDER#").ImageKey = "#FOLDER#"
                End If
                ' initShareName is never assigned after its initialisation, so the tag holds only
                ' the marker prefix.
                pTRS.Nodes("*$^&@" + strSharePath).Tag = "*$^&@" & initShareName
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharestoRespectiveDomain")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as one server has no status row for the report, and False for an empty
    ''' list or when every server has one. A True result is what makes the callers run collection.
    ''' </summary>
    Private Function IsReportStatusMissing(ByRef lCol_Servers As List(Of String), ByRef strReportName As String, ByRef strDBName As String, ByVal pstr_table As String) As Boolean
        IsReportStatusMissing = False
        Dim strQuery As String = String.Empty
        Dim blnIsDataFound As Boolean = False
        Dim strServer As String
        Dim strServerLocalName As String
        ' Keeps the text after the first hyphen, so "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares" as the ReportName to match.
        strServerLocalName = Mid(strReportName, InStr(strReportName, "-") + 1)

        If lCol_Servers.Count > 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' For Access the result-table prefix is cleared, leaving the table name as the
                ' configured prefix plus "tblStatus". pstr_table is ByVal, so the caller's value
                ' is unchanged.
                pstr_table = String.Empty
            End If

            For Each strServerName As String In lCol_Servers
                ' A name with a backslash keeps the text after it. A name without one loses its
                ' first character through Mid(…, 2).
                If InStr(strServerName, "\", CompareMethod.Binary) <> 0 Then
                    strServer = Mid(strServerName, InStr(strServerName, "\") + 1)
                Else
                    strServer = Mid(strServerName, 2)
                End If
                ' Matches rows whose Src is "\\" plus the server name and whose ReportName is the
                ' suffix computed above.
                strQuery = "Select * from [" + ADConnectionManager.GetSQLTablesName & pstr_table + "tblStatus]where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" + strServer) + "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strServerLocalName)
                If ReportHelpers.HasData(strQuery, strDBName) Then
                    ' Do Nothing.
                Else
                    ' Stops at the first missing status, because one missing server is enough to
                    ' run collection.
                    blnIsDataFound = True
                    Exit For
                End If
            Next
        End If
        IsReportStatusMissing = blnIsDataFound
    End Function

    ''' <summary>
    ''' Collects share data for the selected server(s).
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CollectSharesForServers(ByVal pColl_Servers As List(Of String), ByVal pBln_IsRefresh As Boolean)
        ' Builds a credential entry for each server and passes the whole list to one Enumerator
        ' run. It has no Try block, so errors go to the calling Process method's Catch.
        Dim myColl_ComputerDomainNameandPasswordInfo As Generic.List(Of DomainUserNameandPasswordInfo)
        Dim myobjdtg As NTFSChangeAuditorAnalyser.Enumerator
        Dim strCollection() As String = Nothing

        myColl_ComputerDomainNameandPasswordInfo = New Generic.List(Of DomainUserNameandPasswordInfo)

        ' These settings on the shared data handler select where the enumerator writes results, so
        ' they are set before the enumerator is created.
        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

        Dim DiskDrivesDomainNameandPasswordInfo As DomainUserNameandPasswordInfo


        myobjdtg = New NTFSChangeAuditorAnalyser.Enumerator
        ' The enumerator uses the same data handler the rest of the form reads from, so its
        ' results land in the database that LoadSharesToTreeView queries.
        myobjdtg.GObj_DataHandler = StartupModule.GObj_DataHandler
        If pColl_Servers IsNot Nothing Then

            If pColl_Servers.Count > 0 Then
                ReDim strCollection(pColl_Servers.Count - 1)
            End If

            For i As Integer = 0 To pColl_Servers.Count - 1
                Dim pstr_temp As String
                Dim pstr_temppath As String
                pstr_temppath = String.Empty
                pstr_temppath = pColl_Servers(i).ToString
                pstr_temp = String.Empty
                pstr_temp = pstr_temppath

                DiskDrivesDomainNameandPasswordInfo = New DomainUserNameandPasswordInfo

                ' For "CORP\FS01" the computer name becomes "FS01" and serName becomes "CORP".
                ' Without a backslash the whole string is the computer name and serName stays
                ' empty.
                If InStr(pstr_temppath, "\", CompareMethod.Binary) <> 0 Then
                    pstr_temppath = Mid(pstr_temppath, InStr(pstr_temppath, "\") + 1)
                End If

                strCollection(i) = pstr_temppath

                Dim serName As String = String.Empty
                If InStr(pstr_temp, "\", CompareMethod.Binary) <> 0 Then
                    serName = Mid(pstr_temp, 1, InStr(pstr_temp, "\") - 1)
                End If

                ' The form's window handle is passed along with the computer name and the prefix
                ' part to look up the credential entry.
                DiskDrivesDomainNameandPasswordInfo = ReportHelpers.GetComputerDomainNameUserNamePasswordList(pstr_temppath, Me.Handle.ToInt32, serName)

                myColl_ComputerDomainNameandPasswordInfo.Add(DiskDrivesDomainNameandPasswordInfo)
            Next

            ' The Enumerator database or tables are checked for the active back end before any
            ' rows are written. This also runs when the list is empty.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            ' All servers are collected in one call, and the refresh flag is passed on unchanged.
            myobjdtg.CollectFolderWithDictionary(myColl_ComputerDomainNameandPasswordInfo, pBln_IsRefresh)

        End If

        myobjdtg = Nothing
        strCollection = Nothing

    End Sub

    ''' <summary>
    ''' Loads the accounts and access rules of the specified directory
    ''' </summary>
    ''' <param name="strDirectoryName"></param>
    ''' <remarks></remarks>
    Private Sub LoadUsersForDirectory(ByVal strDirectoryName As String)
        ' Fills mGlob.shareEnum with one entry per access rule on the directory and sets the
        ' inheritance check box from the ACL.
        Try
            Dim dirInfo As DirectorySecurity = Nothing
            Dim AccessControlListsaccess As FileSystemAccessRule
            Dim intACLCounter As Integer
            Dim strOwner As String
            ' Only the Access section of the descriptor is read, because only the DACL rules and
            ' their protection flag are used.
            dirInfo = IO.Directory.GetAccessControl(strDirectoryName, AccessControlSections.Access)

            ' Protected rules do not inherit from the parent, so the check box is cleared;
            ' otherwise it is set.
            If dirInfo.AreAccessRulesProtected Then
                ApplyToAllCheckBox.Checked = False
            Else
                ApplyToAllCheckBox.Checked = True
            End If
            Dim serName As String = String.Empty
            ' The server name from the UNC path is passed to SID translation, so SIDs can be
            ' looked up against that machine.
            serName = GetServerNameFromUNCPath(strDirectoryName)
            intACLCounter = 0
            statusupdater.OnProcessStatusUpdate("Loading Accounts from the Share")

            ' Both explicit and inherited rules are returned, with identities as
            ' SecurityIdentifier rather than NT account names.
            For Each AccessControlListsaccess In dirInfo.GetAccessRules(True, True, GetType(SecurityIdentifier))

                strOwner = TranslateAccountSid(AccessControlListsaccess.IdentityReference, serName, _translatedDomainName, _translatedAccountName)
                ' An untranslated account keeps its raw SID in parentheses, for example "Unknown
                ' Account(S-1-5-…)", so different unknown accounts stay apart.
                If String.Equals(strOwner, "Unknown Account", StringComparison.InvariantCultureIgnoreCase) Then
                    strOwner = strOwner & "(" & AccessControlListsaccess.IdentityReference.ToString & ")"
                End If

                ' The SID is stored next to the display name so FillAccountGrid can compare
                ' accounts by SID.
                mGlob.shareEnum.Add(strDirectoryName, strOwner, AccessControlListsaccess.FileSystemRights, AccessControlListsaccess.AccessControlType, AccessControlListsaccess.InheritanceFlags, AccessControlListsaccess.PropagationFlags, AccessControlListsaccess.IsInherited, AccessControlListsaccess.IdentityReference)
            Next

        Catch ex As Exception
            ' Every failure marks the run as not error-free, but only error number 76 is recorded
            ' and logged.
            IsErrorFreeStatus = False

            ' Error 76 is the one case the code reports as the directory not being found.
            If Err.Number = 76 Then
                ErrorDescription.Add(strDirectoryName & " not found")
                WriteToLog(Err.Number, strDirectoryName & " not found", MODULE_NAME, "LoadUsersforDirectory")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies every entry in mGlob.shareEnum to GridShares and adds one row per distinct account to
    ''' GridAccounts. Rows are added through Invoke, so the grids' handles must exist.
    ''' </summary>
    Private Sub FillAccountGrid(ByRef GridAccounts As DataGridView, ByRef GridShares As DataGridView)
        Try
            GridAccounts.Rows.Clear()
            GridShares.Rows.Clear()
            Dim blnIsAdded As Boolean = False
            Dim index As Integer
            Dim subindex As Integer
            Dim colValues() As Object
            Dim colvaluesGridAccounts() As Object
            If mGlob.shareEnum.ShareCount > 0 Then
                ' ShareCount only guards entry into the loop, and the loop bound comes from the
                ' Shares array length.
                For index = 0 To mGlob.shareEnum.Shares.Length - 1
                    ReDim colValues(4)
                    colValues(0) = mGlob.shareEnum.Shares(index).AccountName
                    colValues(1) = FormatAccessType(mGlob.shareEnum.Shares(index).AccessType)
                    colValues(2) = FormatInheritedFlag(mGlob.shareEnum.Shares(index).Isinherited)
                    colValues(3) = mGlob.shareEnum.Shares(index).Index
                    colValues(4) = mGlob.shareEnum.Shares(index).Sidvalue.ToString
                    ' Invoke runs AddGridRow on the thread that owns the grid, so this method can
                    ' be called from a worker thread.
                    GridShares.Invoke(New AddAdvancedAccountGridRow(AddressOf AddGridRow), GridShares, colValues)

                    'fill the grid for  basic permission
                    ReDim colvaluesGridAccounts(1)
                    colvaluesGridAccounts(0) = mGlob.shareEnum.Shares(index).AccountName
                    colvaluesGridAccounts(1) = mGlob.shareEnum.Shares(index).Index
                    ' The first entry is always added, because there is nothing yet to compare it
                    ' with.
                    If GridAccounts.Rows.Count = 0 Then
                        GridAccounts.Invoke(New AddBasicAccountGridRow(AddressOf AddGridRow), GridAccounts, colvaluesGridAccounts)
                    Else
                        ' Named accounts are matched against the name already shown in column 0 of
                        ' each row.
                        If String.Equals(mGlob.shareEnum.Shares(index).AccountName, "Unknown Account", StringComparison.InvariantCultureIgnoreCase) = False Then
                            For subindex = 0 To GridAccounts.Rows.Count - 1
                                If Object.Equals(GridAccounts.Item(0, subindex).Value, mGlob.shareEnum.Shares(index).AccountName) Then
                                    blnIsAdded = True
                                    Exit For
                                Else
                                    blnIsAdded = False
                                End If
                            Next subindex
                        Else
                            ' Unknown accounts are matched by SID. Each row's column 1 holds an
                            ' Index used as a position in Shares, so this relies on every entry's
                            ' Index equalling its array position.
                            For subindex = 0 To GridAccounts.Rows.Count - 1
                                If mGlob.shareEnum.Shares(CInt(GridAccounts.Item(1, subindex).Value)).Sidvalue = mGlob.shareEnum.Shares(index).Sidvalue Then
                                    blnIsAdded = True
                                    Exit For
                                Else
                                    blnIsAdded = False
                                End If
                            Next subindex
                        End If

                        ' Each comparison loop sets the flag on every row until a match, so it is
                        ' False only when no existing row matched.
                        If blnIsAdded = False Then
                            GridAccounts.Invoke(New AddBasicAccountGridRow(AddressOf AddGridRow), GridAccounts, colvaluesGridAccounts)
                        End If
                    End If

                    ' Clears the selection after every added entry so the grids show no
                    ' highlighted row; it needs a current cell on both grids.
                    GridAccounts.CurrentCell.Selected = False
                    GridShares.CurrentCell.Selected = False
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FillAccountGridwithDelegate")
        End Try
    End Sub
#End Region

#Region "ADDING GRID ROW"
    ''' <summary>
    ''' Adds a row to the specified grid
    ''' </summary>
    ''' <param name="ContentGrid">The control to which the row need to be added</param>
    ''' <param name="values">The contents to be added to the row</param>
    ''' <remarks></remarks>
    Public Shared Sub AddGridRow(ByRef ContentGrid As DataGridView, ByVal values() As Object)
        ' Being Shared, this works with any grid passed in. CreateCells builds cells for the
        ' grid's columns and fills them from values in order, and the new row is added at the end.
        Try

            ' Add a row
            Dim myResultRow As New DataGridViewRow

            ' Pass value
            myResultRow.CreateCells(ContentGrid, values)

            ' Add row at last position
            ContentGrid.Rows.Add(myResultRow)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddRow")
        End Try
    End Sub

#End Region

#End Region

End Class
End Namespace
