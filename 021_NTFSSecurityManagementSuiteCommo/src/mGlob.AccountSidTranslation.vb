' Turns Windows security identifiers into readable account names, maps SID usage codes to labels,
' and fills a TreeView with the servers and workstations stored for a domain. The two translate
' functions use the same two-pass LookupAccountSid pattern. They differ only in whether the SID
' arrives as a SecurityIdentifier or as raw bytes, and both return the name while also handing it
' back through the username argument. AddNodes reads the tblADServers rows for one domain from
' either the Access or the SQL back end, chosen by ADConnectionManager.BackEndDatabase. It opens,
' reads and closes its connection and recordset within a single call.
Imports VB = Microsoft.VisualBasic
Imports System
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Data.OleDb
Imports DocumentFormat.OpenXml.Packaging
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Security.AccessControl
Imports DocumentFormat.OpenXml
Imports Microsoft.VisualBasic.FileIO
Imports System.ServiceProcess
Imports System.ServiceModel
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization
Imports System.DirectoryServices.ActiveDirectory
Imports ZalvaVik
Imports System.Xml.Linq
Imports System.Windows.Forms
Imports Pelvera.Windows
Imports Pelvera.Windows.FileSystem
Imports Pelvera.Windows.IO
Imports Pelvera.Windows.Text
Imports Pelvera.Common.Utilities.CSV
Imports Pelvera.Windows.Compression
Imports Pelvera.Common.IO
Imports System.Data.SqlClient
Imports Pelvera.Windows.Security
Imports Pelvera.Windows.Application
Imports System.ServiceModel.Description

