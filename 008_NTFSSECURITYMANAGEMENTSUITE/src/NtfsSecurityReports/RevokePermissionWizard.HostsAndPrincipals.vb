' Persists host and account selections for a revoke-permission task into the Permission Manager
' database, and feeds security-principal enumeration from the user's domain controller or scan
' profile choice. The database writers pick table names and open/close helpers from the configured
' backend (Access or SQL Server). They delete rows already stored for the task, then append new
' ones through an empty "where 1=2" recordset. The tree helpers walk TreeView nodes recursively
' with a shared ByRef counter or flag and stop as soon as the answer is known.
' GetInputsFromUserListServerSelection builds the dictionary (key 0 for a domain controller, key 1
' for a profile) that EnumerateSecurityPrincipals consumes.
Namespace NtfsSecurityReports
    Partial Class RevokePermissionWizard
        Inherits Form

#Region "Routine Releted to Server Browsing"

        ''' <summary>
        ''' Replaces the stored host entry for one task and enum object type. It deletes matching
        ''' rows, appends one row with the host, task, report name (equal to the task name), host
        ''' option and profile, then records the report's host input option as coming from the
        ''' network. If the backend is neither Access nor SQL Server, or the connection is not
        ''' opened, nothing is written and no error is raised. hostName and enumObjectType are ByRef
        ''' but only read.
        ''' </summary>
        Private Sub SaveRevokeHostEntries(ByRef hostName As String, ByRef enumObjectType As String, ByVal taskName As String, ByVal hostOption As Integer, ByVal profileName As String)
            Dim isConnected As Boolean
            Dim connection As Object = Nothing
            Dim recordset As Object = Nothing
            Dim isRecordsetOpen As Boolean
            Dim hostValue As String = String.Empty
            Dim reportName As String

            reportName = String.Empty
            isConnected = False
            isRecordsetOpen = False
            Try
                ' Access uses a late-bound ADODB connection created here; for SQL Server no object
                ' is created here, and the connection used below comes from OpenDBConnectionEx.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    connection = CreateObject("ADODB.Connection")
                    isConnected = ReportHelpers.OpenConnection(connection, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    isConnected = ReportHelpers.OpenDBConnectionEx(connection, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")) 'Open the Database for Permission Manager
                End If
                If isConnected Then
                    reportName = taskName
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' Deleting first makes the save a replace: re-running for the same task
                        ' and object type leaves only the row added below for that pair, not an
                        ' accumulation. Access uses tblRevokeHostsListForObjectEnum, SQL Server
                        ' the same name prefixed with PermissionManager.
                        connection.Execute("Delete from [tblRevokeHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(taskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(enumObjectType), , adExecuteNoRecords)
                        recordset = CreateObject("ADODB.Recordset")
                        ' The "where 1=2" filter matches no rows, so the recordset opens with the
                        ' table's columns but no data, giving AddNew a target without reading
                        ' existing records.
                        isRecordsetOpen = ReportHelpers.OpenRecordSet(recordset, "Select * from tblRevokeHostsListForObjectEnum" & " where 1=2", connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        connection.Execute("Delete from [PermissionManagertblRevokeHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(taskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(enumObjectType), , adExecuteNoRecords)
                        isRecordsetOpen = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(connection, recordset, "Select * from [PermissionManagertblRevokeHostsListForObjectEnum]" & " where 1=2")
                    End If
                    If isRecordsetOpen Then
                        hostValue = hostName

                        recordset.AddNew()
                        recordset("TaskName") = taskName
                        recordset("Host Name") = hostValue
                        recordset("Report Name") = reportName
                        recordset("Enum Object Type") = enumObjectType
                        recordset("HostOption") = hostOption
                        recordset("ProfileName") = profileName
                        recordset.Update()
                        ' Each backend has its own close helper, paired with the helper that
                        ' opened the object above.
                        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ReportHelpers.CloseRecordset(recordset, True)
                        Else
                            ReportHelpers.CloseRecordsetEx(recordset)
                        End If
                        ' Clearing this flag, and isConnected below, keeps the Catch block from
                        ' closing the same object a second time if the later call throws.
                        isRecordsetOpen = False
                    End If
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(connection)
                    Else
                        ReportHelpers.CloseDBConnectionEx(connection)
                    End If
                    isConnected = False
                    ' Reached only when the connection opened; marks the report named after the
                    ' task as taking its hosts from the network.
                    ReportHelpers.SavePermissionReportHostInputOption(reportName, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, vbNullString, vbNullString, 0, True, taskName)
                End If
            Catch ex As Exception
                ' Cleanup here relies on the flags, so only objects still open at the point of
                ' failure are closed.
                Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddServersForPermissionsReportsInDBInteractive")
                If isRecordsetOpen Then
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(recordset, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(recordset)
                    End If
                End If
                If isConnected Then
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(connection)
                    Else
                        ReportHelpers.CloseDBConnectionEx(connection)
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Stores the hosts of the profile selected in FolderLevelComboBox as revoke hosts for the
        ''' task and returns whether the selection was accepted. In the evaluation build, the
        ''' placeholder or an empty selection returns False silently. A profile failing
        ''' IsValidScanProfileDomainList shows a restriction message and returns False. The full
        ''' build skips both checks. True is returned even when the profile yields no servers,
        ''' because only the storing is skipped for an empty list. Exceptions, including those
        ''' propagated from StoreRevokeHostList, are logged and give False.
        ''' </summary>
        Private Function ValidateProfileAndStoreServers(ByVal taskName As String) As Boolean
            Dim isStored As Boolean
            Dim serverList As List(Of String) = New List(Of String)
            isStored = False
            Try
                If NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion = False Then 'Available under application evaluation
                    ' A Nothing SelectedItem throws on ToString here and ends in the Catch,
                    ' returning False.
                    If (FolderLevelComboBox.SelectedItem.ToString() <> "--Select a Profile--") And Not (FolderLevelComboBox.SelectedItem.ToString = String.Empty) Then
                        'Check to ensure that the scan profile list at application startup and selected in the list box in the form has both the same DC value
                        If ReportHelpers.IsValidScanProfileDomainList(FolderLevelComboBox.SelectedItem.ToString()) = False Then
                            Call ReportHelpers.ShowAppEvalDomainRestrictionMessage()
                            isStored = False
                            Exit Function
                        Else
                            Call ReportHelpers.GetComputerListView(FolderLevelComboBox.SelectedItem.ToString(), serverList)
                            ' The enum object type "Reports-Enumeration-UserGroups" is the same
                            ' string used as the tab name by the enumeration routines below.
                            If serverList.Count > 0 Then Call StoreRevokeHostList(taskName, "Reports-Enumeration-UserGroups", serverList, FolderLevelComboBox.SelectedItem.ToString())
                            isStored = True
                        End If
                    End If
                Else
                    ' Full build: there is no placeholder check, so whatever item is selected is
                    ' passed to GetComputerListView.
                    Call ReportHelpers.GetComputerListView(FolderLevelComboBox.SelectedItem.ToString(), serverList)
                    If serverList.Count > 0 Then Call StoreRevokeHostList(taskName, "Reports-Enumeration-UserGroups", serverList, FolderLevelComboBox.SelectedItem.ToString())
                    isStored = True
                End If
            Catch Ex As Exception
                Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "ValidateProfileAndStoreServers")
            End Try
            Return isStored
        End Function

        ''' <summary>
        ''' Replaces the tblAccountsList rows for a task with one row per list view item. Each row
        ''' gets the item text as the account name and the Tag of its second subitem as the server.
        ''' It works only through the ADODB Access helpers against strDBName, whatever the backend
        ''' setting. objListView is ByRef but only read.
        ''' </summary>
        Public Sub SaveAccountsListForScanProfileSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
            ' Any failure, such as a missing subitem or a failed Update, moves on to the next
            ' statement instead of stopping. Rows may therefore be written partially, and no error
            ' reaches the caller.
            On Error Resume Next

            Dim intCount As Int16
            Dim dbcon As Object = Nothing
            Dim dbrs As Object = Nothing

            ' Deletion runs before the connection opens, so existing rows are removed even if the
            ' insert step cannot open the database.
            ReportHelpers.DeleteTableRows("tblAccountsList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)) 'Remove all records already present under the task name

            dbcon = CreateObject("ADODB.Connection")

            If ReportHelpers.OpenConnection(dbcon, strDBName) = True Then
                dbrs = CreateObject("ADODB.Recordset")

                If ReportHelpers.OpenRecordSet(dbrs, "Select * from [tblAccountsList] where 1=2", dbcon, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) = True Then
                    For intCount = 0 To objListView.Items.Count - 1

                        dbrs.AddNew()

                        ' A blank or whitespace-only task name leaves the TaskName column unset on
                        ' the new row.
                        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then dbrs("TaskName").Value = strTaskName

                        Dim strServerNameFromBrowseList As String = String.Empty
                        ' Tag is an Object converted to String. A UNC-style value such as "\\FS01"
                        ' is stored as "FS01"; a value without the leading backslashes is kept
                        ' unchanged.
                        strServerNameFromBrowseList = objListView.Items(intCount).SubItems(1).Tag
                        If Not String.IsNullOrEmpty(strServerNameFromBrowseList) Then
                            If (strServerNameFromBrowseList.StartsWith("\\")) Then strServerNameFromBrowseList = strServerNameFromBrowseList.Remove(0, 2)
                        End If

                        dbrs("ServerName").Value = strServerNameFromBrowseList
                        dbrs("Account Name").Value = objListView.Items(intCount).Text
                        dbrs("ReportID").Value = strReportID

                        dbrs.Update()

                    Next intCount

                    Call ReportHelpers.CloseRecordset(dbrs, True)
                End If
                Call ReportHelpers.CloseConnection(dbcon)
            End If

        End Sub

        ''' <summary>
        ''' Replaces the revoke host rows for a task and enum object type with one row per entry in
        ''' hostList, each marked HostOption 2 and tagged with the profile name. Unlike
        ''' SaveRevokeHostEntries it has no Catch: the Finally closes the recordset and connection,
        ''' and any exception propagates to the caller. The connection is opened before the Try, so
        ''' if opening reports failure nothing is written and nothing needs closing.
        ''' </summary>
        Private Sub StoreRevokeHostList(ByVal taskName As String, ByRef enumObjectType As String, ByRef hostList As List(Of String), ByVal profileName As String)
            Dim isConnected As Boolean
            Dim connection As Object = Nothing
            Dim recordset As Object = Nothing

            isConnected = False
            Dim isRecordsetOpen As Boolean = False
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connection = CreateObject("ADODB.Connection")
                isConnected = ReportHelpers.OpenConnection(connection, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                isConnected = ReportHelpers.OpenDBConnectionEx(connection, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")) 'Open the Database for Permission Manager
            End If
            If isConnected Then
                Try
                Dim taskValue As String
                taskValue = taskName
                Dim hostValue As String
                Dim serverName As String
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Same replace pattern as SaveRevokeHostEntries: old rows for the task and
                    ' type are deleted, then new rows are appended through an empty "where 1=2"
                    ' recordset.
                    connection.Execute("Delete from [tblRevokeHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(taskValue) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(enumObjectType), , adExecuteNoRecords)
                    recordset = CreateObject("ADODB.Recordset")
                    isRecordsetOpen = ReportHelpers.OpenRecordSet(recordset, "Select * from tblRevokeHostsListForObjectEnum" & " where 1=2", connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    connection.Execute("Delete from [PermissionManagertblRevokeHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(taskValue) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(enumObjectType), , adExecuteNoRecords)
                    isRecordsetOpen = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(connection, recordset, "Select * from [PermissionManagertblRevokeHostsListForObjectEnum]" & " where 1=2")
                End If
                If isRecordsetOpen Then
                    ' Entries are stored exactly as given. An empty list still clears the existing
                    ' rows for the pair.
                    For Each hostEntry As String In hostList
                        serverName = Nothing
                        hostValue = hostEntry
                        serverName = Mid(hostValue, InStr(hostValue, "\") + 1)
                        recordset.AddNew()
                        recordset("Host Name") = hostValue
                        recordset("TaskName") = taskValue
                        recordset("Enum Object Type") = enumObjectType
                        recordset("HostOption") = 2
                        recordset("ProfileName") = profileName
                        recordset.Update()
                    Next
                End If
                Finally
                If isRecordsetOpen Then
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(recordset, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(recordset)
                    End If
                End If
                ' The connection is closed in Finally whether or not the recordset opened or the
                ' loop threw.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(connection)
                Else
                    ReportHelpers.CloseDBConnectionEx(connection)
                End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns True once two or more nodes anywhere in the tree are checked, counting top-level
        ''' and nested nodes alike. checkedCount is shared ByRef with the helpers so all add to one
        ''' total, and each level stops once it exceeds 1. Example: an unchecked root with checked
        ''' children B and C reaches 2 at C and returns True; a tree with a single checked node
        ''' returns False.
        ''' </summary>
        Private Function HasMultipleCheckedNodes(ByVal checkTree As TreeView) As Boolean
            Dim checkedCount As Integer
            'This function is required for 'Domain Controller' which can be multiple
            Dim hasMultiple As Boolean
            Dim node As TreeNode
            checkedCount = 0
            hasMultiple = False
            For Each node In checkTree.Nodes
                ' A checked top-level node is counted here and its children by
                ' CountCheckedChildNodes. An unchecked one goes to CountCheckedNodes, which tests
                ' the node itself and then its descendants.
                If node.Checked Then 'Node with domain will always be checked
                    checkedCount += 1
                    Call CountCheckedChildNodes(node, checkedCount)
                Else
                    Call CountCheckedNodes(node, checkedCount)
                End If
                If checkedCount > 1 Then
                    hasMultiple = True
                    Exit For
                End If
            Next
            HasMultipleCheckedNodes = hasMultiple
        End Function

        ''' <summary>
        ''' Counts checked nodes below a node whose own check was already counted by the caller, so
        ''' that node is not counted twice.
        ''' </summary>
        Private Sub CountCheckedChildNodes(ByVal domainNode As TreeNode, ByRef checkedCount As Integer)
            Dim node As TreeNode
            For Each node In domainNode.Nodes
                Call CountCheckedNodes(node, checkedCount)
                ' Testing after each child lets a total above 1 found deep in one branch stop the
                ' scan of the remaining siblings.
                If checkedCount > 1 Then Exit Sub
            Next
        End Sub

        ''' <summary>
        ''' Depth-first count: adds 1 for this node if checked, then recurses into its children,
        ''' returning early once the shared total exceeds 1.
        ''' </summary>
        Private Sub CountCheckedNodes(ByVal parentNode As TreeNode, ByRef checkedCount As Integer)
            If parentNode.Checked Then
                checkedCount += 1
            End If
            Dim node As TreeNode
            For Each node In parentNode.Nodes
                Call CountCheckedNodes(node, checkedCount)
                If checkedCount > 1 Then Exit Sub
            Next
        End Sub

        ''' <summary>
        ''' Returns True when a checked node whose text is "Advanced Permissions" (case-insensitive)
        ''' is found. The first checked top-level node ends the search whatever its text, so later
        ''' top-level nodes are not examined. Unchecked top-level nodes are searched depth-first
        ''' through FindAdvancedPermissionsNode.
        ''' </summary>
        Private Function HasAdvancedPermissionsChecked(ByVal checkTree As TreeView) As Boolean
            Dim isFound As Boolean
            isFound = False
            For Each node As TreeNode In checkTree.Nodes
                If node.Checked Then 'If Domain has been checked
                    If String.Equals(node.Text, "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase) = True Then
                        isFound = True
                        Exit For
                    Else
                        Exit For
                    End If
                Else
                    Call FindAdvancedPermissionsNode(node, isFound)
                    If isFound = True Then Exit For 'If 'Advanced Permissions' under any object is checked
                End If
            Next
            HasAdvancedPermissionsChecked = isFound
        End Function

        ''' <summary>
        ''' Sets isFound when this node or any descendant is checked and titled "Advanced
        ''' Permissions". A checked node with another title does not stop the search of its
        ''' children.
        ''' </summary>
        Private Sub FindAdvancedPermissionsNode(ByVal parentNode As TreeNode, ByRef isFound As Boolean)
            Dim node As TreeNode
            If parentNode.Checked Then
                If String.Equals(parentNode.Text, "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase) = True Then
                    isFound = True
                    Exit Sub
                End If
            End If
            For Each node In parentNode.Nodes
                Call FindAdvancedPermissionsNode(node, isFound)
                If isFound = True Then Exit Sub 'If 'Advanced Permissions' under any child object is checked
            Next
        End Sub

        ''' <summary>
        ''' True when any node in the tree is checked, searching depth-first from each top-level
        ''' node and stopping at the first hit. checkTree is ByRef but only read.
        ''' </summary>
        Private Function HasAnyCheckedNode(ByRef checkTree As TreeView) As Boolean
            Dim isFound As Boolean
            isFound = False
            For Each node As TreeNode In checkTree.Nodes
                If node.Checked Then 'If Domain has been checked
                    isFound = True
                    Exit For
                Else
                    Call FindCheckedNode(node, isFound)
                    If isFound = True Then Exit For 'If permissions granted to any object is checked
                End If
            Next
            HasAnyCheckedNode = isFound
        End Function

        ''' <summary>
        ''' The node is tested before its children, so a checked parent returns without visiting its
        ''' descendants.
        ''' </summary>
        Private Sub FindCheckedNode(ByVal parentNode As TreeNode, ByRef isFound As Boolean)
            If parentNode.Checked Then
                isFound = True
                Exit Sub
            End If
            Dim node As TreeNode
            For Each node In parentNode.Nodes
                Call FindCheckedNode(node, isFound)
                If isFound = True Then Exit Sub 'If permissions granted on child objects is checked
            Next
        End Sub

        ''' <summary>
        ''' Empty body: any event routed here is consumed with no effect.
        ''' </summary>
        Private Sub HandleNoOpEvent(ByVal Sender As Object, ByVal e As EventArgs)
        End Sub

        ''' <summary>
        ''' Also empty; behaves exactly like HandleNoOpEvent.
        ''' </summary>
        Private Sub HandleNoOpEventAlt(ByVal Sender As Object, ByVal e As EventArgs)
        End Sub


#End Region

#Region "Routine Releted to Enumeration"

        ''' <summary>
        ''' Loads security principals into TargetGrid for each search input in dctSelectedItems. Key
        ''' 0 names a domain controller whose Active Directory is scanned; key 1 names a scan
        ''' profile whose computers are enumerated. Each call receives the Enumerator database name
        ''' for the active backend. An exception is logged and skips any keys not yet processed.
        ''' Keys other than 0 and 1 are ignored.
        ''' </summary>
        Public Sub EnumerateSecurityPrincipals(ByVal strDCQuery As String, ByVal dctSelectedItems As Dictionary(Of Integer, String), ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal isGlobalGroup As Boolean)

            Dim strSearchDC As String = String.Empty
            Dim ListOfComputers As New List(Of String)
            Dim SearchKey As Integer
            Dim SelectProfile As String

            Try
                For Each SearchKey In dctSelectedItems.Keys

                    If SearchKey = 0 Then 'Domain Controller
                        dctSelectedItems.TryGetValue(SearchKey, strSearchDC)
                        ' Only the part after the first backslash is kept, e.g. "CORP\DC01"
                        ' becomes "DC01"; a value without a backslash is used as is.
                        If InStr(strSearchDC, "\") <> 0 Then
                            strSearchDC = Mid(strSearchDC, InStr(strSearchDC, "\") + 1)
                        End If
                        If Not String.IsNullOrEmpty(strSearchDC) Then
                            ' Runs before the scan to set the shared data handler's resource and
                            ' tab and to run the backend's Enumerator database check.
                            Call CollectPrincipalAccounts(strSearchDC)

                            Dim ListOfAccounts As New List(Of String)
                            ' IIf evaluates both of its arguments, so DbName and SingleSQLDbName
                            ' are both called each time; only the result for the active backend is
                            ' passed on.
                            Call ScanActiveDirectoryForSecurityPrincipals(strDCQuery, TargetGrid, strSearchDC, CStr(IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))), IsUser, IsLocalGroup, isGlobalGroup)
                        End If

                    ElseIf SearchKey = 1 Then
                        SelectProfile = String.Empty
                        dctSelectedItems.TryGetValue(SearchKey, SelectProfile)
                        ' The placeholder profile skips collection, but BuildAccountTypeFilter
                        ' below still runs for key 1 with ListOfComputers possibly empty.
                        If SelectProfile <> "--Select a Profile--" Then

                            ReportHelpers.GetComputerListView(SelectProfile, ListOfComputers)

                            Dim ListOfAccounts As New List(Of String)
                            ' ListOfAccounts starts empty and is inspected after this call;
                            ' enumeration tables are prepared only if it then holds entries.
                            Call CollectServersWithoutStatus(ListOfComputers, "Reports-Enumeration-UserGroups", CStr(IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))), ListOfAccounts, StartupModule.GObj_DataHandler.GetTableResName("Enumerator"))

                            If ListOfAccounts.Count > 0 Then Call PrepareEnumerationTables(ListOfAccounts)

                        End If
                    End If

                    ' Sits outside the placeholder check, so it runs on every key 1 pass.
                    If SearchKey = 1 Then
                        Call BuildAccountTypeFilter(TargetGrid, ListOfComputers, CStr(IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))), IsUser, IsLocalGroup, isGlobalGroup)
                    End If
                Next

            Catch ex As Exception
                Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "EnumerateSecurityPrincipals")
            End Try

        End Sub

        ''' <summary>
        ''' Prepares shared state for enumerating one server. It sets GStr_Resource and GStr_Tab on
        ''' the shared data handler, which any other code reading that handler will then see. It
        ''' then calls CheckDb or CheckSQLDBTables for "Enumerator" according to the backend.
        ''' Exceptions are logged, not rethrown.
        ''' </summary>
        Private Sub CollectPrincipalAccounts(ByVal serverName As String)
            Dim index As Short
            Dim accountEnumerator As NTFSChangeAuditorAnalyser.Enumerator
            Dim hostName As String
            Dim hostNames() As String = Nothing

            index = 0
            Try
                StartupModule.GObj_DataHandler.GStr_Resource = "Power Search"
                StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

                accountEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
                accountEnumerator.GObj_DataHandler = StartupModule.GObj_DataHandler

                index = 0
                ' With index 0 this gives upper bound 1, that is, two elements; only element 0 is
                ' filled, with the host part after the first backslash.
                ReDim hostNames(index + 1)
                hostName = serverName
                If InStr(hostName, "\") <> 0 Then
                    hostName = Mid(hostName, InStr(hostName, "\") + 1)
                End If
                hostNames(index) = hostName
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call StartupModule.GObj_DataHandler.CheckDb("Enumerator")
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    Call StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                End If

            Catch ex As Exception
                Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectAllPrincipalAccounts")
            Finally
                ' Finally drops the local references whether or not the setup threw.
                accountEnumerator = Nothing
                hostNames = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Returns at most one entry. Key 0 holds the first node under "dc" in tvwSelected when DomainsRadioButton
        ''' is checked. Key 1 holds the profile text when ProfileRadioButton is checked and a profile other than
        ''' the placeholder is selected. If the "dc" node has no child or is missing, the exception
        ''' is logged and an empty dictionary is returned.
        ''' </summary>
        Public Function GetInputsFromUserListServerSelection(ByRef objfrmUserSel As NTFSSECURITYMANAGEMENTSUITE.frmUserListServerSelection) As Dictionary(Of Integer, String)

            Dim dctSearchItems As New Dictionary(Of Integer, String)
            Try

                If objfrmUserSel.DomainsRadioButton.Checked = True Then

                    Dim SearchDC As String = String.Empty
                    ' Nodes.Item("dc") looks the node up by key. The dictionary is filled only
                    ' after this lookup succeeds, so a failure leaves it empty.
                    SearchDC = objfrmUserSel.tvwSelected.Nodes.Item("dc").FirstNode.Text

                    dctSearchItems.Add(0, SearchDC)

                ElseIf objfrmUserSel.ProfileRadioButton.Checked = True Then
                    ' The check reads SelectedItem while the stored value is the combo box Text. A
                    ' Nothing SelectedItem throws here and is logged, and an empty dictionary is
                    ' returned.
                    If objfrmUserSel.ProfileComboBox.SelectedItem.ToString() <> "--Select a Profile--" Then
                        dctSearchItems.Add(1, objfrmUserSel.ProfileComboBox.Text)
                    End If
                End If

            Catch ex As Exception

                Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "GetInputsFromUserListServerSelection")
            End Try

            Return dctSearchItems

        End Function
#End Region

    End Class
End Namespace
