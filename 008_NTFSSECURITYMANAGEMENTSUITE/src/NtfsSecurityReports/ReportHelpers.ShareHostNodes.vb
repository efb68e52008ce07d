' Reads the computers recorded for one domain from the server table, using either an Access file
' or a SQL database depending on the configured back end, and turns each row into a TreeView node.
' Rows are shown in one of two layouts. In the first, they go under a domain node, grouped by
' server type, and each computer gets a placeholder child for its shares. In the second, they go
' flat into an emptied tree. The connection is opened first, then the recordset. The recordset is
' closed before the connection, and the catch block repeats that cleanup.
#Region "Imports"

Imports NTFSSecurityManagementSuiteCommon

#End Region ' Imports

Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region "Public Methods"

	''' <summary>
	''' Fills ATree or ANodeDomain with one node per server row. AStr_SelPict is the image used when
	''' frmCompareACL or ModifyPermissions is set; otherwise "unchecked1" is used.
	''' ABWithSelectedPicture adds a distinct selected-state icon, and ABWithRoot picks the grouped
	''' layout.
	''' </summary>
	Public Sub AddNodesForShares(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode,
					ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String,
					Optional ByRef AStr_DomainName As String = "",
					Optional ByRef ABWithRoot As Boolean = True,
					Optional ByRef frmCompareACL As Boolean = False,
					Optional ModifyPermissions As Boolean = True)
		Try
			Dim objErr As New Object
			Dim con As Object = Nothing
			Dim rs As Object = Nothing
			Dim nodex As TreeNode
			Dim nodeTemp As TreeNode
			Dim strServerType As String
			Dim bOk As Boolean
			Dim rsOk As Boolean
			Dim strDName As String = String.Empty

			bOk = False
			rsOk = False
			Dim sAD As String

			Try
				Dim i As Short

				' The domain filter comes from the domain node's text only in grouped mode.
				' Otherwise the caller's AStr_DomainName is used, and it defaults to an empty
				' string.
				If (ABWithRoot = True And ANodeDomain IsNot Nothing) Then
					strDName = ANodeDomain.Text
				Else
					strDName = AStr_DomainName
				End If
				' The Access path opens the list file through ADODB. Any other back end goes
				' through the SQL helpers, and every later open and close call must use the same
				' pair.
				If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
					con = CreateObject("ADODB.Connection")
					rs = CreateObject("ADODB.Recordset")
					bOk = OpenConnection(con, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True))
				Else
					bOk = OpenDBConnectionEx(con, ADConnectionManager.GetSQLDBName)
				End If

				If (bOk = True) Then

					If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
						' Single quotes in the domain name are doubled before being placed in the
						' literal, so "O'Neil" becomes 'O''Neil'. The Where text from
						' ADConnectionManager is appended unchanged after the closing quote.
						rsOk = OpenRecordSet(rs, "Select distinct * from tblADServers where [Domain Name]='" & Replace(strDName, "'", "''") & "'" & ADConnectionManager.Where, con, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
					Else
						rsOk = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(con, rs, "Select distinct * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblADServers] where [Domain Name]='" & Replace(strDName, "'", "''") & "'" & ADConnectionManager.Where)
					End If

					If (rsOk = True) Then

						i = 0

						' Grouped layout: rows hang under ANodeDomain inside category nodes.
						' Otherwise every row lands at the top level of ATree.
						If ABWithRoot = True And ANodeDomain IsNot Nothing Then

							' With no rows, the domain node's existing first child is relabelled
							' and given error icons, so the domain node must already have at least
							' one child here.
							If rs.EOF Then
								ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
								ANodeDomain.ImageKey = "domainerror"
								ANodeDomain.FirstNode.ImageKey = "computererror"
								ANodeDomain.FirstNode.SelectedImageKey = "computererror"
							Else
								' The first child, expected to be a placeholder, is removed once
								' real rows exist, so it does not sit beside the category nodes.
								ANodeDomain.Nodes(0).Remove()
								While Not rs.EOF
									strServerType = rs("Server Type").value.ToString

									' Rows are sorted by exact match on Server Type. DC_KEY goes
									' to the DC group, the literal "Server" goes to the SC group,
									' and anything else, including an empty type, goes to the
									' workstation group.
									If strServerType = DC_KEY Then
										If ANodeDomain IsNot Nothing Then
											' Each category node is created on its first matching
											' row and reused afterwards, because it is looked up
											' by key.
											If ANodeDomain.Nodes.ContainsKey(DC_KEY) = False Then
												nodeTemp = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
												nodeTemp.Tag = DC_KEY
											End If
											' The host key is "D", then the domain text, then a
											' backslash, then the host name. For domain CORP and
											' host FS01 this gives "DCORP\FS01". A repeated host
											' in the same category is skipped, which protects
											' against duplicate rows and repeated calls.
											If ANodeDomain IsNot Nothing And ANodeDomain.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rs("Host Name").value) = False Then
												' Either flag selects the caller's picture for both
												' the normal and selected image. Without them, the
												' host shows the unchecked icon.
												If frmCompareACL = True Or ModifyPermissions = True Then
													nodex = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & rs("Host Name").value, rs("Host Name").value, AStr_SelPict, AStr_SelPict)
												Else
													nodex = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & rs("Host Name").value, rs("Host Name").value, "unchecked1", "unchecked1")
												End If
												nodex.Tag = "server"
												' add a child node for the server node
												If nodex.Nodes.ContainsKey(SHARE_TAG) = False Then
													' A keyed dummy child makes the server node
													' expandable before any shares are known. The
													' ContainsKey check keeps it to one dummy per
													' server.
													nodex.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
													nodex.Nodes.Item(SHARE_TAG).ImageKey = SHARE_TAG
												End If
												' This overrides only the selected image, so the
												' normal image chosen above stays.
												If ABWithSelectedPicture = True Then
													nodex.SelectedImageKey = "greencomputersel"
												End If
											End If
										Else
											' With no domain node, the host becomes a top-level
											' ATree node keyed with strDName instead of the node
											' text. It gets no share placeholder and no duplicate
											' check.
											If (frmCompareACL = True Or ModifyPermissions = True) Then
												nodex = ATree.Nodes.Add("D" & strDName & "\" & rs("Host Name").value, rs("Host Name").value, AStr_SelPict, AStr_SelPict)
											Else
												nodex = ATree.Nodes.Add("D" & strDName & "\" & rs("Host Name").value, rs("Host Name").value, "unchecked1", "unchecked1")
											End If
											nodex.Tag = "server"
										End If
									ElseIf strServerType = "Server" Then
										' Member servers follow the same steps as domain
										' controllers, but under the SC category.
										If ANodeDomain IsNot Nothing Then
											If ANodeDomain.Nodes.ContainsKey(SC_KEY) = False Then
												nodeTemp = ANodeDomain.Nodes.Add(SC_KEY, SC_TEXT)
												nodeTemp.Tag = SC_KEY
											End If
											If ANodeDomain.Nodes.Item(SC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rs("Host Name").value) = False Then
												If (frmCompareACL = True Or ModifyPermissions = True) Then
													nodex = ANodeDomain.Nodes.Item(SC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & rs("Host Name").value, rs("Host Name").value, AStr_SelPict, AStr_SelPict)
												Else
													nodex = ANodeDomain.Nodes.Item(SC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & rs("Host Name").value, rs("Host Name").value, "unchecked1", "unchecked1")
												End If
												nodex.Tag = "server"
												' add a child node for the server node
												If nodex.Nodes.ContainsKey(SHARE_TAG) = False Then
													nodex.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
													nodex.Nodes.Item(SHARE_TAG).ImageKey = SHARE_TAG
												End If
												If ABWithSelectedPicture = True Then
													nodex.SelectedImageKey = "greencomputersel"
												End If
											End If
										Else
											If (frmCompareACL = True Or ModifyPermissions = True) Then
												nodex = ATree.Nodes.Add("D" & strDName & "\" & rs("Host Name").value, rs("Host Name").value, AStr_SelPict, AStr_SelPict)
											Else
												nodex = ATree.Nodes.Add("D" & strDName & "\" & rs("Host Name").value, rs("Host Name").value, "unchecked1", "unchecked1")
											End If
											nodex.Tag = "server"
										End If
									Else
										' Every type that is neither DC_KEY nor "Server" is filed
										' as a workstation.
										If ANodeDomain IsNot Nothing Then
											If ANodeDomain.Nodes.ContainsKey(WK_KEY) = False Then
												nodeTemp = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
												nodeTemp.Tag = WK_KEY
											End If
											If ANodeDomain.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rs("Host Name").value) = False Then
												If (frmCompareACL = True Or ModifyPermissions = True) Then
													nodex = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & rs("Host Name").value, rs("Host Name").value, AStr_SelPict, AStr_SelPict)
												Else
													nodex = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & rs("Host Name").value, rs("Host Name").value, "unchecked1", "unchecked1")
												End If
												nodex.Tag = "server"
												' add a child node for the server node
												If nodex.Nodes.ContainsKey(SHARE_TAG) = False Then
													nodex.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
													nodex.Nodes.Item(SHARE_TAG).ImageKey = SHARE_TAG
												End If
												If ABWithSelectedPicture = True Then
													nodex.SelectedImageKey = "greencomputersel"
												End If
											End If
										Else
											If (frmCompareACL = True Or ModifyPermissions = True) Then
												nodex = ATree.Nodes.Add("D" & strDName & "\" & rs("Host Name").value, rs("Host Name").value, AStr_SelPict, AStr_SelPict)
											Else
												nodex = ATree.Nodes.Add("D" & strDName & "\" & rs("Host Name").value, rs("Host Name").value, "unchecked1", "unchecked1")
											End If
											nodex.Tag = "server"
										End If
									End If
									rs.MoveNext()
								End While
							End If
						Else
							' Flat mode empties the whole tree first, so any nodes from earlier
							' calls are lost, including ANodeDomain if it was in this tree.
							ATree.Nodes.Clear()
							If rs.EOF Then
								' The no-rows marker is added with an empty key and the domain
								' error icon.
								ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
							Else
								While Not rs.EOF
									sAD = rs("Server Type").value.ToString
									strServerType = sAD
									' This branch tells apart only DC_KEY and everything else, so
									' "Server" rows take the workstation path.
									If strServerType = DC_KEY Then
										If ANodeDomain IsNot Nothing AndAlso ABWithRoot Then
											If ANodeDomain.Nodes.ContainsKey(DC_KEY) = False Then
												nodeTemp = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
												nodeTemp.Tag = DC_KEY
											End If
											If ANodeDomain.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rs("Host Name").value) = False Then
												If (frmCompareACL = True Or ModifyPermissions = True) Then
													nodex = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & rs("Host Name").value, rs("Host Name").value, AStr_SelPict, AStr_SelPict)
												Else
													nodex = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & rs("Host Name").value, rs("Host Name").value, "unchecked1", "unchecked1")
												End If
												nodex.Tag = "server"
												' add a child node for the server node
												If nodex.Nodes.ContainsKey(SHARE_TAG) = False Then
													nodex.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
													nodex.Nodes.Item(SHARE_TAG).ImageKey = SHARE_TAG
												End If
												If ABWithSelectedPicture = True Then
													nodex.SelectedImageKey = "greencomputersel"
												End If
											End If
										Else
											' Here each row is added straight to ATree with the
											' tag "server" and no share placeholder.
											If (frmCompareACL = True Or ModifyPermissions = True) Then
												nodex = ATree.Nodes.Add("D" & strDName & "\" & rs("Host Name").value, rs("Host Name").value, AStr_SelPict, AStr_SelPict)
											Else
												nodex = ATree.Nodes.Add("D" & strDName & "\" & rs("Host Name").value, rs("Host Name").value, "unchecked1", "unchecked1")
											End If
											nodex.Tag = "server"
										End If
									Else
										If ANodeDomain IsNot Nothing AndAlso ABWithRoot Then
											If ANodeDomain.Nodes.ContainsKey(WK_KEY) = False Then
												nodeTemp = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
												nodeTemp.Tag = WK_KEY
											End If
											If ANodeDomain.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rs("Host Name").value) = False Then
												If (frmCompareACL = True Or ModifyPermissions = True) Then
													nodex = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & rs("Host Name").value, rs("Host Name").value, AStr_SelPict, AStr_SelPict)
												Else
													nodex = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & rs("Host Name").value, rs("Host Name").value, "unchecked1", "unchecked1")
												End If
												nodex.Tag = "server"
												' add a child node for the server node
												If nodex.Nodes.ContainsKey(SHARE_TAG) = False Then
													nodex.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
													nodex.Nodes.Item(SHARE_TAG).ImageKey = SHARE_TAG
												End If
												If ABWithSelectedPicture = True Then
													nodex.SelectedImageKey = "greencomputersel"
												End If
											End If
										Else
											' Non-DC rows are handled the same way: a flat node
											' keyed by "D", strDName, a backslash and the host
											' name.
											If (frmCompareACL = True Or ModifyPermissions = True) Then
												nodex = ATree.Nodes.Add("D" & strDName & "\" & rs("Host Name").value, rs("Host Name").value, AStr_SelPict, AStr_SelPict)
											Else
												nodex = ATree.Nodes.Add("D" & strDName & "\" & rs("Host Name").value, rs("Host Name").value, "unchecked1", "unchecked1")
											End If
											nodex.Tag = "server"
										End If
									End If
									rs.MoveNext()
								End While
							End If
						End If
					End If
					' The recordset is closed whenever the connection opened, even if the query
					' failed and rsOk stayed False.
					If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
						CloseRecordset(rs, True)
					Else
						CloseRecordsetEx(rs)
					End If
				End If
				' The connection close runs whether or not the open succeeded, and uses the helper
				' that matches the back end.
				If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
					CloseConnection(con)
				Else
					CloseDBConnectionEx(con)
				End If

			Catch ex As Exception

				' On any error the recordset and connection are closed and released. The exception goes no further,
				' and the tree keeps whatever nodes were added before the failure.
				Try
					' Each close is wrapped on its own, so a failure closing the recordset still
					' lets the connection close run.
					If Not rs Is Nothing Then
						If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
							CloseRecordset(rs, True)
						Else
							CloseRecordsetEx(rs)
						End If
					End If
				Catch
				End Try
				Try
					If Not con Is Nothing Then
						If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
							CloseConnection(con)
						Else
							CloseDBConnectionEx(con)
						End If
					End If
				Catch
				End Try
				' Clearing the object references releases the COM or database objects once the
				' error path is done with them.
				If Not con Is Nothing Then
					con = Nothing
				End If
				If Not rs Is Nothing Then
					rs = Nothing
				End If

			End Try
		Finally
		End Try

	End Sub 'AddNodesForShares

#End Region ' Public Methods

End Module
End Namespace
