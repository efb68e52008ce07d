' Keeps the state of the permissions-modifier form, prepares the form when it loads and fills its
' folder tree only as nodes are expanded. The public properties wrap private fields, and those
' fields drive the expand handler and the processing dialog. Tree nodes are first given a
' placeholder child ("#FOLDER#" or "#SHARE#"). On expand, the handler removes the placeholder and
' fills in real children based on the node's ImageKey or Tag. During a search a temporary "torch"
' child is shown, and that same marker later tells the handler that a domain node still needs its
' computers listed.
Imports System.ComponentModel
Imports Microsoft.VisualBasic.PowerPacks
Imports System.IO
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    Friend WithEvents InfoLabel2 As System.Windows.Forms.Label
    Friend WithEvents BrowseTab As System.Windows.Forms.TabPage
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents EnterpriseTree As System.Windows.Forms.TreeView
    Friend WithEvents InheritCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DenyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AllowCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ApplyButton2 As System.Windows.Forms.Button
    Friend WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents UserAccountRadio As System.Windows.Forms.RadioButton
    Friend WithEvents GroupAccountRadio As System.Windows.Forms.RadioButton
    Friend WithEvents StatusPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents fraActionTitle As System.Windows.Forms.Panel
    Friend WithEvents HelpPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents lblActionTitle As System.Windows.Forms.Label
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ActionToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents SaveToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ScanToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ActionTableLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainTableLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LineShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents SeparatorLine As Microsoft.VisualBasic.PowerPacks.LineShape

