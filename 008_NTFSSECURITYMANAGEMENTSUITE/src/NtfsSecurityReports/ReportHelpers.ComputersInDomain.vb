' Fills a TreeView with the computers recorded for one domain, reading them from an Access file or
' from a SQL Server table depending on the configured backend. It first checks whether the servers
' table already has rows for the domain. If it has none, it asks the NTFSSecSuiteSupport.ARKInfo
' COM component to gather them, then reopens the table and walks the rows. Each row becomes a
' node, grouped under domain controller, server or workstation headings when a domain node is
' given, or added flat at the tree root otherwise. Connections are closed in one exit block, which
' both the normal path and the error handler reach.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

	''' <summary>
	''' When ABWithRoot is True and ANodeDomain is set, the domain name comes from that node, and
	''' the node's first child is treated as a placeholder. Otherwise AStr_DomainName is used and
	''' ATree is cleared before filling. AStr_SelPict is used as both the image and the selected
	''' image of each computer node. The result is set to True before any database work, and nothing
	''' in this function sets it to False.
	''' </summary>
	Public Function GetComputersInDomain(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
			' Any runtime error jumps to Err_Proc, which logs it and resumes at Exit_Proc, so
			' connections opened so far still get closed.
			On Error GoTo Err_Proc
			Dim ASConnection As Object
			Dim ARsSQLConnect As Object
			Dim ARKInfo As Object
			Dim ANodServer As TreeNode
			Dim ANodX As TreeNode
			Dim ACnComputers As Object = Nothing
			Dim ARsComputers As Object = Nothing
			Dim AConnectionStatus As Boolean
			Dim AssignedEvents As Boolean
			Dim AComputerName As String
			Dim AServerType As String
			Dim AsSQLComputers As String = String.Empty
			Dim AStatus As Boolean
			Dim AIntX As Int16
			ASConnection = Nothing
			ARsSQLConnect = Nothing
			AConnectionStatus = False
			AssignedEvents = False
			' If ABWithRoot is True but ANodeDomain is Nothing, the name falls back to
			' AStr_DomainName, just as when ABWithRoot is False.
			If ABWithRoot = True And (ANodeDomain Is Nothing = False) Then
				AComputerName = ANodeDomain.Text
			Else
				AComputerName = AStr_DomainName
			End If

			GetComputersInDomain = True
			If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				AsSQLComputers = NTFS_MDB_COMPUTER_QUERY
			ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
				AsSQLComputers = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"
			End If

			' Single quotes are doubled so that a name such as O'Neil becomes O''Neil inside the
			' SQL literal.
			AsSQLComputers = AsSQLComputers & " where [Domain Name]='" & Replace(AComputerName, "'", "''") & "'"

			' HasData decides whether rows for this domain already exist. The second argument is
			' the Access file path or the SQL database name, matching the backend.
			AStatus = HasData(AsSQLComputers, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName()))
			If AStatus = False Then
				ARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
				With ARKInfo
					.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
					If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
						.IsMDB = True
					ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
						.IsMDB = False
						' The condition 1=2 opens the servers table with its columns but no rows,
						' and this empty recordset is handed to the component as rsSQLConnct. If
						' opening fails, the function leaves at once, before any tree change.
						AStatus = GetSQLRecordSet(ASConnection, ARsSQLConnect, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2")
						If AStatus = False Then
							Exit Function
						End If
						.rsSQLConnct = ARsSQLConnect
					Else
					End If
					' Passes the domain name, the Access file path and 0 to the component. When it
					' reports no error, its GetComputersInDomain value replaces AComputerName, and
					' that value is then used by the second query and by the node keys.
					Call .GetComputersInDomain(AComputerName, mGlob.CurrentPath("NTFSSAMain.lst", True), 0)
					If .HasError = False Then
						AComputerName = .GetComputersInDomain

					Else
					End If
				End With
				' The helper SQL objects are closed and set to Nothing here, so the checks at
				' Exit_Proc skip them on the normal path.
				If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
					CloseRecordsetEx(ARsSQLConnect)
					CloseDBConnectionEx(ASConnection)
					ARsSQLConnect = Nothing
					ASConnection = Nothing
				Else
				End If
				ARKInfo = Nothing

			Else
			End If
			ACnComputers = Nothing : ARsComputers = Nothing
			' Access reads tblServers directly as a forward-only, read-only recordset. SQL Server
			' reads the prefixed MainDBtblServers table, and only if its connection opened.
			If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				ACnComputers = CreateObject("ADODB.Connection", "")
				ARsComputers = CreateObject("ADODB.Recordset", "")
				OpenConnection(ACnComputers, mGlob.CurrentPath("NTFSSAMain.lst", True))
				OpenRecordSet(ARsComputers, "Select * from tblServers where [Domain Name]='" & Replace(AComputerName, "'", "''") & "'", ACnComputers, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
			ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
				If OpenDBConnectionEx(ACnComputers, ADConnectionManager.GetSQLDBName()) = True Then
					mGlob.OpenRecordsetEx(ACnComputers, ARsComputers, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(AComputerName, "'", "''") & "'")
				Else
				End If
			End If

			AIntX = 0
			If ABWithRoot = True And (ANodeDomain Is Nothing = False) Then
				' With no rows, the placeholder child is reused as the message node, and the
				' domain and placeholder icons switch to the error image keys.
				If ARsComputers.EOF Then
					ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
					ANodeDomain.ImageKey = "domainerror"
					ANodeDomain.FirstNode.ImageKey = "computererror"
					ANodeDomain.FirstNode.SelectedImageKey = "computererror"
				Else
					' Removes the placeholder at index 0 before the group headings and computer
					' nodes are added.
					ANodeDomain.Nodes(0).Remove()
					Do While Not ARsComputers.EOF
						' The Server Type value picks the group. A value equal to DC_KEY goes to
						' domain controllers, the literal "Server" goes to SC_KEY, and anything
						' else, including an empty value, goes to workstations.
						AServerType = ARsComputers("Server Type").value.ToString
						If AServerType = DC_KEY Then
							If (ANodeDomain Is Nothing = False) Then
								' Each group heading is created only the first time it is needed.
								' The ContainsKey check stops a second heading from appearing on
								' repeated calls for the same domain node.
								If ANodeDomain.Nodes.ContainsKey(DC_KEY) = False Then
									ANodX = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
									ANodX.Tag = DC_KEY
								Else
								End If
								With ANodeDomain.Nodes(DC_KEY).Nodes
									' The node key is "D", the domain node text, a backslash and
									' the host name, so domain CORP with host FS01 gives
									' "DCORP\FS01". A repeated host row with the same key is
									' skipped.
									If .ContainsKey("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value) = False Then
										ANodServer = .Add("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
										' In this branch, domain controller nodes are tagged
										' DC_KEY, while servers, workstations and all nodes in the
										' other branch are tagged "server".
										ANodServer.Tag = DC_KEY
										If ABWithSelectedPicture = True Then
											' When ABWithSelectedPicture is True, the selected
											' image becomes greencomputersel instead of
											' AStr_SelPict.
											ANodServer.SelectedImageKey = "greencomputersel"
										Else
										End If
									Else
									End If
								End With
							Else
								With ATree.Nodes
									.Add("D" & AComputerName & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
								End With
								ATree.Nodes.Item("D" & AComputerName & "\" & ARsComputers("Host Name").value).Tag = "server"
							End If

						ElseIf AServerType = "Server" Then
							If (ANodeDomain Is Nothing = False) Then
								If ANodeDomain.Nodes.ContainsKey(SC_KEY) = False Then
									ANodX = ANodeDomain.Nodes.Add(SC_KEY, SC_TEXT)
									ANodX.Tag = SC_KEY
								Else
								End If
								With ANodeDomain.Nodes(SC_KEY).Nodes
									If .ContainsKey("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value) = False Then
										ANodServer = .Add("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
										ANodServer.Tag = "server"
										If ABWithSelectedPicture = True Then
											ANodServer.SelectedImageKey = "greencomputersel"
										Else
										End If
									Else
									End If
								End With
							Else
								With ATree.Nodes
									.Add("D" & AComputerName & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)

								End With
								ATree.Nodes.Item("D" & AComputerName & "\" & ARsComputers("Host Name").value).Tag = "server"
							End If
						Else
							If (ANodeDomain Is Nothing = False) Then
								If ANodeDomain.Nodes.ContainsKey(WK_KEY) = False Then
									ANodX = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
									ANodX.Tag = WK_KEY
								Else
								End If
								With ANodeDomain.Nodes(WK_KEY).Nodes
									If .ContainsKey("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value) = False Then
										ANodServer = .Add("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
										ANodServer.Tag = "server"
										If ABWithSelectedPicture = True Then
											ANodServer.SelectedImageKey = "greencomputersel"
										Else
										End If
									Else
									End If
								End With
							Else
								With ATree.Nodes
									.Add("D" & AComputerName & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
								End With
								ATree.Nodes.Item("D" & AComputerName & "\" & ARsComputers("Host Name").value).Tag = "server"
							End If
						End If
						ARsComputers.MoveNext()
					Loop
				End If
			Else
				' Clears every existing node in ATree before filling it. An empty result leaves
				' one message node with an empty key and the domainerror image.
				ATree.Nodes.Clear()
				If ARsComputers.EOF Then
					ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
				Else
					Do While Not ARsComputers.EOF
						AServerType = ARsComputers("Server Type").value.ToString
						If AServerType = DC_KEY Then
							' With ABWithRoot False but a domain node supplied, the groups are
							' built under ANodeDomain rather than in the ATree just cleared.
							If (ANodeDomain Is Nothing = False) Then
								If ANodeDomain.Nodes.ContainsKey(DC_KEY) = False Then
									ANodX = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
									ANodX.Tag = DC_KEY
								Else
								End If
								With ANodeDomain.Nodes(DC_KEY).Nodes
									If .ContainsKey("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value) = False Then
										ANodServer = .Add("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
										ANodServer.Tag = "server"
										If ABWithSelectedPicture = True Then
											ANodServer.SelectedImageKey = "greencomputersel"
										Else
										End If
									Else
									End If
								End With
							Else
								With ATree.Nodes
									' With no domain node, computers are added flat at the tree
									' root, keyed with AComputerName instead of a node's text.
									ANodServer = .Add("D" & AComputerName & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
								End With
								' The node just added is looked up again by its key to set its
								' Tag.
								ATree.Nodes.Item("D" & AComputerName & "\" & ARsComputers("Host Name").value).Tag = "server"
								If ABWithSelectedPicture = True Then
									ANodServer.SelectedImageKey = "greencomputersel"
								Else
								End If
							End If

						ElseIf AServerType = "Server" Then
							If (ANodeDomain Is Nothing = False) Then
								If ANodeDomain.Nodes.ContainsKey(SC_KEY) = False Then
									ANodX = ANodeDomain.Nodes.Add(SC_KEY, SC_TEXT)
									ANodX.Tag = SC_KEY
								Else
								End If
								With ANodeDomain.Nodes(SC_KEY).Nodes
									If .ContainsKey("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value) = False Then
										ANodServer = .Add("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
										ANodServer.Tag = "server"
										If ABWithSelectedPicture = True Then
											ANodServer.SelectedImageKey = "greencomputersel"
										Else
										End If
									Else
									End If
								End With
							Else
								' Unlike the controller and workstation cases beside it, this flat
								' server node gets no greencomputersel selected image.
								With ATree.Nodes
									.Add("D" & AComputerName & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)

								End With
								ATree.Nodes.Item("D" & AComputerName & "\" & ARsComputers("Host Name").value).Tag = "server"

							End If
						Else
							If (ANodeDomain Is Nothing = False) Then
								If ANodeDomain.Nodes.ContainsKey(WK_KEY) = False Then
									' The heading text here is the literal "Workstation(s)", while
									' the other branch uses WK_TEXT.
									ANodX = ANodeDomain.Nodes.Add(WK_KEY, "Workstation(s)")
									ANodX.Tag = WK_KEY
								Else
								End If
								With ANodeDomain.Nodes(WK_KEY).Nodes
									If .ContainsKey("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value) = False Then
										ANodServer = .Add("D" & ANodeDomain.Text & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
										ANodServer.Tag = "server"
										If ABWithSelectedPicture = True Then
											ANodServer.SelectedImageKey = "greencomputersel"
										Else
										End If
									Else
									End If
								End With
							Else
								With ATree.Nodes
									ANodServer = .Add("D" & AComputerName & "\" & ARsComputers("Host Name").value, ARsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
								End With
								ATree.Nodes.Item("D" & AComputerName & "\" & ARsComputers("Host Name").value).Tag = "server"
								If ABWithSelectedPicture = True Then
									ANodServer.SelectedImageKey = "greencomputersel"
								Else
								End If
							End If
						End If
						' Advances the forward-only cursor, and the loop ends when EOF is reached.
						ARsComputers.MoveNext()
					Loop
				End If
			End If

' Reached after normal completion and after any error. For SQL Server, it also closes the helper
' recordset and connection if an error left them open during the component stage.
Exit_Proc:
			If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				CloseRecordset(ARsComputers, True)
				CloseConnection(ACnComputers)
			ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
				CloseRecordsetEx(ARsComputers)
				CloseDBConnectionEx(ACnComputers)
				If ARsSQLConnect Is Nothing = False Then CloseRecordsetEx(ARsSQLConnect)
				If ASConnection Is Nothing = False Then CloseDBConnectionEx(ASConnection)
			Else
			End If
			Exit Function
Err_Proc:
			' Logs the error number and description under the names mGlob and
			' GetComputersInDomain. Resume then clears the error and runs the cleanup above.
			mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomain")
			Resume Exit_Proc
	End Function

End Module
End Namespace
