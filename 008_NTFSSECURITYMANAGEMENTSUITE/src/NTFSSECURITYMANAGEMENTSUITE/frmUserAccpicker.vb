' Lets the user pick user accounts from a tree of domains, computers and the accounts enumerated
' on each computer. On load the tree is filled with domains; expanding a domain whose first child
' shows the "torch" image fills in its computers. Expanding or clicking a server node whose first
' child is tagged "#SHARE#" enumerates that server's accounts into the back-end database and then
' reads the "User" rows back as child nodes. Collect handles servers under a "DC" node, and
' CollectDomUserNamesForBackEndEnumeration handles those under a "WKC" node. Check state is kept
' in image keys "checked1"/"unchecked1", and IsValidateSelected walks the tree to decide whether
' OK is enabled or accepted. The expand and collapse handlers set IsChkEvent and IsChildSelected
' so that the click arriving with an expand or collapse does not also toggle a check image.
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmUserAccpicker

    ''' <summary>
    ''' Passed as the module argument of every WriteToLog call in this form, so log entries from
    ''' this form carry this value rather than the class name.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmAccLoadDlg"
    ''' <summary>
    ''' Resolved through mGlob.CurrentPath to the Access database path used when the back end is
    ''' MSAccess, and also passed to EnumerateObjectsEx as its output path in both back-end modes.
    ''' </summary>
    Public Const ENUMERATION As String = "Enumeration.ark"
    ''' <summary>
    ''' When True, NodeMouseClick returns at once. The expand handler sets it to False just before
    ''' it calls the click handler itself.
    ''' </summary>
    Dim mNUMCHECKED As Boolean
    ''' <summary>
    ''' Running count adjusted in NodeMouseClick from each node's Checked property after a click.
    ''' </summary>
    Dim mCHKCOUNT As Short
    ''' <summary>
    ''' Set by a collapse and cleared by the next click on a node with a check image. That click is
    ''' then swallowed instead of toggling the image.
    ''' </summary>
    Dim IsChkEvent As Boolean
    ''' <summary>
    ''' Set by an expand and consumed the same way as IsChkEvent, so the click that accompanies an
    ''' expand does not toggle the check image.
    ''' </summary>
    Dim IsChildSelected As Boolean
    ''' <summary>
    ''' When True, both account-loading loops stop reading rows at the next record.
    ''' </summary>
    Dim mNODECHECKED As Boolean = False

    ''' <summary>
    ''' Receives one "Loading account:" message for each user row added to the tree. It is declared
    ''' WithEvents so that the form can handle the events it raises.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)

#Region "Properties"

    ''' <summary>
    ''' Name of the server whose accounts were most recently enumerated. It is set in both the
    ''' expand and the click paths.
    ''' </summary>
    Private mstrServerName As String = String.Empty
    Property ServerName() As String
        Get
            Return Me.mstrServerName
        End Get
        Set(ByVal value As String)
            Me.mstrServerName = value
        End Set
    End Property


    ''' <summary>
    ''' Server node that most recently received account children. It starts as a new TreeNode that
    ''' is not attached to the tree.
    ''' </summary>
    Private mRefTreeNode As New TreeNode
    Property RefTreeNode() As TreeNode
        Get
            Return Me.mRefTreeNode
        End Get
        Set(ByVal value As TreeNode)
            Me.mRefTreeNode = value
        End Set
    End Property


