' Writes the rows of the grid on the shared form GFrm to an XML-style or CSV text file, and
' provides setup helpers: collection key lookup, default table creation, an OS query through a COM
' object, state copying between instances and a table existence check. Both exporters treat grid
' row 0 as headers and write data from row 1. They cap output at ten data rows unless the multiple
' flag is set. Both append to the file named by Gstr_ExportPath, GStr_FileName and
' Gstr_ExportFormat, and read GStr_Resource, GStr_Domain and GStr_Host to decide the wrapper or
' first column.
Option Strict Off
Option Explicit On
Partial Public Class DataHandler
	
	
	'*****************************************************************************
	'Purpose : Export a Report to text file as XML format
	'Inputs  : A_Bool_Multiple
	'Returns : True or False
	'*****************************************************************************
	Private Function F_ExportInXmlFile(ByVal A_Bool_Multiple As Boolean) As Boolean
		' Errors after the explicit open check are skipped silently, so reaching the end always
		' sets the result to True.
		On Error Resume Next
		
		Dim l_Int_FileNo As Short
		Dim l_Int_Loop As Short
		Dim l_Int_Idx As Integer
		Dim l_Arr_Cols(GFrm.grd1.Cols - 1) As Short
		F_ExportInXmlFile = False
		
		l_Int_FileNo = FreeFile()
		
		' Err is cleared just before the open so the check below reflects only FileOpen.
		Err.Clear()
		Dim l_Int_StartIdx As Integer
		' Append mode makes repeated calls add to the same file instead of replacing it.
		FileOpen(l_Int_FileNo, Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat, OpenMode.Append)
		
		If Err.Number <> 0 Then Exit Function
		
		' The wrapper element takes the domain name, or the host when the domain is empty, and is
		' left out for the Reports resource.
		If GStr_Resource <> "Reports" Then
			PrintLine(l_Int_FileNo, "<" & IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host) & ">")
		End If
		
		' A single row means only the header row exists, so a message line is written instead of
		' data.
		If GFrm.grd1.Rows = 1 Then
			PrintLine(l_Int_FileNo, "Report collection was either canceled/no data is available.")
		Else
			' Example: with 25 rows (24 data rows), False gives 10 and True gives 24; with 6 rows,
			' either flag gives 5.
			l_Int_StartIdx = IIf(A_Bool_Multiple, GFrm.grd1.Rows - 1, IIf(GFrm.grd1.Rows - 1 < 10, GFrm.grd1.Rows - 1, 10))
			For l_Int_Idx = 1 To l_Int_StartIdx
				PrintLine(l_Int_FileNo, "   <Properties>")
				For l_Int_Loop = 1 To GFrm.grd1.Cols - 1
					' Print without a newline keeps the value on the same line; the column header
					' from row 0 becomes the Name attribute.
					Print(l_Int_FileNo, "       <Property Name=" & Quotes(GFrm.grd1.Get_TextMatrix(0, l_Int_Loop)) & ">")
					' The ampersand is escaped first so the ampersands added by the &lt; and &gt;
					' replacements are not escaped again.
					PrintLine(l_Int_FileNo, Replace(Replace(Replace(GFrm.grd1.Get_TextMatrix(l_Int_Idx, l_Int_Loop), "&", "&amp;"), "<", "&lt;"), ">", "&gt;") & "</Property>")
				Next l_Int_Loop
				PrintLine(l_Int_FileNo, "   </Properties>")
			Next l_Int_Idx
		End If
		
		If GStr_Resource <> "Reports" Then
			PrintLine(l_Int_FileNo, "</" & IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host) & ">")
		End If
		
		FileClose(l_Int_FileNo)
		F_ExportInXmlFile = True
	End Function
	'*****************************************************************************
	'Purpose : Export Report to a text file as CSV format
	'Inputs  : A_Bool_Multiple as boolean
	'Returns : True or False
	'*****************************************************************************
	Private Function F_ExportInCsvFile(ByVal A_Bool_Multiple As Boolean) As Boolean
		' Theme - Export Data in Selected Format
		On Error Resume Next
		
		Dim Fni_FileNo As Short
		Dim l_Int_Loop As Short
		Dim l_Int_Idx As Integer
		Dim l_Int_StartIdx As Integer
		Dim Astr_FileToExportFrom As String
		Dim Astr_StrTmp As String
		Dim Astr_ServerName As String
		Astr_ServerName = ""
		F_ExportInCsvFile = False
		Astr_FileToExportFrom = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
		
		Fni_FileNo = FreeFile()
		Err.Clear()
		FileOpen(Fni_FileNo, Astr_FileToExportFrom, OpenMode.Append)
		If Err.Number <> 0 Then
			Exit Function
		End If
		If Not (GFrm.grd1.Rows = 1) Then
			
			' A server name is written as the first field for every resource except Reports and
			' Registrys.
			If GStr_Resource <> "Reports" And GStr_Resource <> "Registrys" Then
				Astr_ServerName = IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host)
			End If
			
			l_Int_StartIdx = IIf(A_Bool_Multiple, GFrm.grd1.Rows - 1, IIf(GFrm.grd1.Rows - 1 < 10, GFrm.grd1.Rows - 1, 10))
			For l_Int_Idx = 1 To l_Int_StartIdx
				' Grid column 0 is never exported; its slot holds the server name, or is skipped
				' entirely for Reports and Registrys.
				For l_Int_Loop = 0 To GFrm.grd1.Cols - 1
					If l_Int_Loop = 0 Then
						If GStr_Resource <> "Reports" And GStr_Resource <> "Registrys" Then
							Astr_StrTmp = Astr_ServerName
							Print(Fni_FileNo, DoubleQuotes(Replace(Astr_StrTmp, ",", ";")) & ",")
						End If
					Else
						' Line breaks become spaces and commas become semicolons, so each grid row
						' stays on one CSV line with a stable field count.
						Astr_StrTmp = Replace(GFrm.grd1.Get_TextMatrix(l_Int_Idx, l_Int_Loop), vbCrLf, " ")
						Print(Fni_FileNo, DoubleQuotes(Replace(Astr_StrTmp, ",", ";")) & ",")
					End If
				Next l_Int_Loop
				' Ends the row after the trailing comma that follows every field.
				PrintLine(Fni_FileNo, "")
			Next l_Int_Idx
		End If
		FileClose(Fni_FileNo)
		F_ExportInCsvFile = True
	End Function
	'*****************************************************************************
	'Purpose : Get FromIndex
	'Returns : Number of consecutive rows with the same value
	'*****************************************************************************
	Private Function F_GetFromIndex(ByVal Afrm_Grid As Object, ByVal Ai_Cols As Short, ByRef Ai_FromRowNo As Integer) As Integer
		
		Dim i_cnt As Integer
		Dim l_Int_Start As Integer
		
		Dim a_str As String
		
		' Counts the run of rows from Ai_FromRowNo whose text in column Ai_Cols equals the start
		' row's text. For example, A, A, B from row 1 gives 2.
		a_str = Afrm_Grid.Get_TextMatrix(Ai_FromRowNo, Ai_Cols)
		For l_Int_Start = Ai_FromRowNo To Afrm_Grid.Rows - 1
			If Afrm_Grid.Get_TextMatrix(l_Int_Start, Ai_Cols) <> a_str Then Exit For
			i_cnt = i_cnt + 1
		Next l_Int_Start
		F_GetFromIndex = i_cnt
		
	End Function
	Private Sub Me_InitializeVariables()
		' Theme - Initializes Variables
		GStr_Interactive = "Y"
	End Sub
	'*****************************************************************************
	'Purpose : Acts as a class constructor
	'*****************************************************************************
	Public Sub New()
		MyBase.New()
		' The constructor clears the table task name and marks the instance interactive through
		' Me_InitializeVariables.
		Gstr_TableTaskName = String.Empty
		Me_InitializeVariables()

	End Sub
	Public Function CollectionKey() As String
		' Theme - Get Collector Key
		Dim Cvari_CollectionKey As String
		
		If GStr_Resource = "Services" Then
			Cvari_CollectionKey = "Services"
		ElseIf GStr_Resource = "Applications" Then 
			' This side effect overwrites GStr_Tab, which later code reading the tab will see.
			GStr_Tab = "Applications-Installed"
			Cvari_CollectionKey = "Applications"
		Else
			Select Case GStr_Tab
				
				Case "Users-General", "Users-Status", "Users-Logon"
					Cvari_CollectionKey = "General"
					
				Case "Users-User-Groups", "Users-Group-Members"
					Cvari_CollectionKey = "Groups"
					
				Case "Resources-Shares", "Resources-Disks", "Resources-Others"
					Cvari_CollectionKey = "Resources"
					
				Case "SystemInfos-Components-Audio Codecs", "SystemInfos-Components-Video Codecs"
					Cvari_CollectionKey = "Components-Codecs"
					
				Case Else
					' Takes the text after the first hyphen, for example
					' "SystemInfos-Components-Printers" gives "Components-Printers". With no
					' hyphen, InStr returns 0 and Mid starts at 1, giving the whole tab name.
					Cvari_CollectionKey = Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
			End Select
		End If
		
		CollectionKey = Cvari_CollectionKey
		
	End Function
	'*****************************************************************************
	'Purpose : Function to create default task tables in the database
	'*****************************************************************************
	Public Sub MakeDefaultTables(ByRef AObj_Cn As Object)
		' Theme - Create Default Tables
		AObj_Cn.execute("Create Table [tblError] " & " (Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)",  , adExecuteNoRecords)
		' adExecuteNoRecords tells ADO that these statements return no rowset.
		AObj_Cn.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2),[ReportDate] Text(100))",  , adExecuteNoRecords)
		AObj_Cn.execute("Create Table [tblComparison] (Category Text(255), Property Text(255), Value1 Memo, Value2 Memo, Value3 Memo, Value4 Memo, Value5 Memo, Value6 Memo, Sno Integer)",  , adExecuteNoRecords)
	End Sub
	Public Function GetOs(ByVal Astr_ServerName As String) As String
		Dim Acre_ArkInfo As Object
		' Get Server Operating System
		Acre_ArkInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
		' GStr_Path is joined without a separator, so it must already end with one.
		Acre_ArkInfo.ErrorLogFileName = GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
		GetOs = Acre_ArkInfo.GetOs(Astr_ServerName)
		Acre_ArkInfo = Nothing
	End Function
	Public Sub Copy(ByRef SrcObj As DataHandler)
		' Only the form, grid, host, domain, mode, resource, tab and path fields are copied;
		' export path, file name, format and the table task name are not.
		GFrm = SrcObj.GFrm
		GGrid = SrcObj.GGrid
		GStr_Domain = SrcObj.GStr_Domain
		GStr_Host = SrcObj.GStr_Host
		GStr_Interactive = SrcObj.GStr_Interactive
		GStr_Resource = SrcObj.GStr_Resource
		GStr_Tab = SrcObj.GStr_Tab
		GStr_Path = SrcObj.GStr_Path
	End Sub
	'*****************************************************************************
	'Purpose : Checks whether a table exists in the database
	'Inputs  : Astr_DbPath, Astr_DbTable
	'Returns : True or False
	'*****************************************************************************
	Private Function F_TableExists(ByVal Astr_DbPath As String, ByRef Astr_DbTable As String) As Boolean
		Dim Acre_ADOConn As Object
		'ADODB.Connection
		Dim Acre_Cat As Object
		'ADOX.Catalog
		
		Dim Anil_ADOXTable As Object
		
		F_TableExists = False
		
		' An empty path returns False without opening any connection.
		If Len(Astr_DbPath) = 0 Then Exit Function
		
		Acre_Cat = CreateObject("ADOX.Catalog")
		Anil_ADOXTable = CreateObject("ADOX.Table")
		
		Acre_ADOConn = CreateObject("ADODB.Connection")
		' The Jet 4.0 OLE DB provider opens the database file given as the data source.
		Acre_ADOConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_DbPath)
		Acre_Cat.ActiveConnection = Acre_ADOConn
		
		' Only entries whose ADOX type is TABLE are compared, and the loop keeps running after a
		' match.
		For	Each Anil_ADOXTable In Acre_Cat.Tables
			' to check a table already exists
			If Anil_ADOXTable.Type = "TABLE" Then
				If Anil_ADOXTable.Name = Astr_DbTable Then
					F_TableExists = True
				End If
			End If
		Next 
		Acre_Cat = Nothing
		Anil_ADOXTable = Nothing
		' The connection is closed only after the catalog and table references are released.
		Acre_ADOConn.Close()
		Acre_ADOConn = Nothing
	End Function
End Class
