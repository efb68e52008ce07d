' Saves three yes/no interface preferences to a custom property settings table, and sets up the
' grid and tree controls the reports use. Each setter uses ADConnectionManager.BackEndDatabase to
' choose between the Access path and the SQL path. It writes "Y" or "N" for one property name, and
' its Finally block repeats the same test to choose the matching close routine. The tree fillers
' show a wait cursor, freeze redraw of the owning form and set the shared Processing flag. They
' then hand node loading to the domain or computer enumeration chosen by
' ADConnectionManager.EnumerationMode. GetDomainHost turns the selected node back into domain and
' host strings.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers
    ''' <summary>
    ''' Stores the ActionPaneAlertMSG property: True writes 'Y' and False writes 'N'. The parameter
    ''' is ByRef but is never changed. Errors are logged and not rethrown, so the caller cannot tell
    ''' whether the update happened.
    ''' </summary>
    Public Sub SetActionPaneAlertSetting(ByRef blnActionPaneAlertSetting As Boolean)
        Dim objConnection As Object = Nothing
        Dim objSQLCmd As Object
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                If OpenConnection(objConnection, GObj_DataHandler.DbName("Filter")) Then
                    ' The connection is closed here on success and again in Finally, so it is also
                    ' closed when Execute throws.
                    objConnection.Execute("Update tblCustomPropertySettings set [Property Value] = '" & IIf(blnActionPaneAlertSetting = True, "Y", "N") & "' WHERE [Property Name] = 'ActionPaneAlertMSG'", , adExecuteNoRecords) 'ADCmdExecuteNoRecords
                    CloseConnection(objConnection)
                End If
            Else
                ' Unlike the Access branch, no ADODB object is created before the open call. The
                ' target is the single SQL database for the Filter resource.
                If OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Filter")) Then
                    ' objSQLCmd refers to the same late-bound object, so Execute runs on the open
                    ' connection.
                    objSQLCmd = objConnection
                    ' The bracketed identifier joins three parts: the SQL table prefix, the Filter
                    ' table resource name and "tblCustomPropertySettings".
                    objSQLCmd.Execute("Update [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName & GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings] set [Property Value] = '" & IIf(blnActionPaneAlertSetting = True, "Y", "N") & "' WHERE [Property Name] = 'ActionPaneAlertMSG'", , adExecuteNoRecords) 'ADCmdExecuteNoRecords
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetActionPaneAlertSetting")
        Finally
            ' Finally repeats the backend test because Access connections and SQL connections are
            ' closed by different routines.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Stores the ShowActionPane property as 'Y' or 'N', using the same open, execute, close and
    ''' log pattern as the other setters.
    ''' </summary>
    Public Sub SetShowActionPaneSetting(ByRef blnShowActionPaneSetting As Boolean)
        Dim objConnection As Object = Nothing
        Dim objSQLCmd As Object
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                If OpenConnection(objConnection, GObj_DataHandler.DbName("Filter")) Then
                    objConnection.Execute("Update tblCustomPropertySettings set [Property Value] = '" & IIf(blnShowActionPaneSetting = True, "Y", "N") & "' WHERE [Property Name] = 'ShowActionPane'", , adExecuteNoRecords) 'ADCmdExecuteNoRecords
                    CloseConnection(objConnection)
                End If
            Else
                If OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Filter")) Then
                    objSQLCmd = objConnection
                    ' On SQL, the table name contains the fixed segment "Info" where the other
                    ' setters use the Filter table resource name, yet the connection still opens
                    ' the Filter database.
                    objSQLCmd.Execute("Update [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName & "Info" & "tblCustomPropertySettings] set [Property Value] = '" & IIf(blnShowActionPaneSetting = True, "Y", "N") & "' WHERE [Property Name] = 'ShowActionPane'", , adExecuteNoRecords) 'ADCmdExecuteNoRecords
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetShowActionPaneSetting")
        Finally
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Stores the AutoHideMode property as 'Y' or 'N'.
    ''' </summary>
    Public Sub SetAutoHideModeSetting(ByRef blnAutoHideModeSetting As Boolean)
        Dim objConnection As Object = Nothing
        Dim objSQLCmd As Object
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                If OpenConnection(objConnection, GObj_DataHandler.DbName("Filter")) Then
                    objConnection.Execute("Update tblCustomPropertySettings set [Property Value] = '" & IIf(blnAutoHideModeSetting = True, "Y", "N") & "' WHERE [Property Name] = 'AutoHideMode'", , adExecuteNoRecords) 'ADCmdExecuteNoRecords
                    CloseConnection(objConnection)
                End If
            Else
                Dim strFixedTableName As String
                ' The table resource name is looked up before the connection opens, so a failure
                ' here is logged while no connection is open.
                strFixedTableName = GObj_DataHandler.GetTableResName("Filter")
                If OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Filter")) Then
                    objSQLCmd = objConnection
                    objSQLCmd.Execute("Update [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName & strFixedTableName & "tblCustomPropertySettings] set [Property Value] = '" & IIf(blnAutoHideModeSetting = True, "Y", "N") & "' WHERE [Property Name] = 'AutoHideMode'", , adExecuteNoRecords) 'ADCmdExecuteNoRecords
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetAutoHideModeSetting")
        Finally
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Makes the grid read-only with whole-row selection, and stops users from adding or deleting
    ''' rows. Columns and rows are not auto-sized, but the header height sizes itself. Row headers
    ''' appear only when blnShowRowHeader is True.
    ''' </summary>
    Sub InitializeDataGridView(ByRef objDataGrid As DataGridView, Optional ByVal blnShowRowHeader As Boolean = False)
        objDataGrid.AllowUserToAddRows = False
        objDataGrid.AllowUserToResizeRows = True
        objDataGrid.AllowUserToDeleteRows = False
        objDataGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        objDataGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        objDataGrid.ReadOnly = True
        objDataGrid.RowHeadersVisible = blnShowRowHeader
        objDataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        objDataGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
    End Sub
    ''' <summary>
    ''' Fills strDomainName and strHostName from the selected node of ATree. Which node field is
    ''' read depends on AStr_Resource. A Nothing tree returns at once and leaves both outputs
    ''' unchanged.
    ''' </summary>
    Sub GetDomainHost(ByRef ATree As TreeView, ByRef AStr_Resource As String, ByRef strDomainName As String, ByRef strHostName As String)
        ' Any error, such as having no selected node, jumps to L0 and is logged. The outputs may
        ' then be left partly assigned.
        On Error GoTo L0
        Dim ATTree As TreeView
        If ATree Is Nothing Then Exit Sub
        ' ATTree is a second reference to the same tree, so clearing it later does not affect the
        ' caller's tree.
        ATTree = ATree
        ' For registry resources, the node text is used as the domain by default. It is replaced
        ' only for "greencomputer" nodes.
        If AStr_Resource = "Registrys" Then
            strDomainName = ATTree.SelectedNode.Text
            strHostName = ""
            If ATTree.SelectedNode.Name = "" And ATTree.SelectedNode.ImageKey = "computers" Then
                strDomainName = ATTree.SelectedNode.Text
                strHostName = ""
            ElseIf ATTree.SelectedNode.ImageKey = "greencomputer" Then
                ' The host is the text after the first backslash. For example, "CORP\SRV01" gives
                ' "SRV01", and "SRV01" stays as it is.
                strHostName = IIf(InStr(ATTree.SelectedNode.Text, "\") = 0, ATTree.SelectedNode.Text, Mid(ATTree.SelectedNode.Text, InStr(ATTree.SelectedNode.Text, "\") + 1))
                ' The domain is read from Name, skipping the first character and stopping before
                ' the backslash. For example, "xCORP\SRV01" has its backslash at position 6, so
                ' Mid(Name, 2, 4) gives "CORP". A Name with no backslash gives a negative length,
                ' and the error goes to L0.
                strDomainName = Mid(ATTree.SelectedNode.Name, 2, InStr(ATTree.SelectedNode.Name, "\") - 2)
            End If
        ElseIf AStr_Resource = "Domains" Or AStr_Resource = "EnvironmentInfos" Then
            strDomainName = ATTree.SelectedNode.Text
            strHostName = ""
        ElseIf AStr_Resource = "Policies" Then
            strDomainName = ""
            strHostName = ATTree.SelectedNode.Text
        Else
            ' Any other resource takes the host from the node text in the same way as the
            ' greencomputer case, and leaves the domain empty.
            strHostName = IIf(InStr(ATTree.SelectedNode.Text, "\") = 0, ATTree.SelectedNode.Text, Mid(ATTree.SelectedNode.Text, InStr(ATTree.SelectedNode.Text, "\") + 1))
            strDomainName = ""
        End If
        ATTree = Nothing
        Exit Sub
L0:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomain_Host")

    End Sub
    ''' <summary>
    ''' Loads domain nodes into ATTreeView, with an optional styled root node. There is no
    ''' Try/Finally, so the unlock, the Processing reset and the cursor reset at the end run only if
    ''' the loaders return normally.
    ''' </summary>
    Sub FillTreeWithDomainsEX(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, _
                            Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", _
                            Optional ByRef AB_Forced As Boolean = False)
        Dim AnNodeOne As TreeNode = Nothing
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        ' Stops redraw of the form window until LockWindowUpdate(0) is called below, so nodes are
        ' added without flicker.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        Processing = True
        ' Existing nodes are removed only on a forced refill. AB_Forced is also passed on to both
        ' loaders.
        If AB_Forced = True Then
            ATTreeView.Nodes.Clear()
        End If
        ATTreeView.ImageList = My.Forms.MainForm.img16by16
        If ABWithRoot Then
            ' When AddRootTreeNode returns True, AnNodeOne holds the new root, which is then
            ' styled in bold highlight.
            If AddRootTreeNode(ATTreeView, GObj_DataHandler.GStr_Resource, AnNodeOne, "net") = True Then
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                    ' The root is relabelled "Enterprise" only in the computer chooser form.
                    AnNodeOne.Text = "Enterprise"
                End If
                AnNodeOne.ForeColor = SystemColors.Highlight
                AnNodeOne.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                AnNodeOne.Text += String.Empty
            End If
        End If
        ' Domains load only when DomainProfileName is empty. Otherwise, or with any other
        ' enumeration mode, the tree keeps only the root.
        If String.IsNullOrEmpty(DomainProfileName) Then
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                LoadDomainNodes(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
            ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                ADConnectionManager.GetADDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
            End If
        End If
        ' The root is expanded and selected only if it was created in this call.
        If ABWithRoot Then
            If AnNodeOne IsNot Nothing Then
                AnNodeOne.Expand()
                ATTreeView.SelectedNode = AnNodeOne
            End If
        End If
        Processing = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Loads the computers of one domain under ANodeDomain. In NTFS domain mode this is delegated
    ''' in full. In AD mode, binding options are checked before the computers are enumerated.
    ''' </summary>
    Sub FillTreeWithComputersEX(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, _
                                Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", _
                                Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim strItem As String
        Dim WithCmp As Boolean
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        Processing = True
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
            GetComputersInDomainEx(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            strItem = String.Empty
            ' The domain name comes from the node text when a root tree is in use and a node is
            ' given. Otherwise it comes from AStr_DomainName.
            If ABWithRoot And Not ANodeDomain Is Nothing Then
                strItem = ANodeDomain.Text
            Else
                strItem = AStr_DomainName
            End If
            ' When binding options exist for the domain, the shared enumeration credentials are
            ' reset to empty and then passed to GetBindingCredentials together with WithCmp.
            ' WithCmp's value afterwards becomes IsLocalBinding, which the status enumeration
            ' receives.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetBindingOptions(strItem, False, Nothing, True) Then
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumUserName = String.Empty
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumPassword = String.Empty
                WithCmp = False
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetBindingCredentials(strItem, NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumUserName, NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumPassword, WithCmp)
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding = WithCmp
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.ShowStatusEnumeration("enumerateex", NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumUserName, NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumPassword, NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                ' With no binding options, the cached server rows for this domain are deleted from
                ' tblADServers in NTFSSAMain.lst before AddNodes rebuilds the node.
                DeleteTableRows("tblADServers", CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" & Quotes(strItem))
                AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                ' This dereferences ANodeDomain and its first child, so it needs a non-null domain
                ' node that has at least one child. The "domainerror" marker on that node decides
                ' whether its first child shows the no-computers message.
                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
        Else
            AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            If ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If
        ' The owning form is re-enabled at the end, whichever branch ran.
        ATTreeView.FindForm.Enabled = True
        Processing = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
End Module
End Namespace