#End Region

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' The Add Domain button is shown only when EnumerationMode equals 1, the same test
    ''' btnAddDom_Click applies before acting. Any failure is written to the log through the Err
    ''' object, which VB fills in when the Catch runs.
    ''' </summary>
    Private Sub frmUserAccpicker_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            If ADConnectionManager.EnumerationMode = 1 Then
                AddDomainButton.Visible = True
            Else
                AddDomainButton.Visible = False
            End If
            ' Cleared first so that filling the tree on load starts from an empty control.
            Me.tvwUserListServers.Nodes.Clear()
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(Me.tvwUserListServers, False, False, "computers", False)
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmUserAccpicker_Load")
        End Try

    End Sub

    ''' <summary>
    ''' Arms IsChkEvent so that NodeMouseClick ignores the next click on a node with a check image.
    ''' </summary>
    Private Sub tvwUserListServers_AfterCollapse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterCollapse
        IsChkEvent = True
        IsChildSelected = False
    End Sub

    ''' <summary>
    ''' Lazily loads children when a node is opened. A domain node with a "torch" first child gets
    ''' its computers, and a server node with a "#SHARE#" first child gets its accounts. Nodes with
    ''' the "net" image are left alone.
    ''' </summary>
    Private Sub tvwUserListServers_AfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim selectedtv As TreeNode = e.Node
        IsChkEvent = False
        IsChildSelected = True

        'for net
        If selectedtv.ImageKey = "net" Then Exit Sub

        ' A "torch" first child marks a domain whose computers have not been fetched yet;
        ' FillTreeWithComputersEXForShares adds them under selectedtv.
        If selectedtv.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" & selectedtv.Text & "' domain..."
            'enumeration for Expanded and Collapsed nodes
            ReportHelpers.FillTreeWithComputersEXForShares(Me.tvwUserListServers, selectedtv, False, "unchecked", "", True, False, False)
            ' Pumps pending messages so the status text can repaint before it is cleared on the
            ' next line.
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""

            ' For a checked domain node, clears mNUMCHECKED so the click handler will not exit
            ' early, flips the node's Checked property, then calls the click handler directly with
            ' a synthetic event (MouseButtons.None, no clicks, position 0,0) for that node.
            If selectedtv.Checked = True AndAlso (selectedtv.Checked = True Or selectedtv.Checked = False) Then
                mNUMCHECKED = False
                selectedtv.Checked = IIf(selectedtv.Checked = True, False, True)
                tvwUserListServers_NodeMouseClick(Me.tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(selectedtv, MouseButtons.None, 0, 0, 0))
            End If
        End If

        ' A "#SHARE#" first child marks a server whose accounts are not loaded. The placeholder is
        ' removed by its Name key before enumerating, so on a later expand the first child is an
        ' account node and this block is skipped.
        If selectedtv.Tag = "server" And selectedtv.FirstNode.Tag = "#SHARE#" Then
            If selectedtv.Nodes.ContainsKey("#SHARE#") Then
                selectedtv.Nodes("#SHARE#").Remove()
            End If
            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & selectedtv.Text & "' ..."
            'enumeration for Expanded and Collapsed nodes
            If selectedtv.Tag = "server" Then
                ' The node text is used as the server name; Collect and the account query both
                ' prefix it with "\\".
                Dim strServerName As String = selectedtv.Text
                If selectedtv.Parent IsNot Nothing Then

                    ' Under a "DC" parent, the grandparent's text is the domain used to look up
                    ' credentials. Accounts are then read back from the ENUMERATION file (Access)
                    ' or the configured SQL database.
                    If selectedtv.Parent.Tag = "DC" Then
                        If selectedtv.Parent.Parent IsNot Nothing Then
                            Dim strDomainName As String
                            strDomainName = selectedtv.Parent.Parent.Text
                            Me.ServerName = strServerName
                            Me.Collect(strServerName, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            Me.RefTreeNode = selectedtv
                            AddAllWksAccountsListToListView(selectedtv, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName()), False)
                        Else
                            Dim strDomainName As String = String.Empty
                            If selectedtv.Parent.Parent IsNot Nothing Then
                                strDomainName = selectedtv.Parent.Parent.Text
                            End If
                            Collect(strServerName, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            Me.ServerName = strServerName
                            Me.RefTreeNode = selectedtv
                            AddAllWksAccountsListToListView(selectedtv, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName()), False)
                        End If
                    ElseIf selectedtv.Parent.Tag = "WKC" Then
                        Dim strDomainName As String = String.Empty
                        If selectedtv.Parent.Parent IsNot Nothing Then
                            strDomainName = selectedtv.Parent.Parent.Text
                        End If
                        CollectDomUserNamesForBackEndEnumeration(strDomainName, strServerName, False)
                        Me.ServerName = strServerName
                        Me.RefTreeNode = selectedtv

                        ' Unlike the "DC" branch, the database to read from comes from the data
                        ' handler's "Enumerator" entry for either back end.
                        AddAllWksAccountsListToListView(selectedtv, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                    End If
                End If
            End If
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Toggles a node's check image, lazily loads accounts for unloaded server nodes, updates the
    ''' parent's image through ReportHelpers, and refreshes the OK button. It is also called
    ''' directly from the expand handler.
    ''' </summary>
    Private Sub tvwUserListServers_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim flag As Short

        Dim selectedtv As TreeNode = e.Node

        ' Any failing statement in this handler is skipped and execution continues with the
        ' following statement, so nothing here raises to the caller.
        On Error Resume Next
        If mNUMCHECKED Then
            Exit Sub
        End If

        ' A click on a node with a check image right after an expand or collapse is consumed: both
        ' flags are reset and nothing is toggled. For example, after a user expands a server, the
        ' first click only clears IsChildSelected and the second click toggles the image.
        If selectedtv.ImageKey = "unchecked1" Or selectedtv.ImageKey = "checked1" Then
            If IsChildSelected = True Then
                IsChildSelected = False
                IsChkEvent = False
                Exit Sub
            ElseIf IsChkEvent = True Then
                IsChkEvent = False
                IsChildSelected = False
                Exit Sub
            End If
        End If

        ' Check state lives in ImageKey; SelectedImageKey is set to the same key so the image does
        ' not change while the node is selected.
        tvwUserListServers.SelectedNode = selectedtv
        If selectedtv.ImageKey = "unchecked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "checked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "checked1"
        ElseIf selectedtv.ImageKey = "checked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "unchecked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "unchecked1"
        End If

        ' OK stays disabled until some node with a qualifying tag anywhere in the tree shows
        ' "checked1".
        OkButton.Enabled = IsValidateSelected()

        ' Same lazy account load as in the expand handler, so clicking a server's label also fills
        ' its accounts the first time.
        If selectedtv.Tag = "server" And selectedtv.FirstNode.Tag = "#SHARE#" Then
            If selectedtv.Nodes.ContainsKey("#SHARE#") Then
                selectedtv.Nodes("#SHARE#").Remove()
            End If

            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & selectedtv.Text & "' ..."

            'enumeration for Expanded and Collapsed nodes
            If selectedtv.Tag = "server" Then
                Dim strServerName As String = selectedtv.Text
                If selectedtv.Parent IsNot Nothing Then
                    If selectedtv.Parent.Tag = "DC" Then
                        If selectedtv.Parent.Parent IsNot Nothing Then
                            Dim strDomainName As String
                            strDomainName = selectedtv.Parent.Parent.Text
                            Me.ServerName = strServerName

                            'To remember the ServerName & DomainName during Cancel operation.
                            Me.Collect(strServerName, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            Me.RefTreeNode = selectedtv

                            AddAllWksAccountsListToListView(selectedtv, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName()), False)
                        Else
                            Dim strDomainName As String = String.Empty
                            If selectedtv.Parent.Parent IsNot Nothing Then
                                strDomainName = selectedtv.Parent.Parent.Text
                            End If
                            Me.Collect(strServerName, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            'To remember the ServerName & DomainName during Cancel operation.
                            Me.ServerName = strServerName
                            Me.RefTreeNode = selectedtv
                            AddAllWksAccountsListToListView(selectedtv, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName()), False)
                        End If
                    ElseIf selectedtv.Parent.Tag = "WKC" Then
                        Dim strDomainName As String = String.Empty
                        If selectedtv.Parent.Parent IsNot Nothing Then
                            strDomainName = selectedtv.Parent.Parent.Text
                        End If
                        CollectDomUserNamesForBackEndEnumeration(strDomainName, strServerName, False)
                        'To remember the ServerName & DomainName during Cancel operation.
                        Me.ServerName = strServerName
                        Me.RefTreeNode = selectedtv
                        AddAllWksAccountsListToListView(selectedtv, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                    End If
                End If
            End If
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If

        ' Leaf nodes such as account nodes add or subtract one from mCHKCOUNT based on the Checked
        ' property, after the parent's image has been recomputed.
        If (selectedtv.GetNodeCount(False) = 0) Then
            ReportHelpers.SetParentNodeChkImage(selectedtv)
            If selectedtv.Checked() Then
                mCHKCOUNT = mCHKCOUNT + 1
            Else
                mCHKCOUNT = mCHKCOUNT - 1
            End If
        Else
            ' For "server" and "scanserver" nodes, the new image key is copied to direct children
            ' only, so a checked server marks all its loaded accounts as checked.
            If selectedtv.Tag = "server" Or selectedtv.Tag = "scanserver" Then
                If selectedtv.ImageKey = "checked1" Then
                    If selectedtv.Nodes.Count > 0 Then
                        Dim ch As TreeNode
                        For Each ch In selectedtv.Nodes
                            If ch.ImageKey = "unchecked1" Then
                                ch.ImageKey = "checked1"
                            End If
                        Next
                    End If
                ElseIf selectedtv.ImageKey = "unchecked1" Then
                    If selectedtv.Nodes.Count > 0 Then
                        Dim ch As TreeNode
                        For Each ch In selectedtv.Nodes
                            If ch.ImageKey = "checked1" Then
                                ch.ImageKey = "unchecked1"
                            End If
                        Next
                    End If
                End If
            End If
            ' Parent images are recomputed only for nodes that have a parent; root nodes are
            ' skipped.
            If selectedtv.Parent IsNot Nothing Then
                ReportHelpers.SetParentNodeChkImage(selectedtv)
            End If
            If selectedtv.Checked = True Then
                mCHKCOUNT = mCHKCOUNT + flag
            Else
                mCHKCOUNT = mCHKCOUNT - flag
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enumerates one server's accounts into the back end unless the status table already has an
    ''' "Enumeration-UserGroups" row for "\\" plus the server name. The result is True on every
    ''' path; errors are only written to the log. Recordsets opened here are handed to the COM
    ''' enumerator and closed in Finally.
    ''' </summary>
    Public Function Collect(ByRef varServers As String, ByRef strDomainName As String, ByVal AppDatapath As String, ByVal ErrorLogFilePath As String) As Boolean
        Collect = True
        Dim Enumerator As Object = Nothing

        Dim arrServer() As String = Nothing
        Dim ctrI As Short
        Dim arrDomain() As String = Nothing
        Dim arrDName() As String = Nothing
        ' Declare local variables.
        Dim objConn As Object = Nothing
        Dim rsSQLConnct As Object = Nothing
        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing

        Dim strTableName As String = String.Empty

        Try
            ' iLoop starts at -1, meaning no server is queued; it becomes 0 when the status check
            ' shows the server still needs enumerating.
            Dim iLoop As Short
            'enumerate if required
            iLoop = -1

            ' On SQL Server, the table name gets the configured table prefix inside brackets; the
            ' Access file uses plain [tblstatus].
            strTableName = If(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer, "[" & ADConnectionManager.GetSQLTablesName() & "Enumerationtblstatus]", "[tblstatus]")
            'check whether enumeration is required or not

            If Not ReportHelpers.HasData("Select [ReportStatus] from " & strTableName & " where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & varServers) & " And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("Enumeration-UserGroups"), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName())) Then
                ' ReDim with index 0 gives one-element arrays. Despite their names, arrDomain
                ' receives the user name and arrDName receives the password returned for the
                ' domain.
                iLoop = iLoop + 1
                ReDim arrServer(iLoop)
                ReDim arrDomain(iLoop)
                ReDim arrDName(iLoop)
                arrServer(iLoop) = varServers
                Dim strAuthenticatedUser As String = String.Empty
                Dim strPassword As String = String.Empty
                ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strAuthenticatedUser, strPassword)
                arrDomain(iLoop) = strAuthenticatedUser
                arrDName(iLoop) = strPassword
            End If

            ' The server has been enumerated already, so the COM object is not created; Finally
            ' still runs and closes nothing that was not opened.
            If iLoop = -1 Then
                GoTo ExitModule
            End If


            ' Late-bound COM object created by ProgID; its members are resolved at run time, so
            ' misspelled member names fail only when the line runs.
            Enumerator = CreateObject("NTFSSecSuiteSupport.ARKInfo")

            Enumerator.bstrInteractive = "Y"
            Enumerator.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            ' Defaults to Access mode and is switched to False only after all three SQL recordsets
            ' open.
            Enumerator.IsMDB = True

            ' Open Recordset based on the back-end database
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' "where 1=2" returns no rows but carries the table's columns, giving the
                ' enumerator empty recordsets shaped like the accounts, status and error tables.
                ' Any failed open jumps to ExitModule, and Finally closes what did open.
                If Not ReportHelpers.GetSQLRecordSet(objConn, rsSQLConnct, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where 1=2") Then
                    GoTo ExitModule
                End If
                If Not ReportHelpers.GetSQLRecordSet(objConn, rsStatus, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblStatus] where 1=2") Then
                    GoTo ExitModule
                End If
                If Not ReportHelpers.GetSQLRecordSet(objConn, rsErrorInfo, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblError] where 1=2") Then
                    GoTo ExitModule
                End If
                Enumerator.IsMDB = False
                Enumerator.rsSQLConnct = rsSQLConnct
                Enumerator.rsStatus = rsStatus
                Enumerator.rsErrorInfo = rsErrorInfo
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Enumerator.IsMDB = True
            End If

            ' Runs once per queued server, which is once here, because the arrays hold a single
            ' element.
            For ctrI = 0 To UBound(arrServer)
                'Call the Ifacecollection.EnumerateObjectsEX method to enumerate
                Enumerator.EnumerateObjectsEx(arrServer(ctrI), "Enumeration-UserGroups", mGlob.CurrentPath(ENUMERATION, True), arrDomain(ctrI), arrDName(ctrI))
            Next


' Target of the early exits; control falls through to Finally, which releases the COM object and
' closes all ADO objects.
ExitModule:
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Collect")
        Finally
            ' CloseAdoObject tolerates Nothing, so objects that were never opened on an early exit
            ' are handled the same way as open ones.
            Enumerator = Nothing
            arrServer = Nothing
            CloseAdoObject(rsSQLConnct)
            CloseAdoObject(rsStatus)
            CloseAdoObject(rsErrorInfo)
            CloseAdoObject(objConn)

        End Try
    End Function

    ''' <summary>
    ''' Closes a late-bound ADO connection or recordset if it is open, then releases it.
    ''' </summary>
    Private Sub CloseAdoObject(ByRef adoObject As Object)
        Try
            ' In ADO a State of 0 means closed, so only open objects are closed; a failure here is
            ' logged and not raised.
            If adoObject IsNot Nothing AndAlso adoObject.State <> 0 Then
                adoObject.Close()
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CloseAdoObject")
        Finally
            ' The parameter is ByRef, so the caller's variable is cleared as well.
            adoObject = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True if any node shows "checked1" and has tag "server", "scanserver", "rootscan" or
    ''' "scanuserserver", or a tag starting with the prefix AddItem gives account nodes. The
    ''' function's own return variable is passed ByRef to Recursive as the accumulator, and the
    ''' search stops at the first hit. For example, a checked account node two levels down makes the
    ''' result True even when its domain and server are unchecked.
    ''' </summary>
    Private Function IsValidateSelected() As Boolean
        For Each nTW As TreeNode In Me.tvwUserListServers.Nodes
            Dim nKey As String = CStr(nTW.Tag)
            If nTW.ImageKey = "checked1" AndAlso (nTW.Tag = "server" Or nTW.Tag = "scanserver" Or nTW.Tag = "rootscan" Or nTW.Tag = "scanuserserver" Or nKey.StartsWith("*$^&@")) Then
                Return True
            Else
                Recursive(nTW, IsValidateSelected)
                If (IsValidateSelected) Then
                    Exit Function
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Depth-first check of a node and its descendants. pResult is only ever set to True, so a hit
    ''' found earlier in the search is never lost.
    ''' </summary>
    Private Sub Recursive(ByVal tn As TreeNode, ByRef pResult As Boolean)
        Dim tnChildNode As TreeNode
        Dim nKey As String = CStr(tn.Tag)
        If tn.ImageKey = "checked1" AndAlso (tn.Tag = "server" Or tn.Tag = "scanserver" Or tn.Tag = "rootscan" Or tn.Tag = "scanuserserver" Or nKey.StartsWith("*$^&@")) Then
            pResult = True
            Exit Sub
        End If
        For Each tnChildNode In tn.Nodes
            Recursive(tnChildNode, pResult)
            If (pResult) Then
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Points the shared data handler at the user-groups enumeration resource, makes sure the
    ''' "Enumerator" database or SQL tables exist, looks up credentials for the domain, and asks
    ''' NTFSChangeAuditorAnalyser.Enumerator to collect users and groups. It passes this form's
    ''' window handle as well.
    ''' </summary>
    Private Sub CollectAllUserAndGroupAccounts(ByVal ServerName As String, ByVal strDomainName As String, ByVal IsServerDet As Boolean)
        Try
            StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
            StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            Dim Obj_LR As New NTFSChangeAuditorAnalyser.Enumerator
            Obj_LR.GObj_DataHandler = StartupModule.GObj_DataHandler
            Obj_LR.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR
            Obj_LR.PermissionsReportFolderNameWindowHandle = Handle.ToInt32
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            Dim strAuthenticatedUser As String = String.Empty
            Dim strPassword As String = String.Empty
            ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strAuthenticatedUser, strPassword)
            Obj_LR.CollectUsersAndGroups(ServerName, strDomainName, strAuthenticatedUser, strPassword, IsServerDet)
            Obj_LR = Nothing
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllUserAndGroupAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Enumerates a single server through NTFSChangeAuditorAnalyser.Enumerator after making sure
    ''' the "Enumerator" store exists. Errors are logged under the name
    ''' "CollectAllPrincipalAccounts".
    ''' </summary>
    Private Sub CollectDomUserNamesForBackEndEnumeration(ByVal strDomainName As String, ByVal ServerName As String, ByVal blnEnumerateDC As Boolean)
        Dim ctrI As Short
        Dim Obj_LR As NTFSChangeAuditorAnalyser.Enumerator
        Dim strAuthenticatedUser As String
        Dim strPassword As String
        Dim arrServer() As String = Nothing
        Dim arrDomain() As String = Nothing
        Dim arrDName() As String = Nothing
        ctrI = 0
        Try
            StartupModule.GObj_DataHandler.GStr_Resource = "Power Search"
            StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            Obj_LR = New NTFSChangeAuditorAnalyser.Enumerator
            Obj_LR.GObj_DataHandler = StartupModule.GObj_DataHandler
            ctrI = 0
            ' ReDim with index ctrI + 1 = 1 gives two-element arrays; only index 0 is filled, and
            ' index 1 stays Nothing when the arrays reach Obj_LR.Collect.
            ReDim arrServer(ctrI + 1)
            ReDim arrDomain(ctrI + 1)
            ReDim arrDName(ctrI + 1)
            Dim tempvar As String
            tempvar = ServerName
            ' Keeps only the text after the first backslash, so "CORP\WS01" becomes "WS01"; a name
            ' without a backslash is kept unchanged.
            If InStr(tempvar, "\") <> 0 Then
                tempvar = Mid(tempvar, InStr(tempvar, "\") + 1)
            End If
            arrServer(ctrI) = tempvar
            strAuthenticatedUser = String.Empty
            strPassword = String.Empty
            ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strAuthenticatedUser, strPassword)
            arrDomain(ctrI) = strAuthenticatedUser
            arrDName(ctrI) = strPassword

            ' The store must exist before Collect writes into it; Access and SQL Server each use
            ' their own check.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            Obj_LR.Collect(arrServer, arrDomain, arrDName, blnEnumerateDC)
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllPrincipalAccounts")
        Finally
            Obj_LR = Nothing
            arrServer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Signature matching AddItem, so Invoke can run AddItem on the thread that owns the tree.
    ''' </summary>
    Delegate Sub AddNodeToTree(ByVal RefNode As TreeNode, ByVal values As String, ByVal Type As String)

    Public Shared Sub AddItem(ByVal ReferenceNode As TreeNode, ByVal values As String, ByVal Type As String)
        Try
            If ReferenceNode.Nodes.ContainsKey("*$^&@" & values) = False Then
                ReferenceNode.Nodes.Add("*$^&@" + values, values, "unchecked1", "unchecked1")
                ReferenceNode.Nodes("*$^&@" + values).Tag = "*$^&@" + Type
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddItem")
        End Try
    End Sub

    Private mstrSelectedOption As String = String.Empty
    Property SelectedOption() As String
        Get
            Return Me.mstrSelectedOption
        End Get
        Set(ByVal value As String)
            Me.mstrSelectedOption = value
        End Set
    End Property

    ''' <summary>
    ''' Reads every row for "\\" plus ServerName from the all-accounts table and adds only rows
    ''' whose type equals "User" (case-insensitive) as child nodes. Each added row also raises a
    ''' status update. strDBName is the Access file path in Access mode and the SQL database name in
    ''' SQL mode.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef ServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        ' Errors inside the read loop are skipped statement by statement, so a bad row or a failed
        ' open does not stop the caller.
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing

        ' The server value is prefixed with "\\" and quoted with mGlob.Quotes; in SQL mode the
        ' table is qualified as database.dbo plus the configured prefix.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        End If

        ' Access path: a forward-only cursor is enough because rows are read once, front to back.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConn = CreateObject("ADODB.Connection")
            objRS = CreateObject("ADODB.Recordset")

            If ReportHelpers.OpenConnection(objConn, strDBName) Then
                If ReportHelpers.OpenRecordSet(objRS, strQuery, objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) = True Then
                    While Not objRS.EOF
                        ' Lets the loop stop early when mNODECHECKED is set.
                        If mNODECHECKED = True Then
                            Exit While
                        End If
                        If String.Equals("User", objRS("Account Type").value.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                            objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRS("Account Name").value.ToString)
                            ' Invoke runs AddItem on the thread that owns the form and waits for
                            ' it to finish, so nodes are added in row order.
                            Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objRS("Account Name").value.ToString, objRS("Account Type").value.ToString)
                        End If
                        objRS.MoveNext()
                    End While
                End If
            End If

            ReportHelpers.CloseConnection(objConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer AndAlso ReportHelpers.OpenDBConnectionEx(objConn, strDBName) Then
            If mGlob.OpenRecordsetEx(objConn, objRS, strQuery) Then
                While Not objRS.EOF
                    If mNODECHECKED = True Then
                        Exit While
                    End If
                    If String.Equals("User", objRS("Account Type").value.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRS("Account Name").value.ToString)
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objRS("Account Name").value.ToString, objRS("Account Type").value.ToString)
                    End If
                    objRS.MoveNext()
                End While
            End If
            ReportHelpers.CloseDBConnectionEx(objConn)
        End If
    End Sub

    ''' <summary>
    ''' Same as AddAllWksAccountsListToListView but reads the DC all-accounts table, again keeping
    ''' only "User" rows.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef strServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConn = CreateObject("ADODB.Connection")
            objRS = CreateObject("ADODB.Recordset")

            If ReportHelpers.OpenConnection(objConn, strDBName) Then
                If ReportHelpers.OpenRecordSet(objRS, strQuery, objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) = True Then
                    While Not objRS.EOF
                        If mNODECHECKED = True Then
                            Exit While
                        End If
                        If String.Equals("User", objRS("Account Type").value.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                            objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRS("Account Name").value.ToString)
                            Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objRS("Account Name").value.ToString, objRS("Account Type").value.ToString)
                        End If
                        objRS.MoveNext()
                    End While
                End If
            End If

            ReportHelpers.CloseConnection(objConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer AndAlso ReportHelpers.OpenDBConnectionEx(objConn, strDBName) Then
            If mGlob.OpenRecordsetEx(objConn, objRS, strQuery) Then
                While Not objRS.EOF
                    If mNODECHECKED = True Then
                        Exit While
                    End If
                    If String.Equals("User", objRS("Account Type").value.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRS("Account Name").value.ToString)
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objRS("Account Name").value.ToString, objRS("Account Type").value.ToString)
                    End If
                    objRS.MoveNext()
                End While
            End If
            ReportHelpers.CloseDBConnectionEx(objConn)
        End If
    End Sub

    ''' <summary>
    ''' Searches only when the trimmed text is non-empty and passes the account-name check; the
    ''' untrimmed text is what gets matched.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FindButton.Click
        If Not String.IsNullOrEmpty(Me.SearchTextBox.Text.Trim()) Then
            If Me.ValidateContextDetails(Me.SearchTextBox.Text.Trim()) Then
                FindTreeViewItem(Me.SearchTextBox.Text, Me.tvwUserListServers, False)
            End If
        End If
    End Sub

    Function ValidateContextDetails(ByVal strUserName As String) As Boolean
        ValidateContextDetails = False
        Try

            If Not String.IsNullOrEmpty(strUserName) Then
                If mGlob.IsValidAccountName(strUserName) Then
                    ValidateContextDetails = True
                Else
                    ValidateContextDetails = False
                    MessageBox.Show("Enter a valid user name in domain\username format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                ValidateContextDetails = True
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")
        End Try
    End Function

    ''' <summary>
    ''' Colors each node with a check or "users" image yellow on a match and white otherwise,
    ''' starting from the roots and recursing through SearchSubNodes. A match is a case-sensitive
    ''' Contains or a case-insensitive full match, so "adm" matches "CORP\admin" and "corp\admin"
    ''' matches "CORP\ADMIN". Blank search text turns every such node white.
    ''' </summary>
    Function FindTreeViewItem(ByVal strItemText As String, ByRef tvwItem As System.Windows.Forms.TreeView, ByVal blnIgnore As Boolean) As Object
        Dim blnFind As Boolean = False
        Dim Node As TreeNode

        Try
            For Each Node In tvwItem.Nodes
                If Node.ImageKey = "checked1" Or Node.ImageKey = "unchecked1" Or Node.ImageKey = "users" Then
                    Dim strCurNodeText As String = Node.Text
                    If Not String.IsNullOrWhiteSpace(strItemText) Then
                        If strCurNodeText.Contains(strItemText) Or strCurNodeText.StartsWith(strItemText) Or String.Equals(Node.Text, strItemText, StringComparison.InvariantCultureIgnoreCase) Then
                            Node.BackColor = Color.Yellow
                        Else
                            Node.BackColor = Color.White
                        End If
                    Else
                        Node.BackColor = Color.White
                    End If
                End If
                Call SearchSubNodes(Node, strItemText, blnIgnore)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindTreeViewItem")
        End Try
        Return blnFind
    End Function

    ''' <summary>
    ''' Applies the same match rule to Node and then to all its descendants. Root nodes are tested
    ''' here as well as in FindTreeViewItem, with the same result.
    ''' </summary>
    Sub SearchSubNodes(ByRef Node As TreeNode, ByVal strSearchText As String, ByVal blnIgnore As Boolean)
        ' Recursively searches subnodes
        Dim objSubNode As TreeNode

        Try
            If Node.ImageKey = "checked1" Or Node.ImageKey = "unchecked1" Or Node.ImageKey = "users" Then
                Dim strCurNodeText As String = Node.Text
                If Not String.IsNullOrWhiteSpace(strSearchText) Then
                    If strCurNodeText.Contains(strSearchText) Or strCurNodeText.StartsWith(strSearchText) Or String.Equals(Node.Text, strSearchText, StringComparison.InvariantCultureIgnoreCase) Then
                        Node.BackColor = Color.Yellow
                    Else
                        Node.BackColor = Color.White
                    End If
                Else
                    Node.BackColor = Color.White
                End If
            End If

            If Node.Nodes.Count > 0 Then
                For Each objSubNode In Node.Nodes
                    Call SearchSubNodes(objSubNode, strSearchText, blnIgnore)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSubNodes")
        End Try
    End Sub


    ''' <summary>
    ''' Re-running the search with empty text resets every node with a check or "users" image to
    ''' white.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ClearButton.Click
        Me.SearchTextBox.Text = String.Empty
        FindTreeViewItem(Me.SearchTextBox.Text, Me.tvwUserListServers, False)
    End Sub

    ''' <summary>
    ''' Acts only when EnumerationMode is 1, the same condition that makes the button visible on
    ''' load. The tree is refilled with domains without being cleared first.
    ''' </summary>
    Private Sub btnAddDom_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddDomainButton.Click
        If ADConnectionManager.EnumerationMode = 1 Then
            Dim strServerName As String = ""
            Dim strDName As Boolean = False
            ADConnectionManager.GetBindingOptions(strServerName, strDName, Nothing, True)
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(Me.tvwUserListServers, False, False, "computers", False)
        End If
    End Sub

    ''' <summary>
    ''' Checks the selection again on OK rather than relying on the button's enabled state.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click
        If IsValidateSelected() = True Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            System.Windows.Forms.MessageBox.Show("Select at least one user account.", "NTFS Change Auditor", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Cancel only sets the result; ServerName and RefTreeNode keep their last values for the
    ''' caller.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
End Namespace
