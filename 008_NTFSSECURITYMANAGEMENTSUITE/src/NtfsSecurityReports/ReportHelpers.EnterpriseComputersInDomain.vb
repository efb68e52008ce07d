' Fills report UI controls from the directory data store: computer lists per domain, per-server
' credentials, saved account profiles and domain trees. ADConnectionManager.BackEndDatabase
' decides, at each step, whether queries target the Access file or SQL Server and which open/close
' helpers run. GetComputersInDomainForEnterPrise reads the servers table and, when a domain has no
' rows yet, first has a support COM object populate it and then re-queries.
' CreateAccountProfileToolStrip relies on LoadSavedAccountProfilesToolStrip to rebuild the combo
' before choosing the new profile.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Windows.Forms

Imports System.Collections.Generic

Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Lists a domain's hosts either as children of ANodeDomain or as top-level nodes of ATree. The
    ''' result is set True before any database work, so later failures, which are logged and cleaned
    ''' up at L0, still return True.
    ''' </summary>
    Public Function GetComputersInDomainForEnterPrise(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        On Error GoTo L1
        Dim ObjComputers
        Dim ObjConnection_Renamed As Object = Nothing
        Dim ObjRecordSet_Renamed As Object = Nothing
        Dim ACnt As Short
        Dim IsInEnterPrise As Boolean

        Dim Anode As TreeNode
        Dim objSQLConn As Object = Nothing
        Dim objSQLRS As Object = Nothing
        Dim strSQLQuery As String = String.Empty

        objSQLConn = Nothing
        objSQLRS = Nothing

        GetComputersInDomainForEnterPrise = False
        IsInEnterPrise = False
        Dim AStr_Domain As String
        ' With a root and a node, the node text is the domain (a node "CORP" queries CORP);
        ' otherwise AStr_DomainName is used.
        If ABWithRoot And (Not ANodeDomain Is Nothing) Then
            AStr_Domain = ANodeDomain.Text
        Else
            AStr_Domain = AStr_DomainName
        End If

        GetComputersInDomainForEnterPrise = True
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strSQLQuery = NTFS_MDB_COMPUTER_QUERY
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strSQLQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"
        End If
        ' Apostrophes are doubled to stay inside the SQL literal, e.g. O'Brien becomes O''Brien.
        Dim ANewQuery As String = strSQLQuery & " where [Domain Name]='" & Replace(AStr_Domain, "'", "''") & "'"
        ' The data source argument is the Access list file path or the SQL database name, matching
        ' the backend; only when the domain has no rows does the support object fill the table.
        If Not HasData(ANewQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName())) Then
            ObjComputers = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            ObjComputers.ErrorLogFileName = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ObjComputers.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ObjComputers.IsMDB = False
                ' The condition 1=2 matches no row, so this opens an empty recordset over the
                ' servers table solely to pass to the support object; if opening fails the
                ' function leaves with True and no tree change.
                If Not GetSQLRecordSet(objSQLConn, objSQLRS, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2") Then
                    Exit Function
                Else
                    ObjComputers.rsSQLConnct = objSQLRS
                End If
            End If
            ObjComputers.GetComputersInDomain(AStr_Domain, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True), 0)
            ' Closed and set to Nothing here so the cleanup at L0 skips them.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(objSQLRS)
                CloseDBConnectionEx(objSQLConn)
                objSQLRS = Nothing
                objSQLConn = Nothing
            End If
            ObjComputers = Nothing
        End If

        ' The table is queried again after any population above, as a single forward pass through
        ' the domain's rows.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ObjConnection_Renamed = CreateObject("ADODB.Connection")
            ObjRecordSet_Renamed = CreateObject("ADODB.Recordset")
            OpenConnection(ObjConnection_Renamed, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True))
            OpenRecordSet(ObjRecordSet_Renamed, "Select * from tblServers where [Domain Name]='" & Replace(AStr_Domain, "'", "''") & "'", ObjConnection_Renamed, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' If the connection cannot open, the recordset stays Nothing, the EOF check below
            ' raises an error and control passes to the log handler.
            If OpenDBConnectionEx(ObjConnection_Renamed, ADConnectionManager.GetSQLDBName()) Then
                NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(ObjConnection_Renamed, ObjRecordSet_Renamed, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(AStr_Domain, "'", "''") & "'")
            End If
        End If
        ACnt = 0
        ' Root mode edits the existing domain node, whose first child is used as a placeholder;
        ' otherwise the whole tree is rebuilt.
        If ABWithRoot And (Not ANodeDomain Is Nothing) Then

            ' With no hosts, the placeholder child is kept and turned into a message, and both
            ' nodes get error images.
            If ObjRecordSet_Renamed.EOF Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ' The placeholder at index 0 is dropped before hosts are appended.
                ANodeDomain.Nodes.Item(0).Remove()

                While Not ObjRecordSet_Renamed.EOF
                    ' Node key is "D" + domain text + "\" + host, e.g. domain CORP and host FS01
                    ' give "DCORP\FS01"; text is the host name, both images AStr_SelPict.
                    Anode = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & ObjRecordSet_Renamed.Fields.Item("Host Name").value, ObjRecordSet_Renamed.Fields.Item("Host Name").value, AStr_SelPict, AStr_SelPict)
                    ' Optionally overrides the selected-state image so chosen hosts look
                    ' different.
                    If ABWithSelectedPicture Then
                        Anode.SelectedImageKey = "greencomputersel"

                    End If
                    ObjRecordSet_Renamed.MoveNext()

                End While

            End If
        Else
            ' Non-root mode discards all existing nodes; an empty result leaves one keyless
            ' message node.
            ATree.Nodes.Clear()
            If ObjRecordSet_Renamed.EOF Then
                ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                While Not ObjRecordSet_Renamed.EOF

                    Anode = ATree.Nodes.Add("D" & AStr_Domain & "\" & ObjRecordSet_Renamed.Fields.Item("Host Name").Value, ObjRecordSet_Renamed.Fields.Item("Host Name").Value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture Then
                        Anode.SelectedImageKey = "greencomputersel"

                    End If

                    ObjRecordSet_Renamed.MoveNext()

                End While

            End If
        End If
' Reached on success and, through Resume L0, after any error, so every opened object is released
' once; Access uses the plain helpers, any other backend the Ex helpers.
L0:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(ObjRecordSet_Renamed, True)
            CloseConnection(ObjConnection_Renamed)
        Else
            CloseRecordsetEx(ObjRecordSet_Renamed)
            CloseDBConnectionEx(ObjConnection_Renamed)
            If Not objSQLRS Is Nothing Then
                CloseRecordsetEx(objSQLRS)
            End If
            If Not objSQLConn Is Nothing Then
                CloseDBConnectionEx(objSQLConn)
            End If
        End If
        Exit Function
L1:
        ' Logged under the source name "mGlob", then execution resumes at cleanup.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainForEnterprise")
        Resume L0
    End Function

    ''' <summary>
    ''' Builds credentials for a server: the domain is looked up first, and the server name is tried
    ''' only when that leaves the user name or password empty. On error the partly filled record is
    ''' still returned.
    ''' </summary>
    Public Function GetComputerDomainNameUserNamePasswordList(ByVal ServerName As String, ByVal Handle As Integer, ByVal strDomainName As String) As NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo

        Dim ex As System.Exception
        Dim strDefaultDomainName As String = String.Empty
        Dim strConnectionTableKey As String = String.Empty
        Dim ConnectionData As New NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo

        Try

            ConnectionData.ServerName = ServerName
            ConnectionData.DomainName = strDomainName

            ' Looks up the domain in the connection table for a user name and the local flag, then
            ' the connection manager's stored credentials.
            ADConnectionManager.FindUserNameFromConnectionTable(ConnectionData.DomainName, ConnectionData.UserName, ConnectionData.IsLocal)
            ADConnectionManager.FindCredentailsOfConnectionManager(strDefaultDomainName, ConnectionData.UserName, ConnectionData.Password)

            ' Server-specific entries are the fallback when domain-based lookups give no complete
            ' credential pair.
            If String.IsNullOrEmpty(ConnectionData.UserName) Or String.IsNullOrEmpty(ConnectionData.Password) Then
                ADConnectionManager.FindUserNameFromConnectionTable(ServerName, ConnectionData.UserName, ConnectionData.IsLocal)
                ADConnectionManager.FindCredentailsOfConnectionManager(ServerName, ConnectionData.UserName, ConnectionData.Password)
            End If
        Catch ex

            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetComputerDomainNameUserNamePasswordList")
        End Try

        Return ConnectionData
    End Function


    ''' <summary>
    ''' Rebuilds the combo with a placeholder item valued -1 followed by each saved profile name as
    ''' a plain string.
    ''' </summary>
    Public Sub LoadSavedAccountProfilesToolStrip(ByRef objComboBox As ToolStripComboBox)
        Dim ProfileList As New List(Of String)
        Dim ACount As Integer = 0

        Dim IntSlno As Long = 0
        Dim ex As System.Exception
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            objComboBox.Items.Clear()
            objComboBox.Items.Add(New ListBoxItem("--Select a Profile--", -1))
            If GetSavedAccountProfiles(ProfileList) Then
                If ProfileList.Count > 0 Then
                    For Each str As String In ProfileList
                        objComboBox.Items.Add(str)
                    Next
                End If
            End If

        Catch ex
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedAccountProfiles")
        Finally
            ' Runs even after an error, so the placeholder (index 0) ends up selected and the wait
            ' cursor is always reset.
            If objComboBox.Items.Count > 0 Then
                objComboBox.SelectedIndex = 0
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Creates a new account profile through the scanner's UserProfile object, reloads the combo
    ''' and selects the new profile when its name is found.
    ''' </summary>
    Public Sub CreateAccountProfileToolStrip(ByVal objCombo As ToolStripComboBox)
        Dim ACnt As Boolean
        Dim AObjProfile As NTFSSuiteDomainScanner.UserProfile
        Dim strProfileName As String = String.Empty
        Dim IntIndex As Long
        Dim ex As System.Exception
        Try
            ACnt = False
            AObjProfile = New NTFSSuiteDomainScanner.UserProfile
            AObjProfile.AppPath = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("", False)
            AObjProfile.ErrorLogFileName = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            AObjProfile.CreateNewAccountProfile(strProfileName)
            AObjProfile = Nothing

            ' Reloading resets the selection to the placeholder, so selecting the new profile must
            ' happen afterwards.
            LoadSavedAccountProfilesToolStrip(objCombo)
            If objCombo.Items.Count > 0 Then
                If Not String.IsNullOrEmpty(strProfileName) Then
                    ' FindStringExact gives -1 when no item matches, which leaves the placeholder
                    ' selected.
                    IntIndex = objCombo.FindStringExact(strProfileName)
                    If IntIndex >= 0 Then
                        objCombo.SelectedIndex = IntIndex
                    End If
                End If
            End If
        Catch ex
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "CreateAccountProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Fills a tree with domains, optionally under a bold root node, using the enumeration mode set
    ''' on ADConnectionManager to choose the populator.
    ''' </summary>
    Public Sub FillTreeWithDomainsEXWithSeperator(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)

        Dim ANodeRoot As TreeNode = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Pending paints finish before window updates are locked for the bulk fill.
        ATTreeView.Refresh()
        ' Redraw of the whole form is suspended until LockWindowUpdate(0) at the end, and
        ' Processing marks the fill as in progress.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        Processing = True

        ' Without AB_Forced, existing nodes are kept and the populators add to them.
        If AB_Forced Then
            ATTreeView.Nodes.Clear()
        End If
        ATTreeView.ImageList = MainForm.img16by16
        If ABWithRoot Then
            If AddRootTreeNode(ATTreeView, GObj_DataHandler.GStr_Resource, ANodeRoot, "net") Then
                ' Only the computer chooser form renames the root to Enterprise.
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                    ANodeRoot.Text = "Enterprise"
                End If
                ANodeRoot.ForeColor = System.Drawing.SystemColors.Highlight
                ANodeRoot.NodeFont = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Bold)
                ANodeRoot.Text += String.Empty
            End If
        End If
        ' If the mode is neither value, only the root node (when requested) is shown.
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
            PopulateDomainNodes(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            ADConnectionManager.GetADDomainsEXWithSeperator(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        End If
        ' The root is expanded and selected only when AddRootTreeNode supplied it.
        If ABWithRoot Then
            If Not ANodeRoot Is Nothing Then
                ANodeRoot.Expand()
                ATTreeView.SelectedNode = ANodeRoot
            End If
        End If

        ' Clears the busy flag and re-enables drawing, so the filled tree paints once.
        Processing = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

End Module
End Namespace
