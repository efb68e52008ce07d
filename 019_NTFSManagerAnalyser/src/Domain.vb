' Builds the SQL that shows collected domain data (summary, trust, shares, applications) and runs
' a fresh domain data collection into either an Access or a SQL Server back end. Every query
' property switches on the tab name held by the shared data handler, so GObj_DataHandler and its
' tab and domain must be set before Fields, Tables, DefaultQuery, Query or Collect are read.
' Collect checks the stored report status first. It then deletes the domain's old rows from the
' tables that Tables lists and hands empty recordsets to a late-bound COM collector that does the
' gathering. ShowWindowsConnectionDialog probes a server's remote registry and, when that fails,
' asks Windows for an interactive connection to it.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon
Public Class Domain
	
	''' <summary>
	''' Shared state for the whole class: GObj_DataHandler replaces this instance, and every query
	''' property and Collect read the tab, domain, table-name prefix and database names from it.
	''' </summary>
	Dim mPobjDataHandler As New DataHandler
	
	Dim mCollectionMGR As Object
	
	Dim mConnectAsUserName As String
	Dim mConnectAsUserPassword As String
	Dim nOption As Integer

	''' <summary>
	''' Flag values passed to WNetAddConnection3. The interactive flag lets Windows show its own
	''' credential prompt, and the update-profile flag asks for the connection to be remembered.
	''' </summary>
	Const CONNECT_UPDATE_PROFILE As Integer = &H1
	Const CONNECT_INTERACTIVE As Integer = &H8
	Const CONNECT_PROMPT As Integer = &H10
	Const RESOURCETYPE_DISK As Integer = &H1
	Const RESOURCETYPE_ANY As Integer = &H0
	''' <summary>
	''' Password and user name are marshalled as by-reference VB strings;
	''' ShowWindowsConnectionDialog passes Nothing for both and leaves the credentials to the
	''' interactive prompt.
	''' </summary>
	<System.Runtime.InteropServices.DllImport("mpr.dll", EntryPoint:="WNetAddConnection3", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> Private Overloads Shared Function WNetAddConnection3(ByVal p0 As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)> ByRef info As NETRESOURCE, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef sPassword As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef sUsername As String, ByVal iFlags As Integer) As Integer
	End Function
	''' <summary>
	''' Called only from the failure path of ShowWindowsConnectionDialog, with the force flag set,
	''' to drop the connection by its UNC name.
	''' </summary>
	<System.Runtime.InteropServices.DllImport("mpr.dll", EntryPoint:="WNetCancelConnection2", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> Private Overloads Shared Function WNetCancelConnection2(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef sName As String, ByVal iFlags As Integer, ByVal bForce As Boolean) As Integer
	End Function
	''' <summary>
	''' Field order and types follow the native NETRESOURCE layout, so reordering them breaks
	''' marshalling. Only dwType and lpRemoteName are filled here; the other strings stay Nothing.
	''' </summary>
	Private Structure NETRESOURCE
		Dim dwScope As Integer
		Dim dwType As Integer
		Dim dwDisplayType As Integer
		Dim dwUsage As Integer
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> Dim lpLocalName As String
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> Dim lpRemoteName As String
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> Dim lpComment As String
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> Dim lpProvider As String
	End Structure
	
	Public Property EnumMode() As Integer
		Get
			EnumMode = nOption
		End Get
		Set(ByVal Value As Integer)
			nOption = Value
		End Set
	End Property
	
	
	Public Property ConnectAsUserName() As String
		Get
			ConnectAsUserName = mConnectAsUserName
		End Get
		Set(ByVal Value As String)
			mConnectAsUserName = Value
		End Set
	End Property
	
	Public Property ConnectAsUserPassword() As String
		Get
			ConnectAsUserPassword = mConnectAsUserPassword
		End Get
		Set(ByVal Value As String)
			mConnectAsUserPassword = Value
		End Set
	End Property
	
	Public WriteOnly Property ConnectionMGRObject() As Object
		Set(ByVal Value As Object)
			mCollectionMGR = Value
		End Set
	End Property
	
	Public WriteOnly Property GObj_DataHandler() As Object
		Set(ByVal Value As Object)
			' CType throws if the value is not a DataHandler, and in that case the current handler
			' is kept.
			mPobjDataHandler = CType(Value, DataHandler)
		End Set
	End Property
	
	''' <summary>
	''' VB6.CopyArray hands back a copy, so a caller that edits the array does not change what later
	''' calls return.
	''' </summary>
	Public ReadOnly Property Categories() As String()
		Get
			Categories = VB6.CopyArray(New String(){"Shares"})
		End Get
	End Property
	
	Public ReadOnly Property CompCategories() As String()
		Get
			CompCategories = VB6.CopyArray(New String(){"Trust"})
		End Get
	End Property
	
	''' <summary>
	''' Every known tab ends with a Where on [Domain Name], and Query depends on that to append
	''' filters with " And ". An unknown tab gives an empty string, so the query then has no From
	''' part at all.
	''' </summary>
	Private ReadOnly Property FromClause() As String
		Get
			
			
			With mPobjDataHandler
				
				Select Case .GStr_Tab
					
					Case "Domains-Summary"
						
						FromClause = " From tblDomainSummary Where [Domain Name]=" & (Quotes(.GStr_Domain))
						
					Case "Domains-Trust"
						
						FromClause = " From tblTrust Where [Domain Name]=" & (Quotes(.GStr_Domain))
						
					Case "Domains-Shares"
						
						' The Access form joins tblDisk with tblDiskSecurity on domain name, on
						' [Host Name] = [Server Name] and on [Share Name] = [SecShareName], which
						' pairs each share with its security rows.
						If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
							FromClause = " From tblDisk, tblDiskSecurity Where tblDisk.[Domain Name]=" & (Quotes(.GStr_Domain)) & " And tblDisk.[Domain Name] = tblDiskSecurity.[Domain Name] And [Host Name] = [Server Name] And [Share Name]= [SecShareName]"
						Else
							' The SQL Server form qualifies each table as
							' [NTFS_AUDITOR-computer].dbo.[prefix + table]. The database is named
							' after the local computer, and the table carries the handler's
							' timestamp prefix. For example, with prefix "X" the table becomes
							' ...dbo.[XtblDisk].
							FromClause = " From [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mPobjDataHandler.Gstr_TableTimeStamp & "tblDisk]," & "[" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mPobjDataHandler.Gstr_TableTimeStamp & "tblDiskSecurity] Where " & "[" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mPobjDataHandler.Gstr_TableTimeStamp & "tblDisk].[Domain Name]=" & (Quotes(.GStr_Domain)) & " And " & "[" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mPobjDataHandler.Gstr_TableTimeStamp & "tblDisk].[Domain Name] =" & "[" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mPobjDataHandler.Gstr_TableTimeStamp & "tblDiskSecurity].[Domain Name]" & " And [Host Name] = [Server Name] And [Share Name]= [SecShareName]"
						End If
						
					Case "Domains-Applications"
						
						FromClause = " From tblApplicationSummary where [Domain Name]=" & (Quotes(.GStr_Domain))
						
					Case Else
						
						FromClause = ""
						
				End Select
				
			End With
			
		End Get
	End Property
	
	''' <summary>
	''' Column lists per tab. Query falls back to this list when no custom column list exists, and
	''' DefaultQuery always uses it.
	''' </summary>
	Public ReadOnly Property Fields() As String
		Get
			
			With mPobjDataHandler
				
				Select Case .GStr_Tab
					
					Case "Domains-Summary" : Fields = "[Host Name], [Attribute]"
					Case "Domains-Trust" : Fields = "[Domain Names], [Trusted], [Trusting]"
					Case "Domains-Shares" : Fields = "[Host Name],[Share Name], [Path], [User Name], [Security], [maximum uses], [Comment]"
					Case "Domains-Applications" : Fields = "[Host Name], [Application Name], [Version], [Path], [Installed Date],[Publisher],[Readme],[Size (KB)]"
					Case Else : Fields = ""
					
				End Select
				
			End With
			
		End Get
	End Property
	
	''' <summary>
	''' Lists the tables that Collect clears for the domain before a new run. For shares this
	''' includes tblOther, which the display queries here never read. An unrecognised tab leaves the
	''' array as Nothing.
	''' </summary>
	Public ReadOnly Property Tables() As String()
		Get
			
			Dim str_Tables() As String = Nothing
			
			With mPobjDataHandler
				
				Select Case .GStr_Tab
					
					Case "Domains-Summary"
						
						ReDim str_Tables(0)
						
						str_Tables(0) = "tblDomainSummary"
						
					Case "Domains-Trust"
						
						ReDim str_Tables(0)
						
						str_Tables(0) = "tblTrust"
						
					Case "Domains-Shares"
						
						ReDim str_Tables(2)
						
						' SQL Server names carry the timestamp prefix inside the brackets,
						' matching the tables that Collect opens. Access names are bracketed only.
						If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
							str_Tables(0) = "[" & mPobjDataHandler.Gstr_TableTimeStamp & "tblDisk" & "]"
							str_Tables(1) = "[" & mPobjDataHandler.Gstr_TableTimeStamp & "tblDiskSecurity" & "]"
							str_Tables(2) = "[" & mPobjDataHandler.Gstr_TableTimeStamp & "tblOther" & "]"
						Else
							str_Tables(0) = "[tblDisk" & "]"
							str_Tables(1) = "[tblDiskSecurity" & "]"
							str_Tables(2) = "[tblOther" & "]"
						End If
						
					Case "Domains-Applications"
						
						ReDim str_Tables(0)
						
						str_Tables(0) = "tblApplicationSummary"
						
				End Select
				
				Tables = VB6.CopyArray(str_Tables)
				
			End With
			
		End Get
	End Property
	
	Private ReadOnly Property CustomClause() As String
		Get
			
			' Both clauses come from ARK_Support for the handler's current state. An empty result
			' means no custom columns or no filter.
			CustomClause = NTFSAuditorManager.ARK_Support.GetCustom(mPobjDataHandler)
			
		End Get
	End Property
	
	Private ReadOnly Property FilterClause() As String
		Get
			
			FilterClause = NTFSAuditorManager.ARK_Support.GetFilter(mPobjDataHandler)
			
		End Get
	End Property
	
	''' <summary>
	''' Ignores any custom columns, filter and ordering, giving the unmodified per-tab query.
	''' </summary>
	Public ReadOnly Property DefaultQuery() As String
		Get
			
			DefaultQuery = "Select  " & Fields & FromClause
			
		End Get
	End Property
	
	''' <summary>
	''' Trace for tab "Domains-Trust" with no customisation or filter: "Select  [Domain Names],
	''' [Trusted], [Trusting] From tblTrust Where [Domain Name]=" followed by the quoted domain. No
	''' order clause is added for this tab.
	''' </summary>
	Public ReadOnly Property Query() As String
		Get
			
			Dim str_Custom, str_Filter, str_Order As String
			
			str_Custom = CustomClause
			
			If Len(str_Custom) = 0 Then str_Custom = Fields
			
			str_Filter = FilterClause
			
			' The " And " prefix is valid only because FromClause already ends in a Where
			' condition.
			If Len(str_Filter) <> 0 Then str_Filter = " And " & str_Filter
			
			Query = "Select  " & str_Custom & FromClause & str_Filter & OrderClause
			
		End Get
	End Property
	
	''' <summary>
	''' Trust and unknown tabs get no ordering, so the clause stays vbNullString.
	''' </summary>
	Private ReadOnly Property OrderClause() As String
		Get
			
			OrderClause = vbNullString
			
			With mPobjDataHandler
				
				Select Case .GStr_Tab
					
					Case "Domains-Shares" : OrderClause = " order by [Host Name],[Share Name]"
					Case "Domains-Applications" : OrderClause = " order by [Host Name],[Application Name],[Installed Date]"
					Case "Domains-Summary" : OrderClause = " order by [Host Name],[Attribute]"
					
				End Select
				
			End With
			
		End Get
	End Property
	
	Public ReadOnly Property IsFiltered() As Boolean
		Get
			
			' Calls ARK_Support directly, giving the same value as testing FilterClause for
			' length.
			IsFiltered = Len(NTFSAuditorManager.ARK_Support.GetFilter(mPobjDataHandler)) <> 0
			
		End Get
	End Property
	
	Public ReadOnly Property IsCustomized() As Boolean
		Get
			
			IsCustomized = Len(NTFSAuditorManager.ARK_Support.GetCustom(mPobjDataHandler)) <> 0
			
		End Get
	End Property
	
	''' <summary>
	''' Returns True when data is already current, when the user keeps old data, or when collection
	''' finishes, and False on cancel or error. AStr_Status receives the report status from before
	''' the run and again after it. AScanOption 1 enumerates the domain host list, and 2 enumerates
	''' the computer list of profile strScanProfileName.
	''' </summary>
	Public Function Collect(ByVal strUserName As String, ByVal strPassword As String, ByRef AStr_Status As String, ByVal ABForced As Boolean, Optional ByRef AScanOption As Short = 0, Optional ByRef strScanProfileName As String = "", Optional ByRef GeneratedDate As String = vbNullString) As Boolean
		
		On Error GoTo L1
		Dim BStr_Resource, BStr_CollectionKey, BStr_DatabaseName As String
		Dim BIndex As Short
		Dim BCom_ADO As Object
		Dim rsSQLConnct As Object
		Dim rsSQLConSec As Object
		Dim rsShareothers As Object
		Dim rsStatus As Object
		Dim rsErrorInfo As Object
		Dim rsEnumeration As Object
		
		Dim dataSource As Object
		Dim strSQLTblEnumRecordset As String = System.String.Empty
		
		With mPobjDataHandler
			
			'UPGRADE_WARNING: Couldn't resolve default property of object .GGrid.ColumnCount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			.GGrid.ColumnCount = 0
			
			' Set early, so the Done and non-interactive Canceled exits below report success
			' without collecting.
			Collect = True
			
			BStr_Resource = .GStr_Resource
			
			BStr_CollectionKey = .CollectionKey
			BStr_DatabaseName = .DbName(BStr_Resource)
			
			BCom_ADO = Nothing
			
			rsSQLConnct = Nothing
			rsSQLConSec = Nothing
			rsShareothers = Nothing
			rsStatus = Nothing
			rsErrorInfo = Nothing
			rsEnumeration = Nothing
			
			' A forced run skips the status check and always deletes the old data and collects
			' again.
			If ABForced Then
				
				
				' Do not check the previous meeting status
				
			Else
				
				If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
					AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatus(.GStr_Domain, .CollectionKey, .DbName("."), .GStr_Interactive = "Y", .GetTableResName("."), GeneratedDate)
				ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then 
					AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatusWithTableName(.GStr_Domain, .CollectionKey, "" & NTFS_AUDITOR & "-" & My.Computer.Name & "", .GStr_Interactive = "Y", "" & .Gstr_TableTimeStamp & "tblError", "" & .Gstr_TableTimeStamp & "tblStatus", GeneratedDate)
				End If
				' "Error" and any status other than Done or Canceled fall through to a new
				' collection.
				If Not AStr_Status = "Error" Then
					
					If AStr_Status = "Done" Then
						
						Exit Function
						
					ElseIf AStr_Status = "Canceled" Then 
						
						If .GStr_Interactive <> "Y" Then
							
							Exit Function
							
						End If
						
						' AbortRetryIgnore (2) Or OkCancel (1) gives 3, the Yes/No/Cancel button
						' set that the cases test. Yes recollects, No keeps the old data and
						' returns True, and Cancel returns False.
						Select Case MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, GStr_MsgCap)
							
							Case MsgBoxResult.Cancel
								
								Collect = False
								
								Exit Function
								
							Case MsgBoxResult.No
								
								Exit Function
								
							Case MsgBoxResult.Yes
								
						End Select
						
					End If
					
				End If
				
			End If
			
			' Deletes this domain's rows from each listed table before collecting again, so the
			' new rows do not sit beside the old ones.
			For BIndex = 0 To UBound(Tables)
				
				If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
					
					Zap(Tables(BIndex), .DbName("."), "[Domain Name]=" & Quotes(.GStr_Domain))
					
				ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
					
					ZapSQLTable(Tables(BIndex), "" & NTFS_AUDITOR & "-" & My.Computer.Name & "", "[Domain Name]=" & Quotes(.GStr_Domain))
					
				End If
				
			Next BIndex
			
			If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				
				' Removes the status row for this domain and report key, so the status read after
				' collection reflects only this run.
				Zap("tblStatus", .DbName("."), "Src=" & Quotes(.GStr_Domain) & " And ReportName=" & Quotes(.CollectionKey))
				
			ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
				
				ZapSQLTable("[" & .Gstr_TableTimeStamp & "tblStatus" & "]", "" & NTFS_AUDITOR & "-" & My.Computer.Name & "", "Src=" & Quotes(.GStr_Domain) & " And ReportName=" & Quotes(.CollectionKey))
				
			End If
			
		End With
		
