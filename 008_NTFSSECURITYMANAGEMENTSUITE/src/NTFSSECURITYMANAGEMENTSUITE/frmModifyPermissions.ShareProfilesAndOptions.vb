' Reacts to clicks and hovers on the form's tree, manages the Active Directory enumeration
' checkboxes, and shows tooltips for the enumeration buttons. A click on an "Add new profile" node
' tagged "Share" first resets the shared ShareProfObject through ResetPreviousItems and then opens
' the share profile dialog with it; an OK result reloads the saved share profiles into FolderTree.
' A matching node tagged "File Server Profile" instead rebuilds the scan profile branch. The
' checkbox click handlers chain small validators so that at least one enumeration target stays
' ticked, with Servers as the fallback. The file also declares a growable list of share permission
' entries, a password lookup for the chosen user name and a managed layout of the Win32
' NETRESOURCE structure.
#Region "Imports"
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices

#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions

	Inherits System.Windows.Forms.Form
	''====================================================================================================================
	''Name		: frmModifyPermissions --> HandleTreeNodeMouseClick
	''Purpose	: To Handle the Mouse Click event on Configured File Servers in Enterprise Mode.
	''Date     :10.07.2005
	''====================================================================================================================

	Private Sub HandleTreeNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles FolderTree.NodeMouseClick
		Dim nodCur As TreeNode
		Dim objScan As NTFSSuiteDomainScanner.frmShareProfile
		Try

			nodCur = e.Node

			' Placeholder nodes are recognised by their Text, not their key. If the action pane is
			' collapsed to width 0 it is given 300 pixels, and the add-server panel is widened to
			' the toolstrip width plus 300.
			If nodCur.Text = "Click here to add servers" Then
				_isActionPaneVisible = True
				fraActionPane.Visible = True
				If fraActionPane.Width = 0 Then
					fraActionPane.Width = 300
				End If
				AddServerPanel.Width = ActionToolStrip.Width + 300
			End If
			' Text and Tag must both match, because the same "Add new profile" text is also used
			' under the file server profile branch, which the next check tells apart by its
			' different Tag.
			If nodCur.Text = "Add new profile" And nodCur.Tag = "Share" Then
				objScan = New NTFSSuiteDomainScanner.frmShareProfile
				' ShareProfObject is passed ByRef, so it is created here if it is Nothing and
				' cleared otherwise, and the dialog then edits a fresh profile rather than the
				' previous one.
				ResetPreviousItems(ShareProfObject)
				objScan = New NTFSSuiteDomainScanner.frmShareProfile(ShareProfObject)
				objScan.ShowDialog()
				' Only an OK result reloads the profiles and leaves the method. Any other result
				' falls through to the next check, which cannot match because this node's Tag is
				' "Share".
				If objScan.DialogResult = Windows.Forms.DialogResult.OK Then
					MessageBox.Show("Profile created successfully.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
					LoadSavedShareProfiles(FolderTree, True)
					Exit Sub
				End If
			End If

			If nodCur.Text = "Add new profile" And nodCur.Tag = "File Server Profile" Then
				RefreshScanProfileTree()
			End If
		Catch ex As Exception
			' Errors are logged under the label tvwEnterprise_NodeMouseClick, so the log has to be
			' searched for that name.
			NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_NodeMouseClick")
		End Try
	End Sub

	''' <summary>
	''' One access rule on a share path: the account, its FileSystemRights, the access type,
	''' inheritance and propagation flags held as Short codes, and whether the rule is inherited.
	''' Index records the entry's position in ShareCollection.Shares.
	''' </summary>
	Public Structure ShareType
		Dim Index As Integer
		Dim sharepath As String
		Dim AccountName As String
		Dim Permissions As FileSystemRights
		Dim AccessType As Short
		Dim inheritanceflag As Short
		Dim Propagationflag As Short
		Dim Isinherited As Boolean
	End Structure
	''' <summary>
	''' Array of ShareType entries that grows one element per Add. Add and Clear never update
	''' ShareCount, so the number of entries is Shares.Length once Shares is not Nothing.
	''' </summary>
	Public Structure ShareCollection
		Public Shares() As ShareType
		Public ShareCount As Integer

		''' <summary>
		''' Setting the array to Nothing makes the next Add take the first-entry path, so numbering
		''' restarts at index 0.
		''' </summary>
		Public Sub Clear()
			Shares = Nothing
		End Sub

		''' <summary>
		''' Each call copies the array into one more slot and fills the last element, setting its
		''' Index to that position. Example: with two entries, ReDim Preserve Shares(2) gives length
		''' 3, and the new entry goes to index 2 with Index 2.
		''' </summary>
		Public Sub Add(ByVal path As String, ByVal Accountname As String, ByVal permissions As FileSystemRights, ByVal AccessType As Short, ByVal inheritanceflag As Short, ByVal propagationflag As Short, ByVal Isinherited As Boolean)
			' First entry: ReDim Shares(0) creates a single-element array, so Index becomes 0.
			If Shares Is Nothing Then
				ReDim Shares(0)
				Shares(0).Index = Shares.Length - 1
				Shares(0).sharepath = path
				Shares(0).AccountName = Accountname
				Shares(0).Permissions = permissions
				Shares(0).AccessType = AccessType
				Shares(0).inheritanceflag = inheritanceflag
				Shares(0).Propagationflag = propagationflag
				Shares(0).Isinherited = Isinherited
			Else
				' The new upper bound equals the old length, so the array grows by exactly one and
				' Preserve keeps the existing entries.
				ReDim Preserve Shares(Shares.Length)
				Shares(Shares.Length - 1).Index = Shares.Length - 1
				Shares(Shares.Length - 1).sharepath = path
				Shares(Shares.Length - 1).AccountName = Accountname
				Shares(Shares.Length - 1).Permissions = permissions
				Shares(Shares.Length - 1).AccessType = AccessType
				Shares(Shares.Length - 1).inheritanceflag = inheritanceflag
				Shares(Shares.Length - 1).Propagationflag = propagationflag
				Shares(Shares.Length - 1).Isinherited = Isinherited
			End If
		End Sub
	End Structure
	''' <summary>
	''' Prepares a share profile object for a new profile: OperationMode is set to 0, the name is
	''' cleared, and the log, application and database paths are filled. Because the parameter is
	''' ByRef, a Nothing argument is replaced in the caller's variable by a new instance.
	''' </summary>
	Public Sub ResetPreviousItems(ByRef objUserProfileInfoObject As NTFSSuiteDomainScanner.ShareProfileInfo)
		Try
			If IsNothing(objUserProfileInfoObject) Then
				objUserProfileInfoObject = New NTFSSuiteDomainScanner.ShareProfileInfo
			End If
			objUserProfileInfoObject.OperationMode = 0
			objUserProfileInfoObject.ProfileName = String.Empty
			objUserProfileInfoObject.ErrorLogFile = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
			objUserProfileInfoObject.AppPath = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("", False)

			' DatabasePath depends on the backend. With MS Access it is SavedShareProfile.dat in
			' the application folder; otherwise it is the SQL database name. MDBDatabasePath is
			' always set to the .dat file, whatever the backend.
			If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				objUserProfileInfoObject.DatabasePath = System.IO.Path.Combine(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("", False), "SavedShareProfile.dat")
			Else
				objUserProfileInfoObject.DatabasePath = NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName()
			End If
			objUserProfileInfoObject.MDBDatabasePath = System.IO.Path.Combine(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("", False), "SavedShareProfile.dat")

		Catch ex As System.Exception
			' If an exception occurs, the fields set before the failure keep their new values and
			' the rest keep their old ones; the error is only logged.
			NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ResetPreviousItems")
		End Try
	End Sub

	''' <summary>
	''' Builds a "SCAN SHARE" root in trvTree that lists the saved share profile names. When
	''' bAddShareShortcutItem is True, the root's children are cleared first so that reloading does
	''' not duplicate them.
	''' </summary>
	Private Sub LoadExistingShareProfiles(ByRef trvTree As System.Windows.Forms.TreeView, Optional ByVal bAddShareShortcutItem As Boolean = False)
		Dim trvYellowNode As TreeNode
		Dim arrBasicSharePFlist As New List(Of String)
		Dim strProBasic As String
		Dim liBasicSharecount As Integer = 0
		Dim lcounter As Long = 0
		' The wait cursor is restored in Finally, so it also resets after a logged error.
		Cursor.Current = Cursors.WaitCursor
		Try
			If bAddShareShortcutItem = True Then
				trvTree.Nodes.Item("SCAN SHARE").Nodes.Clear()
			End If
			' GetSavedShareProfiles fills the list and reports success. If it succeeds with an
			' empty list, nothing is added. If it fails, the else branch builds the root with a
			' blue underlined "Click here to Add Shares" child instead.
			If NtfsSecurityReports.ReportHelpers.GetSavedShareProfiles(arrBasicSharePFlist) = True Then
				If arrBasicSharePFlist.Count > 0 Then
					' The root is created only once, under the key "SCAN SHARE", so the key
					' lookups that follow find it.
					If trvTree.Nodes.ContainsKey("SCAN SHARE") = False Then
						trvTree.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
						trvTree.Nodes.Item("SCAN SHARE").ImageKey = "dots"
						trvTree.Nodes.Item("SCAN SHARE").SelectedImageKey = "dots"
						trvTree.Nodes.Item("SCAN SHARE").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
						trvTree.Nodes.Item("SCAN SHARE").Text = trvTree.Nodes.Item("SCAN SHARE").Text & ""
					End If

					For Each strProBasic In arrBasicSharePFlist
						If trvTree.Nodes.ContainsKey("SCAN SHARE") Then
							' Every profile child gets the key and Tag "ShareList". The keys
							' repeat across children, so a profile's name can only be read from
							' the node's Text.
							trvYellowNode = trvTree.Nodes.Item("SCAN SHARE").Nodes.Add("ShareList", strProBasic)
							trvYellowNode.Tag = "ShareList"
							trvYellowNode.ImageKey = "ShareList"
							trvYellowNode.SelectedImageKey = "ShareList"

						End If
					Next
				End If
			Else
				trvYellowNode = trvTree.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
				trvYellowNode.ImageKey = "dots"
				trvYellowNode.SelectedImageKey = "dots"
				trvYellowNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
				trvYellowNode.Text = trvYellowNode.Text & ""
				' This replaces the Tahoma bold font set a few lines above; the node is left with
				' the default control font in bold.
				trvYellowNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
				trvYellowNode.Nodes.Add("Share", "Click here to Add Shares in Scan Profiles").ForeColor = Color.Blue
				trvYellowNode.Nodes.Item("Share").NodeFont = New System.Drawing.Font("Tahoma", 8, FontStyle.Underline)
				trvYellowNode.Nodes.Item("Share").ImageKey = "dots"
				trvYellowNode.Nodes.Item("Share").SelectedImageKey = "dots"
			End If
			' Expanding the root in FolderTree shows the added profiles or the add-shares link
			' without a further click.
			If FolderTree.Nodes.ContainsKey("SCAN SHARE") Then
				FolderTree.Nodes.Item("SCAN SHARE").Expand()
			End If
		Catch ex As System.Exception
			NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExitingshareprofilesEnterprise")
		Finally
			Cursor.Current = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Calls the scan profile manager in find mode 2, then clears the children of the
	''' "SCANROOTSlash" node and refills FolderTree with scan profile computers grouped by domain.
	''' The tree is refilled whatever the manager call returns, and any exception is discarded
	''' without logging.
	''' </summary>
	Private Sub RefreshScanProfileTree()
		Try
			Dim lblnSuccess As Boolean

			Dim lnFindMode As Integer = 2
			lblnSuccess = NtfsSecurityReports.ReportHelpers.InvokeScanProfileMgr(lnFindMode, Nothing, Nothing, "IsMissing", "IsMissing")
			FolderTree.Nodes.Item("SCANROOTSlash").Nodes.Clear()
			NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False, True, False, True, False, False, False)
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Shows the hand cursor only over "Add new profile" nodes, and sets every other node back to
	''' the default cursor.
	''' </summary>
	Private Sub HandleTreeNodeMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles FolderTree.NodeMouseHover
		Try
			If e.Node.Text = "Add new profile" Then
				FolderTree.Cursor = Cursors.Hand
			Else
				FolderTree.Cursor = Cursors.Default
			End If
		Catch ex As Exception
			NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_NodeMouseHover")
		End Try
	End Sub

	''' <summary>
	''' Clearing first means repeated clicks rebuild the domain and computer list instead of
	''' appending to it. The top node is expanded after the fill.
	''' </summary>
	Private Sub HandleRefreshClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshButton.Click
		Try
			SharesTreeView.Nodes.Clear()
			NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(SharesTreeView, False, False, "computers", False)
			SharesTreeView.TopNode.Expand()
		Catch ex As Exception
			NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btunRefresh_Click")
		End Try
	End Sub

	''' <summary>
	''' The click and hover handlers for AdButton show identical tooltips, so any change to the text
	''' or style must be made in both.
	''' </summary>
	Private Sub ShowDirectoryComputersTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdButton.Click
		With HelpToolTip
			.Active = True
			.OwnerDraw = False
			.ToolTipIcon = ToolTipIcon.Info
			.ToolTipTitle = "Pelvera NTFS Security Management Suite"
			.ShowAlways = False
			.IsBalloon = False
			.BackColor = Color.AliceBlue
			.Show("Queries your Directory Server to enumerate its computers. This option requires" & Microsoft.VisualBasic.ControlChars.CrLf & " Domain Administrator privilege to connect to your domain controller.", AdButton)
		End With
	End Sub
	Private Sub ShowDirectoryComputersHint(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdButton.MouseHover
		With HelpToolTip
			.Active = True
			.OwnerDraw = False
			.ToolTipIcon = ToolTipIcon.Info
			.ToolTipTitle = "Pelvera NTFS Security Management Suite"
			.ShowAlways = False
			.IsBalloon = False
			.BackColor = Color.AliceBlue
			.Show("Queries your Directory Server to enumerate its computers. This option requires" & Microsoft.VisualBasic.ControlChars.CrLf & " Domain Administrator privilege to connect to your domain controller.", AdButton)
		End With
	End Sub

	''' <summary>
	''' The click and hover handlers for BrowseButton show identical tooltips, so any change to the
	''' text or style must be made in both.
	''' </summary>
	Private Sub ShowNetworkApiComputersTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
		With HelpToolTip
			.Active = True
			.OwnerDraw = False
			.ToolTipIcon = ToolTipIcon.Info
			.ToolTipTitle = "Pelvera NTFS Security Management Suite"
			.ShowAlways = False
			.IsBalloon = False
			.BackColor = Color.AliceBlue
			.Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & Microsoft.VisualBasic.ControlChars.CrLf & "the computers that are currently active in your Network. This option may be used if" & Microsoft.VisualBasic.ControlChars.CrLf & "you have a small network for faster enumeration of computers.", BrowseButton)
		End With
	End Sub
	Private Sub ShowNetworkApiComputersHint(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.MouseHover
		With HelpToolTip
			.Active = True
			.OwnerDraw = False
			.ToolTipIcon = ToolTipIcon.Info
			.ToolTipTitle = "Pelvera NTFS Security Management Suite"
			.ShowAlways = False
			.IsBalloon = False
			.BackColor = Color.AliceBlue
			.Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & Microsoft.VisualBasic.ControlChars.CrLf & "the computers that are currently active in your Network. This option may be used if" & Microsoft.VisualBasic.ControlChars.CrLf & "you have a small network for faster enumeration of computers.", BrowseButton)
		End With
	End Sub


	''' <summary>
	''' The password is looked up in order. A saved profile for the selected user name comes first.
	''' Otherwise, when ConnectInfo is in operation mode 1, the temporary profile table is searched
	''' by its primary key for ConnectInfo.DomainName, and column 2 of the matching row supplies the
	''' password.
	''' </summary>
	Private Sub HandleUserNameSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserNameComboBox.SelectedIndexChanged
		Try
			' When the combo box has no items nothing runs, so the previous password stays.
			' Otherwise the box is cleared first, so a name with no match leaves it empty.
			If UserNameComboBox.Items.Count > 0 Then
				PasswordTextBox.Clear()
				If Not String.IsNullOrEmpty(UserNameComboBox.Text.ToString) Then
					If NTFSSecurityManagementSuiteCommon.ProfileManagment.IsProfileExists(UserNameComboBox.Text.ToString) Then
						PasswordTextBox.Text = NTFSSecurityManagementSuiteCommon.ProfileManagment.GetPasswordForProfile(UserNameComboBox.Text.ToString)
					ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
						Dim drpwd As DataRow = Nothing
						If Not ConnectInfo Is Nothing AndAlso ConnectInfo.OperationMode = 1 Then
							drpwd = NTFSSecurityManagementSuiteCommon.ADConnectionManager.TempProfileTable.Rows.Find(ConnectInfo.DomainName)
						End If
						If Not drpwd Is Nothing Then
							PasswordTextBox.Text = drpwd(2).ToString
						End If
					End If
				End If
			End If
		Catch ex As Exception
			NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "cboUserName_SelectedIndexChanged")
		End Try
	End Sub
	''' <summary>
	''' Acts only when Workstations is ticked: answering No unticks it, and answering Yes leaves it
	''' ticked.
	''' </summary>
	Private Sub ConfirmWorkstationEnumeration()
		If AdWorkstationsCheckBox.Checked = True Then
			Dim msg As DialogResult
			msg = MessageBox.Show("Please note that it might take long time to enumerate workstations from the Active Directory depending on your network." & Microsoft.VisualBasic.ControlChars.CrLf & "Are you sure you want to select this enumerate workstations option?", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
			If msg = DialogResult.Yes Then
				AdWorkstationsCheckBox.Checked = True
			Else
				AdWorkstationsCheckBox.Checked = False
			End If
		End If
	End Sub

	''' <summary>
	''' Fallback when Domain Controllers, Servers and Workstations are all unticked. The exclamation
	''' MsgBox has only an OK button, so it returns Ok and Servers is ticked again.
	''' </summary>
	Private Sub ValidateAtLeastOneOption()
		If AdDomainControllersCheckBox.Checked = False AndAlso (AdServersCheckBox.Checked = False And AdWorkstationsCheckBox.Checked = False) Then
			Dim YesNoQuestion As MsgBoxResult = MsgBox(("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option."), MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)

			If YesNoQuestion = MsgBoxResult.Ok Then
				Me.AdServersCheckBox.Checked = True
			End If
		End If
	End Sub

	''' <summary>
	''' Tests only Domain Controllers and Workstations. When called after Servers has been cleared
	''' with both of those also off, it ticks Servers again after the message.
	''' </summary>
	Private Sub ValidateNonServerOptions()
		If AdDomainControllersCheckBox.Checked = False And AdWorkstationsCheckBox.Checked = False Then
			Dim YesNoQuestion As MsgBoxResult = MsgBox(("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option."), MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)

			If YesNoQuestion = MsgBoxResult.Ok Then
				Me.AdServersCheckBox.Checked = True
			End If
		End If
	End Sub

	''' <summary>
	''' Applies the same all-three-unticked test as ValidateAtLeastOneOption, with the operands in a
	''' different order.
	''' </summary>
	Private Sub EnsureAnyOptionSelected()
		If AdWorkstationsCheckBox.Checked = False AndAlso (AdDomainControllersCheckBox.Checked = False And AdServersCheckBox.Checked = False) Then
			Dim YesNoQuestion As MsgBoxResult = MsgBox(("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option."), MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)

			If YesNoQuestion = MsgBoxResult.Ok Then
				Me.AdServersCheckBox.Checked = True
			End If
		End If
	End Sub

	''' <summary>
	''' The confirmation runs first because answering No unticks Workstations. Only after that, and
	''' only when Servers is off, is the Servers fallback checked.
	''' </summary>
	Private Sub HandleEnumerateOptionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdWorkstationsCheckBox.Click
		ConfirmWorkstationEnumeration()
		If AdServersCheckBox.Checked = False Then
			ValidateNonServerOptions()
		End If
	End Sub

	Private Sub HandleOptionsValidation(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdDomainControllersCheckBox.Click
		ValidateAtLeastOneOption()
	End Sub

	Private Sub HandleNonServerValidation(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdServersCheckBox.Click
		ValidateNonServerOptions()
	End Sub

	''' <summary>
	''' Both delegates share one signature: a grid passed ByRef and the values of one row as an
	''' object array.
	''' </summary>
	Public Delegate Sub AddAdvancedAccountGridRow(ByRef ContentGrid As System.Windows.Forms.DataGridView, ByVal values() As Object)
	Public Delegate Sub AddBasicAccountGridRow(ByRef ContentGrid As System.Windows.Forms.DataGridView, ByVal values() As Object)

	''' <summary>
	''' Managed layout of Win32 NETRESOURCE: four integers followed by four strings marshalled as
	''' LPTStr. Field order must match the native structure, because the struct is marshalled by its
	''' layout.
	''' </summary>
	Private Structure NetResource
		Public dwScope As Integer
		Public dwType As Integer
		Public dwDisplayType As Integer
		Public dwUsage As Integer
		<MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
		<MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
		<MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
		<MarshalAs(UnmanagedType.LPTStr)> Public lpProvider As String
	End Structure

End Class
End Namespace