#Region "Public Propertes"

	''' <summary>
	''' Both progress controllers are declared WithEvents so that event handlers in the class can
	''' attach to them with Handles clauses.
	''' </summary>
	Private WithEvents mobjProcessingDialog As NtfsSecurityReports.ProgressDialogController
	Private WithEvents mobjupdateDialog As ProgressDialogController

	''' <summary>
	''' IsErrorFreeStatus, IsSearchLoaded and IsDirectoryEnumerated each live in their own field.
	''' </summary>
	Public Property IsErrorFreeStatus() As Boolean
		Get
			' Backed by _isExporting, so reading or writing this property changes that field
			' directly.
			Return _isExporting
		End Get
		Set
			_isExporting = Value
		End Set
	End Property

	Public Property ErrorDescription() As List(Of String)
		Get
			' Returns the list held in _excludedAccounts by reference, so a caller that adds to it
			' changes the form's own list.
			Return _excludedAccounts
		End Get
		Set
			_excludedAccounts = Value
		End Set
	End Property

	Public Property IsSearchLoaded() As Boolean
		Get
			Return _isLoaded
		End Get
		Set
			_isLoaded = Value
		End Set
	End Property

	''' <summary>
	''' The expand handler sets this to False before each folder enumeration and reads it afterwards
	''' to decide whether the node gets the open-folder icon.
	''' </summary>
	Private _isDirectoryEnumerated As Boolean
	Public Property IsDirectoryEnumerated() As Boolean
		Get
			Return _isDirectoryEnumerated
		End Get
		Set
			_isDirectoryEnumerated = Value
		End Set
	End Property

	Public Property IsBasicAccountSelected() As Boolean
		Get
			' Backed by _isRefreshing.
			Return _isRefreshing
		End Get
		Set
			_isRefreshing = Value
		End Set
	End Property

	Public Property Selectedpath() As List(Of String)
		Get
			' Returns the list stored in _domainNames.
			Return _domainNames
		End Get
		Set
			_domainNames = Value
		End Set
	End Property

	Public Property AllowPermissionList() As List(Of String)
		Get
			' Returns the list stored in _accountNames.
			Return _accountNames
		End Get
		Set
			_accountNames = Value
		End Set
	End Property

	Public Property SelectedAccount() As Dictionary(Of Integer, String)
		Get
			' Returns the dictionary stored in _permissionTags, keyed by Integer.
			Return _permissionTags
		End Get
		Set
			_permissionTags = Value
		End Set
	End Property

	Public Property lstindex() As List(Of Integer)
		Get
			' Returns the list stored in _selectedIndexes.
			Return _selectedIndexes
		End Get
		Set
			_selectedIndexes = Value
		End Set
	End Property

	Public Property selectedaccountname() As String
		Get
			' Returns the string stored in _sidText.
			Return _sidText
		End Get
		Set
			_sidText = Value
		End Set
	End Property

	Public Property selectedaccountSid() As Security.Principal.SecurityIdentifier
		Get
			' Returns the identifier stored in _ownerSid.
			Return _ownerSid
		End Get
		Set
			_ownerSid = Value
		End Set
	End Property

	Public Property SelectedAccountlist() As List(Of String)
		Get
			' Returns the list stored in _groupNames.
			Return _groupNames
		End Get
		Set
			_groupNames = Value
		End Set
	End Property

	Public Property selectedindex() As Integer
		Get
			' Returns the integer stored in _selectedRowIndex.
			Return _selectedRowIndex
		End Get
		Set
			_selectedRowIndex = Value
		End Set
	End Property

	Public Property ConnectInfo() As ConnectionSelInfo
		Get
			' Returns the connection details stored in objconnect.
			Return objconnect
		End Get
		Set
			objconnect = Value
		End Set
	End Property

	Public Property ShareProfObject() As NTFSSuiteDomainScanner.ShareProfileInfo
		Get
			' Returns the share profile stored in _shareProfile.
			Return _shareProfile
		End Get
		Set
			_shareProfile = Value
		End Set
	End Property

#End Region

#Region "Form Load"

	''' <summary>
	''' Activated fires each time the form regains focus, so the toolbar images are set again and
	''' the main form is told no data is available on every activation, not just the first.
	''' </summary>
	Private Sub ApplyToolbarImages(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
		Call NtfsSecurityReports.ReportHelpers.SetToolBarButtonsImage(tbrTools, IconImages)
		My.Forms.MainForm.SetDataAvailable(False)

	End Sub

	Private Sub FormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Any error jumps to L1, where it is logged, and Resume L0 then sends execution back to
		' the cleanup steps.
		On Error GoTo L1

		' Clears the loading, enumerating and validated flags so a fresh form starts with no
		' operation in progress.
		_isLoadingShares = False
		_isEnumerating = False
		_isValidated = False
		fraActionPane.Visible = False
		' Sizes the detail panel to match the toolbar width.
		DetailPanel.Width = ActionToolStrip.Width
		LoadAccounts()
		Call LoadExistingProfiles(Me.DomainCombo)
		' vbCrLf breaks each tab caption into two lines.
		PermissionsTab.Text = "Manually enter" & vbCrLf & " Servers"
		BrowseTab.Text = "Browse Network domains" & vbCrLf & " to select Servers"
		ResetPanels()
		HeaderPanel.BringToFront()
		HeaderPanel.Show()
		GridPanel.BringToFront()
		GridPanel.Show()
		RightsGrid.Rows.Clear()
' Reached both after normal setup and after an error, so the window-update call with 0 and the
' cursor reset always run.
L0:

		NTFSSecurityManagementSuiteCommon.mGlob.LockWindowUpdate(0)
		Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

		Exit Sub
L1:

		Call WriteToLog(Err().Number, Err().Description, MODULE_NAME, "Form_Load")
		Resume L0
	End Sub

	''' <summary>
	''' Returns the panels and grids to their empty starting layout.
	''' </summary>
	Private Sub ResetPanels()
		HeaderPanel.BringToFront()
		HeaderPanel.Show()
		SecondaryGrid.Rows.Clear()
		SelectionGrid.Rows.Clear()
		GridPanel.Show()
		GridPanel.BringToFront()
		RightsGrid.Rows.Clear()
		' Puts placeholder text in the apply-onto combo box, and disabling ButtonPanel blocks its
		' buttons until other code enables them again.
		cmboxRightsOption.Text = "--Select Applyonto option--"
		ButtonPanel.Enabled = False
	End Sub

#End Region

