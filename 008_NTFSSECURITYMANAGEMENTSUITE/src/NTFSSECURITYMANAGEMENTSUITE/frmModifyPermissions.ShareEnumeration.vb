' Fills the folder and share tree on demand, driven mainly by the tree's AfterExpand event.
' AfterExpandNode looks at the expanded node's ImageKey and Tag to decide what to do: enumerate a
' folder, list a profile's saved shares, resolve a network path, list computers in a domain, or
' load the shares of a server. The share path runs ProcessManualUserServerInput →
' CollectShareFolders (when a refresh is asked for or a status is missing) → LoadSharesToTreeView
' → AddSharesToRespectiveDomain. Child nodes keyed "#FOLDER#" or "#SHARE#" act as placeholders:
' they mark a node whose children have not been loaded yet, and they are removed once loading
' starts.
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles lazy loading when a node expands. The placeholder child or children that made the
    ''' node expandable are removed, and the real children are added by the branch that matches the
    ''' node's ImageKey or Tag. Most branches look at ParentNode.FirstNode.Tag and need at least one
    ''' child there. If a node has no children, FirstNode is Nothing and the exception goes to the
    ''' Catch block, which logs it.
    ''' </summary>
    Private Sub AfterExpandNode(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles FolderTree.AfterExpand
        ' Remembers whether the back end was SQL Server when the method started. The Finally block
        ' then restores it, even after an early Exit Sub or an exception.
        Dim booBE As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                booBE = True
            End If
            ' The back end is switched to MSAccess for the whole expansion. Every lookup made
            ' while expanding therefore sees Access.
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess

            Dim Directory As String
            Dim pstrDomainName As String
            Dim pstrComputerName As String
            Dim pstrDomainName_Service As String
            Dim pobjUserCredentials As Object
            Dim colShares As System.Collections.Generic.List(Of ShareDomainWrapper)
            Dim strTVChild As String

            ' These shared fields are reset so that a path left over from an earlier expansion is
            ' not carried into this one.
            ParentNode = Nothing
            UncPath = String.Empty
            LastSelectedPath = String.Empty
            pstrComputerName = ""
            pstrDomainName = ""
            pstrDomainName_Service = ""
            pobjUserCredentials = Nothing

            ParentNode = eventArgs.Node
            Directory = Trim(ParentNode.Text)
            ' Drops one trailing backslash, e.g. "\\FS01\Data\" becomes "\\FS01\Data". The result
            ' is only used below to pull out a computer name.
            If VB.Right(Directory, 1) = "\" Then
                Directory = VB.Mid(Directory, 1, Len(Directory) - 1)
            End If

            ' Cleared before ShowProcessingDialog runs. The node only gets the open-folder icon if
            ' that call sets the flag back to True.
            IsDirectoryEnumerated = False
            ' For folder and file nodes, the node's Name holds the full path. A "#FOLDER#" child
            ' means the contents have not been enumerated yet. Without that child the node was
            ' already filled, so only the icon changes.
            If (ParentNode.ImageKey = "Folder") Or (ParentNode.ImageKey = "File") Then
                'checking the node text and expand
                If ParentNode.Nodes.ContainsKey("#FOLDER#") Then
                    ' ShowProcessingDialog takes no arguments, so the fields set here are the path
                    ' state this method passes along to it.
                    UncPath = ParentNode.Name
                    LastSelectedPath = UncPath
                    ShowProcessingDialog()
                    If IsDirectoryEnumerated Then
                        ParentNode.ImageKey = "Openfolder"
                        ParentNode.SelectedImageKey = "Openfolder"
                    End If
                    ' The placeholder is removed whatever the result, so expanding the node again
                    ' does not enumerate it a second time.
                    ParentNode.Nodes("#FOLDER#").Remove()
                    Exit Sub
                Else
                    ParentNode.ImageKey = "Openfolder"
                    ParentNode.SelectedImageKey = "Openfolder"
                    Exit Sub
                End If

            ElseIf ParentNode.ImageKey = "RootDir" And ParentNode.FirstNode.Tag = "#FOLDER#" Then
                If ParentNode.Nodes.ContainsKey("#FOLDER#") Then
                    ParentNode.Nodes.Item("#FOLDER#").Remove()
                End If
                'checking the node text and expand
                If (ParentNode.Nodes.ContainsKey("Searching folders and files...") = False) Then
                    ParentNode.Nodes.Add("Searching folders and files...", "Searching folders and files...", "torch", "torch")
                End If
                _nodeText = ParentNode.Text
                If Not String.Equals(_nodeText, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                    UncPath = _nodeText
                    LastSelectedPath = UncPath
                    ShowProcessingDialog()
                    ' DoEvents lets the tree and the status label repaint before the status text
                    ' is cleared.
                    System.Windows.Forms.Application.DoEvents()
                    My.Forms.MainForm.msg.Text = ""
                End If
                ' Removes the torch node only if it is still the first child. This leaves the real
                ' entries in place if something else is now first.
                If ParentNode.Nodes.Item(0).Text = "Searching folders and files..." And ParentNode.Nodes.Item(0).ImageKey = "torch" Then
                    ParentNode.Nodes.Item(0).Remove()
                End If
            End If

            ' For a saved profile node, the node's Text is the profile name. That profile's shares
            ' are read into colShares and added to the tree.
            If ParentNode.ImageKey = "ShareList" AndAlso ParentNode.FirstNode.Tag = "#FOLDER#" Then
                If ParentNode.Nodes.ContainsKey("#FOLDER#") Then
                    ParentNode.Nodes.Item("#FOLDER#").Remove()
                End If
                _savedProfileName = ParentNode.Text
                If (ParentNode.Nodes.ContainsKey("Searching shares...") = False) Then
                    ParentNode.Nodes.Add("Searching shares...", "Searching shares...", "torch", "torch")
                End If

                'Filling the shared objects of configured server

                If Not String.Equals(_savedProfileName, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                    colShares = New System.Collections.Generic.List(Of ShareDomainWrapper)
                    GetSavedShareFolders(_savedProfileName, colShares)
                    AddSharesFromProfile(colShares)
                End If
                If ParentNode.Nodes.Item(0).Text = "Searching shares..." And ParentNode.Nodes.Item(0).ImageKey = "torch" Then
                    ParentNode.Nodes.Item(0).Remove()
                End If
            End If

            ' For a "ScanShares" node, a domain lookup on the computer named in the path must
            ' succeed and return a non-empty domain before the path is processed. LastSelectedPath
            ' is not updated in this branch.
            If ParentNode.Tag = "ScanShares" AndAlso ParentNode.FirstNode.Tag = "#FOLDER#" Then
                If ParentNode.Nodes.ContainsKey("#FOLDER#") Then
                    ParentNode.Nodes.Item("#FOLDER#").Remove()
                End If
                'Filling the shared objects under network
                If (GetComputerNameFromUncPath(Directory, pstrComputerName) = True) Then
                    If (GetComputerDomainName(pstrComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, pstrDomainName, pstrDomainName_Service, pobjUserCredentials) = True) Then
                        If (Not ISEmpty(pstrDomainName)) Then
                            UncPath = ParentNode.Text
                            ShowProcessingDialog()
                            System.Windows.Forms.Application.DoEvents()
                            My.Forms.MainForm.msg.Text = ""
                        End If
                    End If
                End If
            End If

            ' For a share node created by AddSharesToRespectiveDomain, the server string is built
            ' from the tree ancestry. Under "Configured Servers" it is the server node's Name and
            ' Text. Otherwise it is the great-grandparent's Text and the server node's Text. The
            ' same path is then checked through the domain lookup used above.
            If ParentNode.ImageKey = "shares" AndAlso ParentNode.FirstNode.Tag = "#FOLDER#" Then
                If ParentNode.Nodes.ContainsKey("#FOLDER#") Then
                    ParentNode.Nodes.Item("#FOLDER#").Remove()
                End If
                'Filling the shared objects of configured server
                If (String.Equals(ParentNode.Parent.Parent.Text, "Configured Servers", StringComparison.InvariantCultureIgnoreCase)) Then
                    ' only in case of configured server.
                    Call ProcessshareinputandConnect(ParentNode.Parent.Name + "\" + ParentNode.Parent.Text, True, ParentNode, True)
                Else
                    ' With blnIsRefresh True, ProcessshareinputandConnect always collects share
                    ' data again. It adds no nodes itself.
                    Call ProcessshareinputandConnect(ParentNode.Parent.Parent.Parent.Text + "\" + ParentNode.Parent.Text, True, ParentNode, True)
                End If

                'Filling the shared objects under network
                If (GetComputerNameFromUncPath(Directory, pstrComputerName) = True) Then
                    If (GetComputerDomainName(pstrComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, pstrDomainName, pstrDomainName_Service, pobjUserCredentials) = True) Then
                        If (Not ISEmpty(pstrDomainName)) Then
                            UncPath = ParentNode.Text
                            LastSelectedPath = UncPath
                            ShowProcessingDialog()
                            System.Windows.Forms.Application.DoEvents()
                            My.Forms.MainForm.msg.Text = ""
                        End If
                    End If
                End If
            End If
            ' These flags are set once the type-specific branches are done, before the exits for
            ' "net" nodes and childless nodes.
            _expansionComplete = True
            _expandedFlag = False

            If ParentNode.ImageKey = "net" Then
                Exit Sub
            End If

            ' From here on FirstNode is used directly, so a node with no children must leave here.
            If ParentNode.Nodes.Count = 0 Then
                Exit Sub
            End If

            ' A torch node still in first place marks a domain whose computers have not been
            ' listed yet. _isLoadingAccounts decides the third argument passed to
            ' FillTreeWithComputersEXForShares.
            If ParentNode.FirstNode.ImageKey = "torch" Then
                My.Forms.MainForm.msg.Text = "Searching servers in '" & ParentNode.Text & "' domain..."
                If _isLoadingAccounts Then
                    Call FillTreeWithComputersEXForShares(FolderTree, ParentNode, False, "greencomputers", "", True, False, True)
                Else
                    Call FillTreeWithComputersEXForShares(FolderTree, ParentNode, True, "greencomputers", "", True, False, True)
                End If
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
                If ParentNode.Checked Then
                    If ParentNode.Checked Or Not ParentNode.Checked Then
                        ' The guard field is cleared before Checked changes, because setting
                        ' Checked raises the tree's check events. This block only runs while the
                        ' node is checked, so the IIf sets Checked to False.
                        _checkToggleGuard = False
                        ParentNode.Checked = IIf(ParentNode.Checked, False, True)
                    End If
                End If
            End If

            'process for configured server
            If ParentNode.Tag = "server" And ParentNode.FirstNode.Tag = "#SHARE#" Then
                If ParentNode.Nodes.ContainsKey("#SHARE#") Then ParentNode.Nodes.Item("#SHARE#").Remove()
                If ParentNode.Nodes.ContainsKey("#USER_NAME#") Then ParentNode.Nodes.Item("#USER_NAME#").Remove()
                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations " & "'" & ParentNode.Text & "' ..."

                'fill up the shares

                Call ProcessManualUserServerInput(ParentNode.Parent.Parent.Text + "\" + ParentNode.Text, True, ParentNode, False)
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If

            'process for configured server
            If ParentNode.Tag = "Configured Server" And ParentNode.FirstNode.Tag = "#SHARE#" Then
                If ParentNode.Nodes.ContainsKey("#SHARE#") Then ParentNode.Nodes.Item("#SHARE#").Remove()
                If ParentNode.Nodes.ContainsKey("#USER_NAME#") Then ParentNode.Nodes.Item("#USER_NAME#").Remove()
                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations " & "'" & ParentNode.Text & "' ..."

                strTVChild = ParentNode.Name
                'fill up the shares
                Call ProcessManualUserServerInput(strTVChild + "\" + ParentNode.Text, True, ParentNode, False)
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If

            ' For a "scanserver" node, shares are loaded whatever the first child is. The parent's
            ' Text supplies the prefix, and ISProfile is True.
            If ParentNode.Tag = "scanserver" Then
                If ParentNode.Nodes.ContainsKey("#SHARE#") Then ParentNode.Nodes.Item("#SHARE#").Remove()
                If ParentNode.Nodes.ContainsKey("#USER_NAME#") Then ParentNode.Nodes.Item("#USER_NAME#").Remove()
                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations " & "'" & ParentNode.Text & "' ..."
                'fill up the shares
                Call ProcessManualUserServerInput(ParentNode.Parent.Text + "\" + ParentNode.Text, True, ParentNode, True)
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If

            MainPanel.Refresh()

            ' This restore happens in the Try block as well as in the Finally block. Either way
            ' the back end ends up as SQL Server when it started as SQL Server.
            If booBE = True Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If

        Catch ex As Exception
            ' The log names the original event handler, not this method. Errors are logged and the
            ' expansion simply stops where it failed.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_AfterExpand")
        Finally
            If booBE = True Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Walks the direct children of RootNode and loads shares for each "scanserver" node without
    ''' forcing a refresh. Each child is then passed to TraverseSubNodeAndEnumerateShares. That
    ''' method repeats the same "scanserver" check on the child itself before going into its
    ''' descendants.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateShares(ByRef RootNode As TreeNode)
        Try
            If RootNode.Nodes.Count > 0 Then
                For Each SubNode As TreeNode In RootNode.Nodes
                    If SubNode.Tag = "scanserver" Then
                        ' Removing the placeholders first means the shares added next are the only
                        ' children the node has.
                        If SubNode.Nodes.ContainsKey("#SHARE#") Then SubNode.Nodes.Item("#SHARE#").Remove()
                        If SubNode.Nodes.ContainsKey("#USER_NAME#") Then SubNode.Nodes.Item("#USER_NAME#").Remove()
                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations " & "'" & SubNode.Text & "' ..."
                        'fill up the shares
                        Call ProcessManualUserServerInput(SubNode.Parent.Text + "\" + SubNode.Text, False, SubNode, True)
                        System.Windows.Forms.Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                    End If
                    TraverseSubNodeAndEnumerateShares(SubNode)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TraverseEachServerNodeAndEnumerateShares")
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first recursion. The node is processed before its children, and its placeholders are
    ''' removed before its Nodes collection is iterated. There is no Try block here, so an exception
    ''' goes up to the caller's handler.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateShares(ByRef SubNode As TreeNode)
        If SubNode.Tag = "scanserver" Then
            If SubNode.Nodes.ContainsKey("#SHARE#") Then SubNode.Nodes.Item("#SHARE#").Remove()
            If SubNode.Nodes.ContainsKey("#USER_NAME#") Then SubNode.Nodes.Item("#USER_NAME#").Remove()
            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations " & "'" & SubNode.Text & "' ..."
            'fill up the shares
            Call ProcessManualUserServerInput(SubNode.Parent.Text + "\" + SubNode.Text, False, SubNode, True)
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If
        If SubNode.Nodes.Count > 0 Then
            For Each SubNode1 As TreeNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateShares(SubNode1)
            Next
        End If

    End Sub
	''' <summary>
	''' Brings the stored share data up to date for one server string without touching the tree.
	''' ReferenceNode and ISProfile are not used here.
	''' </summary>
	Public Sub ProcessshareinputandConnect(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
		Try
            ' Creates the shared collection if it does not exist yet. LoadSharesToTreeView
            ' replaces it whenever it has servers to query.
            If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Microsoft.VisualBasic.Collection
            Dim booleValueofID As Short
            ' Strips "Report" from ReportHelpers.REPORT_ID and converts the rest, e.g. "Report221"
            ' gives 221, which passes the check below. A value that does not convert to a Short
            ' raises an exception, which is logged.
            booleValueofID = CShort(VB.Replace(ReportHelpers.REPORT_ID, "Report", ""))
            If booleValueofID > 220 Then
                ' A one-entry list is built because CollectShareFolders and AnyStatusMissing work
                ' on lists of server names.
                Dim _objLabels As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
                Dim objValues As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
                If Not _objLabels.Contains(strServerName) Then
                    _objLabels.Add(strServerName)

                End If
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                If blnIsRefresh = False Then
                    ' When not refreshing, shares are collected only if a status is missing for
                    ' this server under "Reports-Enumeration-Shares". The database argument is the
                    ' Access database name or the single SQL database name, depending on the back
                    ' end in force.
                    If Me.AnyStatusMissing(_objLabels, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then
                        CollectShareFolders(_objLabels, False)
                    End If
                Else
                    CollectShareFolders(_objLabels, True)
                End If


                System.Windows.Forms.Cursor.Current = Cursors.Default

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ProcessManualUserServerInput")
        End Try
    End Sub
    ''' <summary>
    ''' Same collection step as ProcessshareinputandConnect, followed by LoadSharesToTreeView. Share
    ''' nodes are then added under ReferenceNode whether or not collection ran.
    ''' </summary>
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
        Try
            If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Microsoft.VisualBasic.Collection

            Dim booleValueofID As Short
            booleValueofID = CShort(VB.Replace(ReportHelpers.REPORT_ID, "Report", ""))
            If booleValueofID > 220 Then

                Dim _objLabels As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
                Dim objValues As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)

                If Not _objLabels.Contains(strServerName) Then
                    _objLabels.Add(strServerName)
                End If
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                If blnIsRefresh = False Then
                    If Me.AnyStatusMissing(_objLabels, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then
                        CollectShareFolders(_objLabels, False)
                    End If
                Else
                    CollectShareFolders(_objLabels, True)

                End If
                ' The same database name and table prefix used for the status check are passed on,
                ' so the tree is filled from the store that was just checked or refreshed.
                LoadSharesToTreeView(_objLabels, ReferenceNode, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator"), True, ISProfile)

                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ProcessManualUserServerInput")
        End Try
    End Sub
	''' <summary>
	''' Reads the stored shares for the given servers and adds one node per row under
	''' p_refParentNode. The query uses an IN list built from the server names.
	''' </summary>
	Private Function LoadSharesToTreeView(ByVal p_arrstrServerNames As System.Collections.Generic.List(Of String), ByVal p_refParentNode As TreeNode, ByVal p_strDBPath As String, ByVal p_strTableName As String, ByVal bln As Boolean, ByVal isprofile As Boolean) As Boolean
        Dim objConnection, objRecordset As Object
		Dim pstrAllComputers As String
		Dim strResults As String

		Dim strServerName As String
		objConnection = Nothing
		objRecordset = Nothing
		strResults = String.Empty
		pstrAllComputers = String.Empty

		Try
            If Not p_arrstrServerNames Is Nothing AndAlso p_arrstrServerNames.Count > 0 Then
                For Each strServerName In p_arrstrServerNames
                    strResults = strServerName
					' Keeps only the text after the first backslash, e.g. "CORP\FS01" becomes
					' "FS01". Single and double quotes are then removed before the name goes into
					' the SQL text.
					If InStr(strResults, "\", CompareMethod.Binary) Then
						strResults = Mid(strResults, InStr(strResults, "\", CompareMethod.Binary) + 1)
					End If
					strResults = Replace(Replace(strResults, "'", ""), """", "")
					' Each name gets a "\\" prefix and is passed through Quotes. Entries are
					' joined with commas and the trailing comma is removed below. Two servers
					' therefore give two quoted "\\FS01"-style entries separated by a comma.
					pstrAllComputers = pstrAllComputers & Quotes("\\" & strResults) & ","
				Next
			End If
			' A non-zero length counts as True. An empty or Nothing server list skips the query
			' and leaves colSharedFoldersInfo as it was.
			If Len(pstrAllComputers) Then
				If (pstrAllComputers.EndsWith(",")) Then
					pstrAllComputers = pstrAllComputers.Remove(Len(pstrAllComputers) - 1, 1)
				End If

                colSharedFoldersInfo = New Microsoft.VisualBasic.Collection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objConnection = CreateObject("ADODB.Connection")
                    If ReportHelpers.OpenConnection(objConnection, p_strDBPath) = True Then
                        objRecordset = CreateObject("ADODB.Recordset")
                        ' Access uses a fixed table name. On SQL Server the table name is
                        ' p_strTableName followed by "tblShares".
                        If ReportHelpers.OpenRecordSet(objRecordset, "Select * from [tblShares] where [ServerName] in (" & pstrAllComputers & ")", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) = True Then


                            Do While Not objRecordset.EOF

                                ' Only "Share Path" decides the node that gets added. DomainName
                                ' and ServerName are passed on with it.
                                Call AddSharesToRespectiveDomain(objRecordset("DomainName").Value, objRecordset("ServerName").Value, objRecordset("Share Path").Value, p_refParentNode, bln, isprofile)
                                objRecordset.MoveNext()
                            Loop
                            ReportHelpers.CloseRecordset(objRecordset, True)
                        End If
                        ReportHelpers.CloseConnection(objConnection)
                    End If

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If ReportHelpers.OpenDBConnectionEx(objConnection, p_strDBPath) = True Then
                        If OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & p_strTableName & "tblShares] where [ServerName] in (" & pstrAllComputers & ")") = True Then
                            Do While Not objRecordset.EOF
                                Call AddSharesToRespectiveDomain(objRecordset("DomainName").Value, objRecordset("ServerName").Value, objRecordset("Share Path").Value, p_refParentNode, bln, isprofile)
                                objRecordset.MoveNext()
                            Loop
                            ReportHelpers.CloseRecordsetEx(objRecordset)
                        End If
                        ReportHelpers.CloseDBConnectionEx(objConnection)
                    End If
                End If

            End If

        Catch Ex As Exception
            ' On failure, the error is logged and the recordset and connection are closed.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")
            ReportHelpers.CloseRecordset(objRecordset, True)
            ReportHelpers.CloseConnection(objConnection)
        End Try
    End Function
    ''' <summary>
    ''' Adds one share node under refParentNode unless a node for the same path already exists.
    ''' Expanding or refreshing a server again therefore does not create duplicates.
    ''' </summary>
    Private Sub AddSharesToRespectiveDomain(ByVal strDomainName As String, ByVal strServerName As String, ByVal strSharePath As String, ByRef refParentNode As System.Windows.Forms.TreeNode, ByVal bln As Boolean, ByVal isprofile As Boolean)
        Dim strTempComputerName As String = String.Empty
        Dim strComputerName As String = String.Empty
        Dim nodchildServerNode As System.Windows.Forms.TreeNode
        Try
            If strServerName.StartsWith("\\") Then
                strComputerName = strServerName.Remove(0, 2)
            End If
            ' The "*$^&@" prefix on the key keeps share keys apart from placeholder keys such as
            ' "#FOLDER#", even if a share path matched one.
            If Not refParentNode.Nodes.ContainsKey("*$^&@" & strSharePath) Then

                nodchildServerNode = refParentNode.Nodes.Add("*$^&@" & strSharePath, strSharePath, "shares", "shares")

                If Not nodchildServerNode.Nodes.ContainsKey("#FOLDER#") Then
                    ' The "#FOLDER#" child makes the share node expandable. When it expands,
                    ' AfterExpandNode sees ImageKey "shares" with that placeholder first and loads
                    ' the share.
                    nodchildServerNode.Nodes.Add("#FOLDER#", "").Tag = "#FOLDER#"
                    nodchildServerNode.Nodes.Item("#FOLDER#").ImageKey = "#FOLDER#"
                End If
                ' The node's Tag is set to the same prefix followed by strTempComputerName.
                refParentNode.Nodes.Item("*$^&@" & strSharePath).Tag = "*$^&@" & strTempComputerName
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharestoRespectiveDomain")
        End Try
    End Sub

End Class
End Namespace
