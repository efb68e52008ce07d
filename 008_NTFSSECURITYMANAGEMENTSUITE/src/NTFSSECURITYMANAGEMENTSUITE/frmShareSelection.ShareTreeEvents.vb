' Handles the check, expand and collapse events of the shared-folder tree view and keeps two
' pieces of form state in step with the checkboxes: mHostShareInfo, the list of HostShareInfo
' entries chosen for processing, and _checkedNodes, the tree nodes currently checked. Checking a
' node adds an entry that is matched by IsHostShareExists, IsServerExists or IsUserFolder
' depending on the node's tag or image, and unchecking removes that entry. GetFolders and
' AddFileNodes fill a folder node from the file system using _currentPath and _currentNode, so
' those must be set before they run; the expand handler sets them just before opening the
' processing dialog, whose DataCollectorObject is this form. Share enumeration goes through
' EnumerateSharesForReport only when the report version exceeds 220.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security
Imports System.Security.Permissions
Imports NTFSSecurityManagementSuiteCommon
Imports System.ServiceProcess
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmShareSelection
    Inherits System.Windows.Forms.Form

#Region "Globals"
#End Region

#Region "Events"
    ''' <summary>
    ''' Builds a DomainUserNameandPasswordInfo from the server and domain arguments and the current
    ''' text of ServerComboBox and PathTextBox; if an assignment throws, the error is logged and the
    ''' partly filled object is still returned rather than Nothing.
    ''' </summary>
    Public Function GetComputerDomainNameUserNamePassword(ByVal ServerName As String, ByVal Handle As Integer, ByVal strDomainName As String) As DomainUserNameandPasswordInfo
        Dim strDomainwithUserName As String = String.Empty
        Dim strUserNameWithDomain As String = String.Empty
        Dim objDomainUserNameandPasswordInfo As New DomainUserNameandPasswordInfo
        Try
            objDomainUserNameandPasswordInfo.ServerName = ServerName
            objDomainUserNameandPasswordInfo.DomainName = strDomainName
            objDomainUserNameandPasswordInfo.UserName = ServerComboBox.Text
            objDomainUserNameandPasswordInfo.Password = PathTextBox.Text
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetComputerDomainNameUserNamePasswordList")
        End Try
        Return objDomainUserNameandPasswordInfo
    End Function

    ''' <summary>
    ''' Handles After Check event of Shared Folder CheckBox
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">Tree View Event Args</param>
    ''' <remarks></remarks>
    Private Sub OnShareNodeAfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvwSharedFolder.AfterCheck
        ' The HostShareInfo built here is used only as a match key for the Where predicates,
        ' unless no match exists and it is added to the list.
        Dim objHostShareInfo As HostShareInfo
        Dim selectedNode As TreeNode = e.Node
        Try
            ' Only a checked node with a selected image goes through the add branch; a checked
            ' node whose SelectedImageIndex is -1 falls through to the removal branch.
            If selectedNode.Checked = True And selectedNode.SelectedImageIndex <> -1 Then
                ' DomainUserName and DomainPassword are passed as the second and third
                ' HostShareInfo arguments in every branch of this handler.
                Dim ReferenceName As String = DomainUserName
                Dim ReferenceType As String = DomainPassword
                ' Nodes carrying this marker tag are keyed by their display text and checked for
                ' duplicates with IsHostShareExists, so one share path is added once.
                If selectedNode.Tag = "*$^&@" Then
                    Dim selectedNodeText As String = selectedNode.Text.Replace("\\", "")
                    objHostShareInfo = New HostShareInfo(selectedNode.Text, ReferenceName, ReferenceType)
                    ' Counts existing entries for which the new object's predicate is true; zero
                    ' means the entry is new and is appended.
                    Dim NodeCount As Integer = mHostShareInfo.Where(AddressOf objHostShareInfo.IsHostShareExists).Count
                    If NodeCount = 0 Then mHostShareInfo.Add(objHostShareInfo)
                    If Not _checkedNodes.Contains(selectedNode) Then _checkedNodes.Add(selectedNode)
                ElseIf selectedNode.Tag = "server" OrElse selectedNode.Tag = "workstations" Then
                    ' Checking a server or workstation node first unchecks every previously
                    ' checked node and drops their entries, so the machine selection replaces any
                    ' earlier one.
                    If _checkedNodes.Count > 0 Then RemoveNodeShares(_checkedNodes)
                    ' Server entries use the UNC root as their path, e.g. a node with text SRV01
                    ' gives \\SRV01, which is what RemoveNodeShares later compares SharePath
                    ' against.
                    objHostShareInfo = New HostShareInfo("\\" & selectedNode.Text, ReferenceName, ReferenceType)
                    Dim NodeCount As Integer = mHostShareInfo.Where(AddressOf objHostShareInfo.IsServerExists).Count
                    If NodeCount = 0 Then mHostShareInfo.Add(objHostShareInfo)
                    If Not _checkedNodes.Contains(selectedNode) Then _checkedNodes.Add(selectedNode)
                Else
                    ' Other nodes, folders and files, are keyed by Name, which holds the full path
                    ' given as the key when GetFolders or AddFileNodes added them, not the short
                    ' display text.
                    Dim selectedNodeText As String = selectedNode.Name.Replace("\\", "")
                    objHostShareInfo = New HostShareInfo(selectedNode.Name, ReferenceName, ReferenceType)
                    Dim NodeCount As Integer = mHostShareInfo.Where(AddressOf objHostShareInfo.IsUserFolder).Count
                    If NodeCount = 0 Then mHostShareInfo.Add(objHostShareInfo)
                    If Not _checkedNodes.Contains(selectedNode) Then _checkedNodes.Add(selectedNode)
                End If
            Else
                ' Unchecking reverses the add: the same three kinds of node are recognised, and
                ' the matching entry is removed only when exactly one match is found.
                Dim strServer As String = selectedNode.FullPath.Replace("Domains  \", "")
                Dim ReferenceName As String = DomainUserName
                Dim ReferenceType As String = DomainPassword
                ' Here SelectedImageIndex 1 also counts as a share, so share nodes are recognised
                ' even when their tag differs.
                If selectedNode.Tag = "*$^&@" OrElse selectedNode.SelectedImageIndex = 1 Then
                    Dim selectedNodeText As String = selectedNode.Text.Replace("\\", "")
                    objHostShareInfo = New HostShareInfo(selectedNode.Text, ReferenceName, ReferenceType)
                    Dim NodeCount As Integer = mHostShareInfo.Where(AddressOf objHostShareInfo.IsHostShareExists).Count
                    Dim Index As Integer = 0
                    If NodeCount = 1 Then
                        ' Looks up the position of the entry with the same SharePath so it can be
                        ' removed by index.
                        For i As Integer = 0 To mHostShareInfo.Count - 1
                            If mHostShareInfo(i).SharePath = objHostShareInfo.SharePath Then
                                Index = i
                                Exit For
                            End If
                        Next
                        mHostShareInfo.RemoveAt(Index)
                    End If
                    ' The node is dropped from _checkedNodes whether or not a list entry was
                    ' removed.
                    If _checkedNodes.Contains(selectedNode) Then _checkedNodes.Remove(selectedNode)
                ElseIf selectedNode.Tag = "server" OrElse selectedNode.Tag = "workstations" Then
                    ' Same \\Text key as in the add branch, so the entry added for this server is
                    ' the one found.
                    objHostShareInfo = New HostShareInfo("\\" & selectedNode.Text, ReferenceName, ReferenceType)
                    Dim NodeCount As Integer = mHostShareInfo.Where(AddressOf objHostShareInfo.IsServerExists).Count
                    Dim Index As Integer = 0
                    If NodeCount = 1 Then
                        For i As Integer = 0 To mHostShareInfo.Count - 1
                            If mHostShareInfo(i).SharePath = objHostShareInfo.SharePath Then
                                Index = i
                                Exit For
                            End If
                        Next
                        mHostShareInfo.RemoveAt(Index)
                    End If
                    If _checkedNodes.Contains(selectedNode) Then _checkedNodes.Remove(selectedNode)
                Else
                    Dim selectedNodeText As String = selectedNode.Name.Replace("\\", "")
                    ' The Name key matches the entry created when this folder or file was checked.
                    objHostShareInfo = New HostShareInfo(selectedNode.Name, ReferenceName, ReferenceType)
                    Dim NodeCount As Integer = mHostShareInfo.Where(AddressOf objHostShareInfo.IsUserFolder).Count
                    Dim Index As Integer = 0
                    If NodeCount = 1 Then
                        For i As Integer = 0 To mHostShareInfo.Count - 1
                            If mHostShareInfo(i).SharePath = objHostShareInfo.SharePath Then
                                Index = i
                                Exit For
                            End If
                        Next
                        mHostShareInfo.RemoveAt(Index)
                    End If
                    If _checkedNodes.Contains(selectedNode) Then _checkedNodes.Remove(selectedNode)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwSharedFolder_AfterCheck")
        End Try
        ' Sits after the Try so the button reflects the tree even when updating the list threw.
        ConfirmButton.Enabled = HasCheckedNodes(tvwSharedFolder)
    End Sub

    ''' <summary>
    ''' Invoked when treeview is collapsed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">TreeViewEventArgs</param>
    ''' <remarks></remarks>
    Private Sub OnNodeSelected(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvwSharedFolder.AfterCollapse
        Dim SelNode As TreeNode
        SelNode = e.Node
        ' Collapsing resets the flag pair that OnNodeAfterExpand sets the other way round.
        _beforeCheckFlag = True
        _afterExpandFlag = False
        ' A folder node (image 2) goes back to the closed-folder image after expanding had
        ' switched it to 3.
        If SelNode.SelectedImageIndex = 2 Then SelNode.ImageIndex = 2
    End Sub

    ''' <summary>
    ''' invoked when treeview is expanded
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">TreeViewEventArgs</param>
    ''' <remarks></remarks>
    Private Sub OnNodeAfterExpand(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvwSharedFolder.AfterExpand
        Dim SelNodename As String
        Dim folderPath As String
        Dim ServerName As String
        Dim strDomainwithUserName As String
        Dim strUserNameWithDomain As Object
        Dim strDomain As String
        Dim DatabaseServerWas As Boolean
        Try
            ' Remembers whether SQL Server was the backend so the setting can be written back at
            ' the end and again in Finally.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                DatabaseServerWas = True
            End If

            ' Clears the per-expand state read by GetFolders and AddFileNodes, then points
            ' _currentNode at the node being expanded.
            _currentNode = Nothing
            _currentPath = String.Empty
            _currentFolderName = String.Empty
            ServerName = ""
            strDomain = ""
            strDomainwithUserName = ""
            strUserNameWithDomain = Nothing
            SelNodename = ""
            _currentNode = e.Node
            folderPath = Trim(_currentNode.Text)

            ' Drops one trailing backslash, e.g. \\SRV01\Data\ becomes \\SRV01\Data.
            If Strings.Right(folderPath, 1) = "\" Then
                folderPath = Mid(folderPath, 1, Len(folderPath) - 1)
            End If
            ' GetFolders and AddFileNodes set _foundChildren to True when they find subfolders or
            ' files, which decides the open-folder image below.
            _foundChildren = False

            ' Images 2 and 4 are the folder and file nodes created by GetFolders and AddFileNodes.
            If (_currentNode.SelectedImageIndex = 2 Or _currentNode.SelectedImageIndex = 4) Then
                ' The #FOLDER# placeholder child means the node has not been filled yet; once
                ' filled, the placeholder is removed so a later expand takes the Else path and
                ' only sets the open image.
                If _currentNode.Nodes.ContainsKey("#FOLDER#") Then
                    _currentPath = _currentNode.Name
                    _currentFolderName = _currentPath
                    ShowProcessingDialog()
                    If _foundChildren = True Then
                        _currentNode.ImageIndex = 3
                    End If
                    _currentNode.Nodes.Item("#FOLDER#").Remove()
                    Exit Sub
                Else
                    _currentNode.ImageIndex = 3
                    Exit Sub
                End If
            ElseIf _currentNode.SelectedImageIndex = 1 And _currentNode.FirstNode.Tag = "#FOLDER#" Then
                If _currentNode.Nodes.ContainsKey("#FOLDER#") Then _currentNode.Nodes.Item("#FOLDER#").Remove()
                ' Enumeration runs with the parent node's text as server name and refresh set,
                ' forcing a new enumeration.
                ProcessshareinputandConnect(_currentNode.Parent.Text, True, _currentNode, True)

                ' The folder text must parse as a UNC path and its computer must resolve to a
                ' non-empty domain before the folder listing dialog is opened.
                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(folderPath, ServerName) Then
                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ServerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomain, strDomainwithUserName, strUserNameWithDomain) Then
                        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain) Then
                            _currentPath = _currentNode.Text
                            _currentFolderName = _currentPath
                            ShowProcessingDialog()
                            ' Lets pending window messages run after the dialog before the main
                            ' form's status text is cleared.
                            Application.DoEvents()
                            My.Forms.MainForm.msg.Text = ""
                        End If
                    End If
                End If
            End If

            ' Marks that an expand has completed; OnNodeSelected sets these two flags back the
            ' other way.
            _afterExpandFlag = True
            _beforeCheckFlag = False
            If DatabaseServerWas Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_AfterExpand")
        Finally
            ' Repeats the restore so SQL Server is still selected when an exception ends the Try
            ' early.
            If DatabaseServerWas Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End Try
    End Sub

    ''' <summary>
    ''' Invoked before check in Treeview 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">Treeview Cancel Event Args</param>
    ''' <remarks></remarks>
    Private Sub OnNodeBeforeCheck(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tvwSharedFolder.BeforeCheck
        ' Runs before the check state changes, so it can clear a conflicting check elsewhere
        ' first.
        Dim selectedNode As TreeNode = e.Node
        Dim childNode As TreeNode = selectedNode.FirstNode
        ' Toggling a share node (image 1) clears its parent's check so parent and share are not
        ' both selected; that uncheck raises AfterCheck on the parent, which removes its entry.
        If selectedNode.SelectedImageIndex = 1 Then
            If selectedNode.Parent IsNot Nothing Then
                If selectedNode.Parent.Checked Then
                    selectedNode.Parent.Checked = False
                End If
            End If
        ElseIf selectedNode.SelectedImageIndex = 2 OrElse selectedNode.SelectedImageIndex = 4 Then
            ' For a folder or file, the first segment after the leading \\ is the server name,
            ' e.g. Name \\SRV01\Data\Docs gives SRV01; a checked node in _checkedNodes with that
            ' text is unchecked.
            Dim selectedNodeText As String = selectedNode.Name.Replace("\\", "")
            Dim sharename As String = selectedNodeText.Substring(0, selectedNodeText.IndexOf("\"))
            If _checkedNodes.Count > 0 Then
                For Each serverNode As TreeNode In _checkedNodes
                    If serverNode.Text = sharename Then
                        If Not serverNode.Checked Then Exit For
                        serverNode.Checked = False
                        Exit For
                    End If
                Next
            End If
        ElseIf selectedNode.Tag = "server" Then
        End If
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Launches Processing Dialog
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ShowProcessingDialog()
        ' Each call creates a new controller; GetFolders and AddFileNodes report progress through
        ' mobjProcessingDialog, so it is assigned here before they use it.
        mobjProcessingDialog = New ProgressDialogController
        mobjProcessingDialog.DialogCaption = "Enumerating..."
        mobjProcessingDialog.DataCollectorObject = Me
        mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialog
        mobjProcessingDialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' Invoked by Processing Dialog in order to collect
    ''' Shared Folder info from Server
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessshareinputandConnect(ByVal strServerName As String, ByVal blnIsRefresh As Boolean,
                                             ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
        Try

            ' Creates the shared folder collection on first use.
            If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection

            ' REPORT_ID with "Report" removed is converted to Short, e.g. Report230 gives 230,
            ' which passes the check below; a non-numeric remainder throws and is logged by the
            ' Catch.
            Dim dReportVersion As Short = Replace(ReportHelpers.REPORT_ID, "Report", "")
            If dReportVersion > 220 Then
                Dim colListOfServerNames As New List(Of String)
                Dim dicEnumerator As New Dictionary(Of String, String)
                If Not colListOfServerNames.Contains(strServerName) Then colListOfServerNames.Add(strServerName)

                Cursor.Current = Cursors.WaitCursor
                ' Without refresh, enumeration runs only when AnyShareWithoutStatus reports a
                ' share lacking status in the Enumerator store, named by DbName for MS Access and
                ' SingleSQLDbName otherwise; with refresh it enumerates unconditionally.
                If Not blnIsRefresh Then
                    If AnyShareWithoutStatus(colListOfServerNames, "Reports-Enumeration-Shares",
                                            IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess,
                                                StartupModule.GObj_DataHandler.DbName("Enumerator"),
                                                StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                        EnumerateSharesForReport(colListOfServerNames, False)
                    End If
                Else
                    EnumerateSharesForReport(colListOfServerNames, True)
                End If
                Cursor.Current = Cursors.Default
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ProcessManualUserServerInput")
        End Try
    End Sub

    ''' <summary>
    ''' Unchecks the checked nodes and removes their entries from the selected share list
    ''' </summary>
    ''' <param name="subFolderList">List Of SharedFolder Nodes</param>
    ''' <remarks></remarks>
    Private Sub RemoveNodeShares(ByVal subFolderList As List(Of TreeNode))
        ' Detaching the handlers keeps the Checked = False assignments below from re-entering
        ' OnShareNodeAfterCheck and OnNodeBeforeCheck; both are reattached at the end.
        RemoveHandler tvwSharedFolder.AfterCheck, AddressOf OnShareNodeAfterCheck
        RemoveHandler tvwSharedFolder.BeforeCheck, AddressOf OnNodeBeforeCheck
        Dim mNodes As New List(Of TreeNode)
        If subFolderList IsNot Nothing Then
            ' Walks _checkedNodes, while the argument is only tested for Nothing; unchecked nodes
            ' are collected into mNodes first because _checkedNodes cannot be changed while it is
            ' being enumerated.
            For Each SFNode As TreeNode In _checkedNodes
                If SFNode.Checked = True Then
                    SFNode.Checked = False
                    mNodes.Add(SFNode)
                End If
            Next
        End If
        ' Each collected node leaves _checkedNodes and its entry is removed, keyed as in
        ' OnShareNodeAfterCheck: servers by \\Text, shares by Text, folders and files by Name.
        For Each SFNode1 As TreeNode In mNodes
            If _checkedNodes.Contains(SFNode1) = True Then
                _checkedNodes.Remove(SFNode1)
                Dim NodeCount, i, index As Integer
                NodeCount = 0
                index = 0
                If SFNode1.Tag = "server" Then
                    Dim objHostShareInfo As HostShareInfo
                    ' Empty credentials are enough because this object is only used to match
                    ' existing entries.
                    objHostShareInfo = New HostShareInfo("\\" & SFNode1.Text, String.Empty, String.Empty)
                    NodeCount = mHostShareInfo.Where(AddressOf objHostShareInfo.IsServerExists).Count
                    If NodeCount = 1 Then
                        For i = 0 To mHostShareInfo.Count - 1
                            If mHostShareInfo.Item(i).SharePath = "\\" & SFNode1.Text Then
                                index = i
                                Exit For
                            End If
                        Next
                        mHostShareInfo.RemoveAt(index)
                    End If
                ElseIf SFNode1.SelectedImageKey = "shares" Then
                    Dim objHostShareInfo As HostShareInfo
                    Dim Indexes As New List(Of Integer)

                    ' Share nodes here are recognised by the "shares" image key rather than by
                    ' tag.
                    objHostShareInfo = New HostShareInfo(SFNode1.Text, String.Empty, String.Empty)
                    NodeCount = mHostShareInfo.Where(AddressOf objHostShareInfo.IsHostShareExists).Count
                    If NodeCount = 1 Then
                        For i = 0 To mHostShareInfo.Count - 1
                            If mHostShareInfo.Item(i).SharePath = SFNode1.Text Then Indexes.Add(i)
                        Next
                        If Indexes.Count > 0 Then
                            For Each index1 As Integer In Indexes
                                mHostShareInfo.RemoveAt(index1)
                            Next
                        End If

                    End If

                ElseIf SFNode1.SelectedImageKey = "Folder" OrElse SFNode1.SelectedImageKey = "File" Then
                    Dim objHostShareInfo As HostShareInfo
                    Dim Indexes As New List(Of Integer)
                    objHostShareInfo = New HostShareInfo(SFNode1.Name, String.Empty, String.Empty)
                    NodeCount = mHostShareInfo.Where(AddressOf objHostShareInfo.IsUserFolder).Count
                    If NodeCount = 1 Then
                        For i = 0 To mHostShareInfo.Count - 1
                            If mHostShareInfo.Item(i).SharePath = SFNode1.Name Then Indexes.Add(i)
                        Next
                        If Indexes.Count > 0 Then
                            For Each index1 As Integer In Indexes
                                mHostShareInfo.RemoveAt(index1)
                            Next
                        End If
                    End If
                End If
            End If
        Next
        AddHandler tvwSharedFolder.AfterCheck, AddressOf OnShareNodeAfterCheck
        AddHandler tvwSharedFolder.BeforeCheck, AddressOf OnNodeBeforeCheck
    End Sub

    ''' <summary>
    ''' Collect Folders from server
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GetFolders()
        Dim childNode As TreeNode
        Dim strDirectories As String()
        Dim intCounter As Integer
        Try
            ' Lists the subfolders of _currentPath, which OnNodeAfterExpand sets before opening
            ' the dialog.
            strDirectories = Directory.GetDirectories(_currentPath & "\")
            If strDirectories.Length > 0 Then
                intCounter = 0
                Me.tvwSharedFolder.BeginUpdate()
                For Each folderPath As String In strDirectories
                    Dim dirInfo As New DirectoryInfo(folderPath)
                    ' Folders with the System attribute are skipped and get no node.
                    If (dirInfo.Attributes And FileAttributes.System) = FileAttributes.System Then
                        Continue For
                    Else
                        ' Nodes are added only while a processing dialog exists and the report has
                        ' not been cancelled; cancelling ends the loop.
                        If mobjProcessingDialog IsNot Nothing Then
                            If Not NtfsSecurityReports.ReportHelpers.isReportCancelled Then
                                ' The key is the full path and the text the folder name, with
                                ' images 2 and 2; the check handlers later use that key as the
                                ' selection path.
                                childNode = _currentNode.Nodes.Add(folderPath, dirInfo.Name, 2, 2)
                                mobjProcessingDialog.SetProgress(intCounter, strDirectories.Length)
                                intCounter += 1
                            Else
                                Me.tvwSharedFolder.EndUpdate()
                                Exit For
                            End If
                        End If
                        ' Each new folder gets a #FOLDER# placeholder so it shows an expand box;
                        ' expanding it later replaces the placeholder with real children.
                        If Not childNode.Nodes.ContainsKey("#FOLDER#") Then
                            childNode.Nodes.Add("#FOLDER#", "Searching for Folder").Tag = "#FOLDER#"
                            childNode.Nodes.Item("#FOLDER#").ImageKey = "torch"
                        End If
                        ' Set for every non-system folder reached, which makes the expand handler
                        ' show the open image.
                        _foundChildren = True
                    End If
                Next
                Me.tvwSharedFolder.EndUpdate()
            Else
                _foundChildren = False
            End If
            ' Files are listed after the folders, under the same node.
            AddFileNodes(_currentPath, _currentNode)
        Catch ex As Exception
            ' Ends the update here too so a failed listing does not leave the tree frozen.
            Me.tvwSharedFolder.EndUpdate()
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetFolders")
        End Try
    End Sub

    ''' <summary>
    ''' Collect Files from Server
    ''' </summary>
    ''' <param name="strCurrentFolderPath">String</param>
    ''' <param name="selectedTreeNode">TreeNode</param>
    ''' <remarks></remarks>
    Private Sub AddFileNodes(ByVal strCurrentFolderPath As String, ByVal selectedTreeNode As TreeNode)
        Dim intCounter As Integer
        Dim strFiles() As String
        Dim strFile As String
        Dim fileNode As TreeNode
        Try
            intCounter = 0
            ' Lists the files directly inside the folder; subfolders were already handled by
            ' GetFolders.
            strFiles = Directory.GetFiles(strCurrentFolderPath)
            If strFiles.Length > 0 Then
                Me.tvwSharedFolder.BeginUpdate()
                For Each strFile In strFiles
                    ' fileNode only supplies the file name; the node placed in the tree is created
                    ' by Nodes.Add with the full path as key and image 4.
                    fileNode = New TreeNode()
                    fileNode.Text = Path.GetFileName(strFile)
                    If mobjProcessingDialog IsNot Nothing Then
                        If Not NtfsSecurityReports.ReportHelpers.isReportCancelled Then
                            selectedTreeNode.Nodes.Add(strFile, fileNode.Text, 4, 4)
                            mobjProcessingDialog.SetProgress(intCounter, strFiles.Length)
                            intCounter += 1
                        Else
                            Me.tvwSharedFolder.EndUpdate()
                            Exit For
                        End If
                    End If
                Next
                Me.tvwSharedFolder.EndUpdate()
                ' Any files at all set _foundChildren, even when the loop stopped early on
                ' cancellation.
                _foundChildren = True
            Else
                ' With no files the result from GetFolders is kept unchanged.
                If _foundChildren <> True Then _foundChildren = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Invoked by Processing Dialog in order to collect
    ''' Shared Folder info for particular Server
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessSpecificShareForServer(ByVal strServerName As String, ByVal blnIsRefresh As Boolean,
                                             ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
        Try
            If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection
            ' Follows the same version check and enumerate-if-needed steps as
            ' ProcessshareinputandConnect, then loads the enumerated shares under ReferenceNode.
            Dim dReportVersion As Short = Replace(ReportHelpers.REPORT_ID, "Report", "")
            If dReportVersion > 220 Then
                Dim colListOfServerNames As New List(Of String)
                Dim dicEnumerator As New Dictionary(Of String, String)
                If Not colListOfServerNames.Contains(strServerName) Then colListOfServerNames.Add(strServerName)
                Cursor.Current = Cursors.WaitCursor
                If Not blnIsRefresh Then
                    If AnyShareWithoutStatus(colListOfServerNames, "Reports-Enumeration-Shares",
                                            IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess,
                                                StartupModule.GObj_DataHandler.DbName("Enumerator"),
                                                StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                        EnumerateSharesForReport(colListOfServerNames, False)
                    End If
                Else
                    EnumerateSharesForReport(colListOfServerNames, True)
                End If

                ' Uses the same database and table names as the status check, so the loaded shares
                ' come from the store that was just enumerated.
                LoadSharesToTreeView2(colListOfServerNames, ReferenceNode, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess,
                                                StartupModule.GObj_DataHandler.DbName("Enumerator"),
                                                StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.GObj_DataHandler.GetTableResName("Enumerator"), True, ISProfile)

                Cursor.Current = Cursors.Default
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ProcessManualUserServerInput")
        End Try
    End Sub

#End Region

End Class
End Namespace