Partial Public Module mGlob

	''' <summary>
	''' Returns domain\account, or the bare account name when the domain part is empty, or
	''' UNKNOWN_ACCOUNT when both parts come back empty; the same value is left in username.
	''' </summary>
	Public Function TranslateAccountSid(ByVal sid As SecurityIdentifier, ByVal systemname As String, ByRef username As String, ByRef Type As String) As String
		Dim sidLen As Long
		Dim pSid(100) As Byte
		Dim rc As Long
		Dim sAccountName As String = ""
		Dim sDomain1 As String = String.Empty
		Dim sAccountName1 As String = String.Empty
		Dim cbDomainName As Integer
		Dim cbAccount As Integer = 0
		Try
			username = ""
			' GetBinaryForm writes the SID bytes into the front of the 101-byte buffer; a SID is
			' at most 68 bytes, so it fits.
			sid.GetBinaryForm(pSid, 0)
			' The first pass runs with empty buffers and zero counts, so it cannot return names;
			' its purpose is to fill cbAccount and cbDomainName with the buffer sizes the second
			' pass needs.
			If LookupAccountSid(systemname, pSid, sAccountName1, cbAccount, sDomain1, cbDomainName, sidLen) Then
				rc = -1
			Else
				rc = 0
			End If
			' Buffers are padded with spaces to one character more than the reported size, leaving
			' room for the terminating null.
			sAccountName1 = StrDup(cbAccount + 1, " ")
			sDomain1 = StrDup(cbDomainName + 1, " ")
			' The second pass fills the buffers; on success the counts hold the name lengths
			' without the terminator.
			If LookupAccountSid(systemname, pSid, sAccountName1, cbAccount, sDomain1, cbDomainName, sidLen) Then
				rc = -1
			Else
				rc = 0
			End If
			' Substring cuts the unused padding off each buffer. For example, domain length 4
			' "CORP" and account length 5 "Admin" give "CORP\Admin".
			sAccountName = sDomain1.Substring(0, cbDomainName) & "\" & sAccountName1.Substring(0, cbAccount)
			' A SID with an empty domain part yields a string such as "\Everyone", and removing
			' the backslash leaves "Everyone"; a lone "\" becomes empty and falls through to
			' UNKNOWN_ACCOUNT.
			If sAccountName.StartsWith("\") Then
				sAccountName = Trim(sAccountName.Replace("\", ""))
			End If
			If String.IsNullOrEmpty(sAccountName) Then
				username = UNKNOWN_ACCOUNT
			Else
				username = sAccountName
			End If
		Catch ex As Exception
			' On any exception the function still returns username, which holds "" if the failure
			' came after it was reset at the start of the Try.
			sAccountName = ""
		Finally
			sAccountName1 = Nothing
			sDomain1 = Nothing
		End Try
		Return username
	End Function

	''' <summary>
	''' Performs the same lookup as TranslateAccountSid, but takes the SID already in binary form.
	''' </summary>
	Public Function TranslateAccountSidA(ByVal sid As Byte(), ByVal systemname As String, ByRef username As String, ByRef Type As String) As String
		Dim sidLen As Long
		Dim pSid(100) As Byte
		Dim rc As Long
		Dim sAccountName As String = ""
		Dim sDomain1 As String = String.Empty
		Dim sAccountName1 As String = String.Empty
		Dim cbDomainName As Integer
		Dim cbAccount As Integer = 0
		Try
			username = ""
			' The caller's array is used directly in place of the preallocated buffer, so it must
			' hold a complete binary SID.
			pSid = sid
			If LookupAccountSid(systemname, pSid, sAccountName1, cbAccount, sDomain1, cbDomainName, sidLen) Then
				rc = -1
			Else
				rc = 0
			End If
			sAccountName1 = StrDup(cbAccount + 1, " ")
			sDomain1 = StrDup(cbDomainName + 1, " ")
			If LookupAccountSid(systemname, pSid, sAccountName1, cbAccount, sDomain1, cbDomainName, sidLen) Then
				rc = -1
			Else
				rc = 0
			End If
			sAccountName = sDomain1.Substring(0, cbDomainName) & "\" & sAccountName1.Substring(0, cbAccount)
			If sAccountName.StartsWith("\") Then
				sAccountName = Trim(sAccountName.Replace("\", ""))
			End If
			If String.IsNullOrEmpty(sAccountName) Then
				username = UNKNOWN_ACCOUNT
			Else
				username = sAccountName
			End If
		Catch ex As Exception
			sAccountName = ""
		Finally
			sAccountName1 = Nothing
			sDomain1 = Nothing
		End Try
		Return username
	End Function

	''' <summary>
	''' Any value outside 1 to 9 yields "".
	''' </summary>
	Public Sub GetSidUsage(ByVal iType As Long, ByRef SidType As String)
		Try
			SidType = ""
			' The codes follow the Win32 SID_NAME_USE numbering, from 1 for a user through 9 for a
			' computer.
			Select Case iType
				Case 1
					SidType = "User"
				Case 2
					SidType = "Group"
				Case 3
					SidType = "Domain Sid"
				Case 4
					SidType = "Alias"
				Case 5
					SidType = "Well Known Sid"
				Case 6
					SidType = "Deleted Account"
				Case 7
					SidType = "Invalid"
				Case 8
					SidType = "Unknown"
				Case 9
					SidType = "Computer"
				Case Else
					SidType = ""
			End Select
		Catch ex As Exception
			' Errors are logged under this module and procedure name; SidType was already reset to
			' "" at the start, so callers still get a defined value.
			WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "GetSidUsage")
		End Try
	End Sub

	''' <summary>
	''' Lists the hosts stored for one domain as tree nodes. With ABWithRoot True and a domain node,
	''' the rows replace that node's first child; otherwise ATree is cleared and refilled. Hosts go
	''' under group nodes for domain controllers, servers and workstations, and each group is
	''' created the first time it is needed.
	''' </summary>
	Public Sub AddNodes(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
		Dim lTreenode As TreeNode
		Dim SQLLocal As Object = Nothing
		Dim SQLRs As Object = Nothing
		Dim bConnect As Boolean = False
		Dim lDomainName As String = ""
		Dim bOpenRS As Boolean = False
		Dim ITCount As Int16
		Try
			' The domain to query comes from the node's text in root mode and from AStr_DomainName
			' otherwise.
			If ABWithRoot = True And ANodeDomain IsNot Nothing Then
				lDomainName = ANodeDomain.Text
			Else
				lDomainName = AStr_DomainName
			End If
			If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				' The Access back end uses late-bound ADODB objects and a connection built from
				' the NTFSSAMain.lst path; the SQL back end lets OpenDBConnectionEx create the
				' connection.
				SQLLocal = CreateObject("ADODB.Connection")
				SQLRs = CreateObject("ADODB.Recordset")
				bConnect = OpenConnection(SQLLocal, CurrentPath("NTFSSAMain.lst", True))
			Else
				bConnect = OpenDBConnectionEx(SQLLocal, ADConnectionManager.GetSQLDBName())
			End If
			If bConnect = True Then
				If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
					' Single quotes in the domain name are doubled so the SQL literal stays
					' intact; for example, A'B becomes 'A''B'.
					bOpenRS = OpenRecordSet(SQLRs, "Select distinct * from tblADServers where [Domain Name]='" & lDomainName.Replace("'", "''") & "'", SQLLocal, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
				Else
					' The SQL Server table name is built from the prefix returned by
					' GetSQLTablesName.
					bOpenRS = OpenRecordsetEx(SQLLocal, SQLRs, "Select distinct * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblADServers] where [Domain Name]='" & lDomainName.Replace("'", "''") & "'")
				End If
				If bOpenRS = True Then
					ITCount = 0
					If ABWithRoot = True And ANodeDomain IsNot Nothing Then
						If SQLRs.EOF Then
							' An empty result reuses the domain's first child as the message node,
							' so the domain node must already have at least one child here.
							ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
							ANodeDomain.ImageKey = "domainerror"
							ANodeDomain.FirstNode.ImageKey = "computererror"
							ANodeDomain.FirstNode.SelectedImageKey = "computererror"
						Else
							' The child at index 0 is removed before the groups are added, so it
							' must not be one of the DC, SC or WK group nodes.
							ANodeDomain.Nodes.Item(0).Remove()
							While Not SQLRs.EOF
								Dim lServer As String = SQLRs("Server Type").value.ToString
								' Rows whose Server Type equals DC_KEY go under the domain
								' controller group and "Server" goes under the server group. Every
								' other value, including an empty one, goes under the workstation
								' group.
								If lServer = DC_KEY Then
									If Not ANodeDomain Is Nothing Then
										If ANodeDomain.Nodes.ContainsKey(DC_KEY) = False Then
											lTreenode = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
											lTreenode.Tag = DC_KEY
										End If
										' Host keys are "D" + domain text + "\" + host name; for
										' example, domain CORP and host SRV1 give "DCORP\SRV1". An
										' existing key is skipped, so duplicate rows add no second
										' node.
										If Not ANodeDomain Is Nothing And ANodeDomain.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value) = False Then
											lTreenode = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict)
											lTreenode.Tag = "server"
											' The given picture is used for both states unless
											' ABWithSelectedPicture asks for the green selected
											' image.
											If ABWithSelectedPicture = True Then
												lTreenode.SelectedImageKey = "greencomputersel"
											End If
										End If
									Else
										ATree.Nodes.Add("D" & lDomainName & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
									End If
								ElseIf lServer = "Server" Then
									If Not ANodeDomain Is Nothing Then
										If ANodeDomain.Nodes.ContainsKey(SC_KEY) = False Then
											lTreenode = ANodeDomain.Nodes.Add(SC_KEY, SC_TEXT)
											lTreenode.Tag = SC_KEY
										End If
										If ANodeDomain.Nodes.Item(SC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value) = False Then
											lTreenode = ANodeDomain.Nodes.Item(SC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict)
											lTreenode.Tag = "server"
											If ABWithSelectedPicture = True Then
												lTreenode.SelectedImageKey = "greencomputersel"
											End If
										End If
									Else
										ATree.Nodes.Add("D" & lDomainName & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
									End If
								Else
									If Not ANodeDomain Is Nothing Then
										If ANodeDomain.Nodes.ContainsKey(WK_KEY) = False Then
											lTreenode = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
											lTreenode.Tag = WK_KEY
										End If
										If ANodeDomain.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value) = False Then
											lTreenode = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict)
											lTreenode.Tag = "server"
											If ABWithSelectedPicture = True Then
												lTreenode.SelectedImageKey = "greencomputersel"
											End If
										End If
									Else
										ATree.Nodes.Add("D" & lDomainName & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
									End If
								End If
								' Advancing is what lets the loop reach EOF.
								SQLRs.MoveNext()
							End While
						End If
					Else
						' In list mode the whole tree is replaced, including any nodes the caller
						' added before.
						ATree.Nodes.Clear()
						If SQLRs.EOF Then
							' The message node has an empty key and uses the domainerror image.
							ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
						Else
							While Not SQLRs.EOF
								Dim lServer As String = SQLRs("Server Type").value.ToString()
								If lServer = DC_KEY Then
									' When ABWithRoot is False but a domain node is passed, the
									' rows still go under that node's groups. Only with no node do
									' they go flat into ATree, keyed with lDomainName.
									If Not ANodeDomain Is Nothing Then
										If ANodeDomain.Nodes.ContainsKey(DC_KEY) = False Then
											lTreenode = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
											lTreenode.Tag = DC_KEY
										End If
										If ANodeDomain.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value) = False Then
											lTreenode = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict)
											lTreenode.Tag = "server"
											If ABWithSelectedPicture = True Then
												lTreenode.SelectedImageKey = "greencomputersel"
											End If
										End If
									Else
										ATree.Nodes.Add("D" & lDomainName & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
									End If
								ElseIf lServer = "Server" Then
									If Not ANodeDomain Is Nothing Then
										If ANodeDomain.Nodes.ContainsKey(SC_KEY) = False Then
											lTreenode = ANodeDomain.Nodes.Add(SC_KEY, SC_TEXT)
											lTreenode.Tag = SC_KEY
										End If
										If ANodeDomain.Nodes.Item(SC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value) = False Then
											lTreenode = ANodeDomain.Nodes.Item(SC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict)
											lTreenode.Tag = "server"
											If ABWithSelectedPicture = True Then
												lTreenode.SelectedImageKey = "greencomputersel"
											End If
										End If
									Else
										ATree.Nodes.Add("D" & lDomainName & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
									End If
								Else
									If Not ANodeDomain Is Nothing Then
										If ANodeDomain.Nodes.ContainsKey(WK_KEY) = False Then
											lTreenode = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
											lTreenode.Tag = WK_KEY
										End If
										If ANodeDomain.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value) = False Then
											lTreenode = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict)
											lTreenode.Tag = "server"
											If ABWithSelectedPicture = True Then
												lTreenode.SelectedImageKey = "greencomputersel"
											End If
										End If
									Else
										ATree.Nodes.Add("D" & lDomainName & "\" & SQLRs("Host Name").value, SQLRs("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
									End If
								End If
								SQLRs.MoveNext()
							End While
						End If
					End If
				End If
				' The recordset is closed only when the connection opened, while the connection
				' close below runs in either case.
				If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
					CloseRecordset(SQLRs, True)
				Else
					CloseRecordsetEx(SQLRs)
				End If
			End If
			If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				CloseConnection(SQLLocal)
			Else
				CloseDBConnectionEx(SQLLocal)
			End If
		Catch ex As Exception
			' Cleanup after an error closes the recordset only if it was opened, and any failure
			' while closing is swallowed so it cannot escape the handler.
			Try
				If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
					If bOpenRS Then CloseRecordset(SQLRs, True)
					CloseConnection(SQLLocal)
				Else
					If bOpenRS Then CloseRecordsetEx(SQLRs)
					CloseDBConnectionEx(SQLLocal)
				End If
			Catch
			End Try
			If SQLLocal IsNot Nothing Then
				SQLLocal = Nothing
			End If
			If SQLRs IsNot Nothing Then
				SQLRs = Nothing
			End If
		Finally
		End Try
	End Sub

End Module