L0: 
		
		' Late-bound COM collector. The properties set below configure it before GetDomainDetails
		' does the actual gathering.
		BCom_ADO = CreateObject("NTFSSecSuiteSupport.ARKInfo")
		With BCom_ADO
			.bstrInteractive = mPobjDataHandler.GStr_Interactive
			.ErrorLogFileName = mPobjDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
			
			If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
				' "where 1=2" returns no rows. Each recordset therefore carries only the table's
				' columns, ready for the collector to add rows. A recordset that fails to open
				' jumps to L2 with no message box.
				If Not GetSQLRecordSet(dataSource, rsSQLConnct, "" & NTFS_AUDITOR & "-" & My.Computer.Name & "", "Select * from [" & mPobjDataHandler.Gstr_TableTimeStamp & "tblDisk] where 1=2") Then GoTo L2
				If Not GetSQLRecordSet(dataSource, rsSQLConSec, "" & NTFS_AUDITOR & "-" & My.Computer.Name & "", "Select * from [" & mPobjDataHandler.Gstr_TableTimeStamp & "tblDiskSecurity] where 1=2") Then GoTo L2
				If Not GetSQLRecordSet(dataSource, rsShareothers, "" & NTFS_AUDITOR & "-" & My.Computer.Name & "", "Select * from [" & mPobjDataHandler.Gstr_TableTimeStamp & "tblOther] where 1=2") Then GoTo L2
				If Not GetSQLRecordSet(dataSource, rsStatus, "" & NTFS_AUDITOR & "-" & My.Computer.Name & "", "Select * from [" & mPobjDataHandler.Gstr_TableTimeStamp & "tblStatus] where 1=2") Then GoTo L2
				If Not GetSQLRecordSet(dataSource, rsErrorInfo, "" & NTFS_AUDITOR & "-" & My.Computer.Name & "", "Select * from [" & mPobjDataHandler.Gstr_TableTimeStamp & "tblError] where 1=2") Then GoTo L2
				
				' Only options 1 and 2 build an enumeration query. With 0, rsEnumeration stays
				' Nothing when it is handed to the collector.
				If AScanOption > 0 Then
					If AScanOption = 1 Then
						strSQLTblEnumRecordset = "Select * from [" & mPobjDataHandler.Gstr_TableTimeStamp & "tblDomainSummaryHostsList] where [Domain Name]=" & Quotes(mPobjDataHandler.GStr_Domain)
					ElseIf AScanOption = 2 Then 
						strSQLTblEnumRecordset = "Select * from [" & mPobjDataHandler.Gstr_TableTimeStamp & "tblProfileComputerList] where [Domain Name]=" & Quotes(mPobjDataHandler.GStr_Domain) & " AND [Profile Name]=" & Quotes(strScanProfileName)
					End If
					If Not GetSQLRecordSet(dataSource, rsEnumeration, "" & NTFS_AUDITOR & "-" & My.Computer.Name & "", strSQLTblEnumRecordset) Then GoTo L2
				End If
				
				' IsMDB tells the collector which back end to write to. In Access mode no
				' recordsets are passed, and the database comes from DbName(".") in the
				' GetDomainDetails call.
				.IsMDB = False
				.rsSQLConnct = rsSQLConnct
				.rsSQLConSec = rsSQLConSec
				.rsShareothers = rsShareothers
				.rsStatus = rsStatus
				.rsErrorInfo = rsErrorInfo
				.rsEnumeration = rsEnumeration
				
			ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then 
				.IsMDB = True
			End If
			
			.GetDomainDetails(mPobjDataHandler.GStr_Domain, strUserName, strPassword, mPobjDataHandler.CollectionKey, mPobjDataHandler.DbName("."), AScanOption, strScanProfileName)
			
			' The SQL recordsets and connection are closed before the status is read back, so the
			' status query sees what the collector wrote.
			If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
				CloseRecordsetEx(rsSQLConnct)
				CloseRecordsetEx(rsSQLConSec)
				CloseRecordsetEx(rsShareothers)
				CloseRecordsetEx(rsStatus)
				CloseRecordsetEx(rsErrorInfo)
				CloseRecordsetEx(rsEnumeration)
				CloseDBConnectionEx(dataSource)
			End If
			
			' The status is re-read after collection, so the caller learns how this run ended.
			If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatus(mPobjDataHandler.GStr_Domain, mPobjDataHandler.CollectionKey, mPobjDataHandler.DbName("."), mPobjDataHandler.GStr_Interactive = "Y", mPobjDataHandler.GetTableResName("."), GeneratedDate)
			ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then 
				AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatusWithTableName(mPobjDataHandler.GStr_Domain, mPobjDataHandler.CollectionKey, "" & NTFS_AUDITOR & "-" & My.Computer.Name & "", mPobjDataHandler.GStr_Interactive = "Y", "" & mPobjDataHandler.Gstr_TableTimeStamp & "tblError", "" & mPobjDataHandler.Gstr_TableTimeStamp & "tblStatus", GeneratedDate)
			End If
			
		End With
		
		Exit Function
		