#Region "Tree Control Activities"

	''' <summary>
	''' Runs after a FolderTree node collapses and changes an open-folder icon back to the
	''' closed-folder icon.
	''' </summary>
	Private Sub RestoreFolderIcons(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTree.AfterCollapse
		Dim objCurNode As TreeNode
		objCurNode = e.Node
		' Collapsing sets _checkSuppressed and clears _ignoreNextCheck; the expand handler does
		' the reverse once it finishes.
		_checkSuppressed = True
		_ignoreNextCheck = False
		If objCurNode.ImageKey = "Openfolder" Then
			objCurNode.ImageKey = "Folder"
			objCurNode.SelectedImageKey = "Folder"
		End If
		If objCurNode.ImageKey = "RootDir" Then
			objCurNode.ImageKey = "RootDir"
			objCurNode.SelectedImageKey = "RootDir"
		End If
	End Sub

	Private Sub EnterpriseTreeAfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTree.AfterExpand
		Try

		' Clears the shared node, path and filter so that values from an earlier expand are not
		' carried into this one.
		_currentNode = Nothing

		_currentPath = String.Empty
		_groupFilter = String.Empty

		Dim strselectedpath As String = ""
		Dim strDomainName As String = ""
		Dim strComputerName As String = ""
		Dim objname As Object = Nothing
		Dim strUncPath As String = ""
		Dim stuserdomain As String = ""
		Dim stuserpassword As String = ""
		Dim UncPath As String
		_currentNode = e.Node
		UncPath = Trim(_currentNode.Text)
		' Drops one trailing backslash, so "\\SRV1\Data\" becomes "\\SRV1\Data" before the
		' computer name is taken from it.
		If (Microsoft.VisualBasic.Right(UncPath, 1) = "\") Then
			UncPath = Microsoft.VisualBasic.Mid(UncPath, 1, Len(UncPath) - 1)
		End If
		IsDirectoryEnumerated = False
		' Folder and file nodes that still have their placeholder are enumerated through the
		' processing dialog. The placeholder is removed afterwards whether or not enumeration
		' worked, so the next expand does not enumerate again.
		If (_currentNode.ImageKey = "Folder" Or _currentNode.ImageKey = "File") Then
			If (_currentNode.Nodes.ContainsKey("#FOLDER#")) Then
				_currentPath = _currentNode.Name
				_groupFilter = _currentPath
				Call ShowProcessingDialog()
				' Only the dialog run can have set the flag back to True, because it was cleared
				' just before.
				If (IsDirectoryEnumerated = True) Then
					_currentNode.ImageKey = "Openfolder"
					_currentNode.SelectedImageKey = "Openfolder"
				End If
				'Remove the folder from the node.
				_currentNode.Nodes.Item("#FOLDER#").Remove()
				Exit Sub
			End If
			' The node was already filled on an earlier expand, so only its icon changes.
			_currentNode.ImageKey = "Openfolder"
			_currentNode.SelectedImageKey = "Openfolder"
			Exit Sub
		End If
		'Handle the case where the root folder is expanded.
		If (_currentNode.ImageKey = "RootDir" And _currentNode.FirstNode.Tag = "#FOLDER#") Then
			'Remove the dummy node.
			If (_currentNode.Nodes.ContainsKey("#FOLDER#")) Then
				' The placeholder is replaced with a "torch" child that shows a search is running.
				_currentNode.Nodes.Item("#FOLDER#").Remove()
			End If
			If (Not _currentNode.Nodes.ContainsKey("Searching folders and files...")) Then
				_currentNode.Nodes.Add("Searching folders and files...", "Searching folders and files...", "torch", "torch")
			End If
			_ownerName = _currentNode.Text
			If (Not String.Equals(_ownerName, String.Empty, StringComparison.InvariantCultureIgnoreCase)) Then
				_currentPath = _ownerName
				_groupFilter = _currentPath
				ShowProcessingDialog()
				' DoEvents lets the tree repaint before the status message is cleared.
				System.Windows.Forms.Application.DoEvents()
				My.Forms.MainForm.msg.Text = ""
			End If
			' The torch child is removed only if it is still first, so real children added ahead
			' of it stay.
			If _currentNode.Nodes.Item(0).Text = "Searching folders and files..." And _currentNode.Nodes.Item(0).ImageKey = "torch" Then
				_currentNode.Nodes.Item(0).Remove()
			End If
		End If
		If (_currentNode.ImageKey = "ShareList" AndAlso _currentNode.FirstNode.Tag = "#FOLDER#") Then
			If (_currentNode.Nodes.ContainsKey("#FOLDER#")) Then
				_currentNode.Nodes.Item("#FOLDER#").Remove()
			End If
			' For a share-list node, the node text is used as the key to load saved share folders,
			' which are then added through AddSharesFromProfile.
			_sharePath = _currentNode.Text
			If (Not _currentNode.Nodes.ContainsKey("Searching shares...")) Then
				_currentNode.Nodes.Add("Searching shares...", "Searching shares...", "torch", "torch")
			End If
			If (Not String.Equals(_sharePath, String.Empty, StringComparison.InvariantCultureIgnoreCase)) Then
				Dim Info As New List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)
				GetSavedShareFolders(_sharePath, Info)
				AddSharesFromProfile(Info)
			End If
			If _currentNode.Nodes.Item(0).Text = "Searching shares..." And _currentNode.Nodes.Item(0).ImageKey = "torch" Then
				_currentNode.Nodes.Item(0).Remove()
			End If
		End If
		If (_currentNode.Tag = "ScanShares" AndAlso _currentNode.FirstNode.Tag = "#FOLDER#") Then
			'Remove the dummy node.
			If (_currentNode.Nodes.ContainsKey("#FOLDER#")) Then
				_currentNode.Nodes.Item("#FOLDER#").Remove()
			End If
			' The processing dialog runs only when a computer name can be parsed from the path and
			' a non-empty domain is found for it.
			If (GetComputerNameFromUncPath(UncPath, strComputerName)) Then
				If (GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strselectedpath, objname) = True) Then
					If Not ISEmpty(strDomainName) Then
						_currentPath = _currentNode.Text
						ShowProcessingDialog()
						System.Windows.Forms.Application.DoEvents()
						My.Forms.MainForm.msg.Text = ""
					End If
				End If
			End If
		End If
		'Handle the case where the shares is expanded.
		If (_currentNode.ImageKey = "shares" AndAlso _currentNode.FirstNode.Tag = "#FOLDER#") Then
			'Remove the dummy node.
			If (_currentNode.Nodes.ContainsKey("#FOLDER#")) Then
				_currentNode.Nodes.Item("#FOLDER#").Remove()
			End If
			' Under "Configured Servers", the parent node's Name holds the prefix. Otherwise the
			' great-grandparent's text is used. For example, a share under server "SRV1" whose
			' great-grandparent is "CORP" gives "CORP\SRV1".
			If String.Equals(_currentNode.Parent.Parent.Text, "Configured Servers", StringComparison.InvariantCultureIgnoreCase) Then
				ProcessshareinputandConnect(_currentNode.Parent.Name + "\" + _currentNode.Parent.Text, True, _currentNode, True)
			Else
				ProcessshareinputandConnect(_currentNode.Parent.Parent.Parent.Text + "\" + _currentNode.Parent.Text, True, _currentNode, True)
			End If
			If (GetComputerNameFromUncPath(UncPath, strComputerName)) Then
				'Get the user domain and password for the node.

				NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(strComputerName, stuserdomain, stuserpassword)
				If (GetComputerDomainName(strComputerName, stuserdomain, stuserpassword, True, Me.Handle.ToInt32, strDomainName, strselectedpath, objname) = True) Then
					If Not ISEmpty(strDomainName) Then
						_currentPath = _currentNode.Text
						_groupFilter = _currentPath
						ShowProcessingDialog()
						System.Windows.Forms.Application.DoEvents()
						My.Forms.MainForm.msg.Text = ""
					End If
				End If
			End If
		End If
		' Flags are set the opposite way to the collapse handler once the type-specific work is
		' done.
		_ignoreNextCheck = True
		_checkSuppressed = False
		' Network nodes and nodes left with no children need no further filling.
		If _currentNode.ImageKey = "net" Then
			Exit Sub
		End If

		If _currentNode.Nodes.Count = 0 Then
			Exit Sub
		End If

		' A torch as the first child marks a domain whose computers have not been listed;
		' _isInherited decides the third argument passed to the fill call.
		If (_currentNode.FirstNode.ImageKey = "torch") Then
			My.Forms.MainForm.msg.Text = "Searching servers in '" & _currentNode.Text & "' domain..."
			If _isInherited Then
				FillTreeWithComputersEXForShares(Me.FolderTree, _currentNode, False, "greencomputers", "", True, False, True)
			Else
				FillTreeWithComputersEXForShares(Me.FolderTree, _currentNode, True, "greencomputers", "", True, False, True)
			End If
			System.Windows.Forms.Application.DoEvents()
			My.Forms.MainForm.msg.Text = ""
			' The condition comes down to Checked being True, so a checked node ends up unchecked
			' once its computers are filled.
			If _currentNode.Checked AndAlso (_currentNode.Checked Or Not _currentNode.Checked) Then
				_ignoreKeyboardInput = False
				_currentNode.Checked = IIf(_currentNode.Checked = True, False, True)
			End If
		End If
		' For a server node, the domain is taken from the grandparent's text, giving for example
		' "CORP\SRV1".
		If (_currentNode.Tag = "server" And _currentNode.FirstNode.Tag = "#SHARE#") Then
			If (_currentNode.Nodes.ContainsKey("#SHARE#")) Then
				_currentNode.Nodes.Item("#SHARE#").Remove()
			End If
			If (_currentNode.Nodes.ContainsKey("#USER_NAME#")) Then
				_currentNode.Nodes.Item("#USER_NAME#").Remove()
			End If
			My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & _currentNode.Text & "' ..."
			ProcessManualUserServerInput(_currentNode.Parent.Parent.Text & "\" & _currentNode.Text, True, _currentNode, False)
			System.Windows.Forms.Application.DoEvents()
			My.Forms.MainForm.msg.Text = ""
		End If
		' A configured server carries its prefix in its own Name instead of in an ancestor's text.
		If (_currentNode.Tag = "Configured Server" And _currentNode.FirstNode.Tag = "#SHARE#") Then
			If (_currentNode.Nodes.ContainsKey("#SHARE#")) Then
				_currentNode.Nodes.Item("#SHARE#").Remove()
			End If
			If (_currentNode.Nodes.ContainsKey("#USER_NAME#")) Then
				_currentNode.Nodes.Item("#USER_NAME#").Remove()
			End If
			My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & _currentNode.Text & "' ..."
			Dim objNodeTobeAdded As String = _currentNode.Name
			ProcessManualUserServerInput(objNodeTobeAdded & "\" & _currentNode.Text, True, _currentNode, False)
			System.Windows.Forms.Application.DoEvents()
			My.Forms.MainForm.msg.Text = ""
		End If

		' Scan-server nodes are searched on every expand, because no placeholder test comes first,
		' and the final argument is True.
		If (_currentNode.Tag = "scanserver") Then

			If (_currentNode.Nodes.ContainsKey("#SHARE#")) Then
				_currentNode.Nodes.Item("#SHARE#").Remove()
			End If
			If (_currentNode.Nodes.ContainsKey("#USER_NAME#")) Then
				_currentNode.Nodes.Item("#USER_NAME#").Remove()
			End If
			My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & _currentNode.Text & "' ..."
			ProcessManualUserServerInput(_currentNode.Parent.Text & "\" & _currentNode.Text, True, _currentNode, True)
			System.Windows.Forms.Application.DoEvents()
			My.Forms.MainForm.msg.Text = ""
		End If
		ContentPanel.Refresh()
		Catch exp As Exception
		 ' Any exception is logged under the name "tvwEnterprise_AfterExpand", and the tree is
		 ' left as it was when the error occurred.
		 Call WriteToLog(Err().Number, Err().Description, MODULE_NAME, "tvwEnterprise_AfterExpand")

		End Try
	End Sub

#End Region

End Class
End Namespace