' Any runtime error in Collect ends here. It shows the message, then releases what was opened
' and returns False, as does a recordset that fails to open.
L1: 
		
		MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Domain - Collect")
		
' Also reached after the L1 message, so cleanup and the False result are shared by both failure
' paths.
L2: 
		Collect = False
		If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
			CloseRecordsetEx(rsSQLConnct)
			CloseRecordsetEx(rsSQLConSec)
			CloseRecordsetEx(rsShareothers)
			CloseRecordsetEx(rsStatus)
			CloseRecordsetEx(rsErrorInfo)
			CloseRecordsetEx(rsEnumeration)
			CloseDBConnectionEx(dataSource)
		End If
		
	End Function
	
	''' <summary>
	''' Returns True when the server's registry can already be read or when the interactive
	''' connection succeeds, and False if the connection attempt throws. The handle is passed as the
	''' owner window for the Windows prompt.
	''' </summary>
	Public Function ShowWindowsConnectionDialog(ByVal handle As Integer, ByVal Servername As String) As Boolean
		
		Dim nr As NETRESOURCE
		Dim result As Integer
		Dim strResourcename As String

		nr = New NETRESOURCE()
		ShowWindowsConnectionDialog = False
		strResourcename = ""

		Try
			' Builds the UNC name of the server itself; for example, "SRV1" becomes "\\SRV1".
			strResourcename = "\\" + Servername
			nr.dwType = RESOURCETYPE_DISK

			nr.lpRemoteName = strResourcename
			Dim strRegPath As String
			strRegPath = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
			' Reading the Uninstall key remotely serves as the access probe. Windows is asked to
			' connect only when that probe fails.
			If Not IsRegistryAccessAllowed(Servername, strRegPath) Then
				result = WNetAddConnection3(CType(handle, IntPtr), nr, Nothing, Nothing, CONNECT_INTERACTIVE Or CONNECT_UPDATE_PROFILE)

				' A nonzero return code becomes a Win32Exception, which sends control to the Catch
				' branch.
				RaiseError(result)
				ShowWindowsConnectionDialog = True
			Else
				ShowWindowsConnectionDialog = True
			End If

		Catch ex As Exception
			' Force-cancels any connection made under that UNC name and reports failure.
			result = WNetCancelConnection2(strResourcename, 0, True)
			ShowWindowsConnectionDialog = False
		End Try
		
	End Function
	
	''' <summary>
	''' Zero means the WNet call succeeded. Any other code is wrapped in a Win32Exception that
	''' carries that code.
	''' </summary>
	Private Sub RaiseError(ByVal rc As Integer)
		
		If rc = 0 Then Exit Sub
		
		Throw New System.ComponentModel.Win32Exception(rc)
		
	End Sub
	
	''' <summary>
	''' Returns True once the remote LocalMachine hive opens and the subkey lookup runs without an
	''' exception. A missing subkey still counts as allowed, because OpenSubKey then returns
	''' Nothing. On an exception the return value is never assigned, so the function returns False.
	''' </summary>
	Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean
		
		Dim BBol_Result As Boolean
		BBol_Result = False
		Try
			Dim BReg_key As Microsoft.Win32.RegistryKey
			
			Using BReg_base As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, strHostName)
				BReg_key = BReg_base.OpenSubKey(Registrypath, False)
				If Not BReg_key Is Nothing Then BReg_key.Close()
			End Using
			BBol_Result = True
			IsRegistryAccessAllowed = BBol_Result
		Catch ex As Exception
			Dim lKlng_Err As Long, lKStr_Err As String
			lKlng_Err = Err.Number
			lKStr_Err = Err.Description
			' Error number 5 is logged as an access-denied message naming the host. Any other
			' error logs its description with the host name appended.
			If Err.Number = 5 Then
				lKStr_Err = "Access is Denied for" & Space(1) & strHostName
			Else
				lKStr_Err = lKStr_Err & strHostName
			End If
			BBol_Result = False
			WriteToLog(lKlng_Err, lKStr_Err, "Domain", "IsRegistryAccessAllowed")
		End Try
		
	End Function
End Class
