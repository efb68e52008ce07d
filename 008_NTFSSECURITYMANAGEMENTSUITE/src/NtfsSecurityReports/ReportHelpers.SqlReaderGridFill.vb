' Runs SQL queries into a data grid and writes account lists into the BRtblAccountsList report
' table. FillDGridSQLReader opens a SQL connection, sets the grid's columns from the reader's
' field names or from a tab-separated header string, copies each row as text, and marks "Same as
' parent" rows in bold. The two save routines first delete the rows for a report ID, then add one
' row per list item through an empty recordset. ReadNextRow ends the fill loop quietly when a read
' fails.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuite
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers
#Region "Direct Functions To Call"

	Public Sub FillDGridSQLReader(ByRef Grd As Object, ByRef AStr_Query As String, ByRef AStr_DbFullPath As String, Optional ByRef AStr_GrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, Optional ByRef blnClearGrid As Boolean = True)
		'It Can fill up the DataGridView

		Dim intRecentRow As Integer

		' Errors go to L0, which logs them and resumes at the statement after the one that failed,
		' so a bad cell or column does not stop the whole fill.
		On Error GoTo L0

		Dim cn As SqlConnection = Nothing
		Dim adp As SqlDataAdapter = Nothing
		Dim strQuery As String = String.Empty
		Dim ds As DataSet = Nothing
		Dim docMDI As Object = Nothing
		Dim mea_msg As New Object
		Dim cmd As SqlCommand
		Dim reader As SqlDataReader = Nothing
		Dim intRecCount As Integer
		Dim fennodexPro As FennodexProgressControl = Nothing
		Dim strGrdHead() As String = Nothing

		Dim blnFolderColExits As Boolean
		Dim blnFileColExits As Boolean
		Dim blnSameUser As Boolean

		Grd.Parent.Refresh()

		' If the connection does not open, the grid is left as it is, but the header and cleanup
		' steps below still run.
		If OpenSQLConnection(cn, ADConnectionManager.GetSQLDBName()) Then
			cmd = New SqlCommand(AStr_Query, cn)
			reader = cmd.ExecuteReader()

			' Grid drawing is suspended while rows are added and released after the loop.
			Call LockWindowUpdate(Grd.Handle.ToInt32)
			MainForm.ShowPbar()
			If reader.HasRows Then
				MainForm.msg.Text = "Displaying details"
				' The progress control is created only when the reader has rows, and the read loop
				' only runs in that case too.
				fennodexPro = New FennodexProgressControl()
				fennodexPro.Initialize()
				fennodexPro.Maximum = intRecCount
			Else
				WriteToLog(Err.Number, "Zero records occurred for " & AStr_Query, "NTFSSecurityManagementSuite-Main-mGlob", "FillDGridSQLReader")
			End If

			With Grd

				blnFolderColExits = False
				blnFileColExits = False

				' When blnClearGrid is False, the existing columns and rows stay and new rows are
				' appended, so the query must return columns in the grid's order.
				If blnClearGrid = True Then Grd.ColumnCount = 0

				If blnClearGrid = True Then
					If ISEmpty(AStr_GrdHeader) = True Then
						.ColumnCount = reader.FieldCount
					Else
						.ColumnCount = Occurs(AStr_GrdHeader, vbTab) + 1
					End If

					If ISEmpty(AStr_GrdHeader) = True Then
						For intRecentRow = 0 To (.ColumnCount - 1)
							.Columns(intRecentRow).HeaderText = reader.GetName(intRecentRow)
							' Only on the two resource tabs, and only when columns come from the
							' reader, does the code look for a "User Name" or "Security" column by
							' exact name. These flags drive the bold marking below.
							If (StartupModule.GObj_DataHandler.GStr_Tab = "Resources-Folders" Or StartupModule.GObj_DataHandler.GStr_Tab = "Resources-Files") Then
								If blnFolderColExits = False Then
									blnFolderColExits = (reader.GetName(intRecentRow) = "User Name")
								End If
								If blnFileColExits = False Then
									blnFileColExits = (reader.GetName(intRecentRow) = "Security")
								End If
							End If
						Next
					Else
						' The first tab-separated piece is skipped, so "\tName\tPath" gives two
						' columns headed Name and Path.
						strGrdHead = AStr_GrdHeader.Split(vbTab)
						.ColumnCount = strGrdHead.GetLength(0) - 1

						For iCount As Int16 = 1 To strGrdHead.GetLength(0) - 1
							.Columns(iCount - 1).HeaderText = strGrdHead(iCount)
						Next
					End If
				End If
			End With
			' Turning off the new-row placeholder lets RowCount count data rows only, so RowCount
			' - 1 is the row just added.
			Grd.AllowUserToAddRows = False

			'To MAke Up the data already in the grid

			With Grd
				While ReadNextRow(reader)
					intRecCount = intRecCount + 1
					' A data reader does not give its row count in advance, so the maximum grows
					' with each record read.
					fennodexPro.Maximum = intRecCount
					MainForm.msg.Text = "Displayed " & fennodexPro.Value & " of " & fennodexPro.Maximum
					.RowCount = .RowCount + 1
					blnSameUser = False
					' If both columns exist, the Security value decides, because it is checked
					' second.
					If (StartupModule.GObj_DataHandler.GStr_Tab = "Resources-Folders" Or StartupModule.GObj_DataHandler.GStr_Tab = "Resources-Files") Then
						If blnFolderColExits Then
							blnSameUser = (reader.Item("User Name").ToString() = "Same as parent")
						End If
						If blnFileColExits Then
							blnSameUser = (reader.Item("Security").ToString() = "Same as parent")
						End If
					End If
					For intRecentRow = 0 To (.ColumnCount - 1)

						' Cells are filled by index up to the grid's column count, so the reader
						' needs at least that many fields.
						.Rows(.RowCount - 1).Cells(intRecentRow).Value = CStr(ValueOrDefault(reader.Item(intRecentRow), ""))

						' The cell after "Sub-Folders" is made current and set bold for "Same as
						' parent" rows, otherwise regular. This needs a column to the right of
						' "Sub-Folders".
						If .Columns(intRecentRow).HeaderText = "Sub-Folders" Then
							.CurrentCell = .Rows(.RowCount - 1).Cells(intRecentRow + 1)
							If blnSameUser = True Then
								.CurrentCell.Style.Font = New Font(Control.DefaultFont, FontStyle.Bold)
							Else
								.CurrentCell.Style.Font = New Font(Control.DefaultFont, FontStyle.Regular)
							End If
						End If
					Next
					fennodexPro.Increment()
				End While
			End With

			Call LockWindowUpdate(0)
		End If

		Grd.Refresh()
		With Grd
			' Every branch leaves the column headers visible.
			If (.RowCount = 2 And (Not (StartupModule.GObj_DataHandler.GStr_Resource = "Reports"))) Then
				If .RowCount > 1 Then
					.ColumnHeadersVisible = True
				End If
			ElseIf .RowCount >= 1 Then
				.ColumnHeadersVisible = True
			Else
				.ColumnHeadersVisible = True
			End If
		End With
		MainForm.HidePbar()
		CloseSQLConnection(cn, True)
		If adp IsNot Nothing Then
			adp.Dispose()
			adp = Nothing
		End If
		If reader IsNot Nothing Then
			reader.Dispose()
			reader = Nothing
		End If
		If ds IsNot Nothing Then
			ds.Dispose()
			ds = Nothing
		End If
		If strGrdHead IsNot Nothing Then
			strGrdHead = Nothing
		End If
		fennodexPro = Nothing

		Exit Sub

L0:
		WriteToLog(Err.Number, Err.Description, "mGlob", "FillGridSQLReader")
		Resume Next
		Call LockWindowUpdate(0)

		If Err.Number <> 0 Then
			If Err.Number = 3265 Then
				Resume Next
			End If
			WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "FillGridSQLReader")
			Resume Next
		End If

		Call LockWindowUpdate(0)
		If adp IsNot Nothing Then
			adp.Dispose()
			adp = Nothing
		End If
		If ds IsNot Nothing Then
			ds.Dispose()
			ds = Nothing
		End If
		CloseSQLConnection(cn, True)
	End Sub

	''' <summary>
	''' Returns False for a null reader or a failed read, so the fill loop ends instead of raising
	''' an error.
	''' </summary>
	Private Function ReadNextRow(ByVal rdr As SqlDataReader) As Boolean
		Try
			Return rdr IsNot Nothing AndAlso rdr.Read()
		Catch exp As Exception
			WriteToLog(Err.Number, exp.Message, "mGlob", "FillGridSQLReader")
			Return False
		End Try
	End Function

	''' <summary>
	''' Opens a Jet OLE DB connection to the file path in DataSource. It returns True only if Open
	''' succeeds, and any exception is swallowed and turns into False.
	''' </summary>
	Public Function OpenOLEDBSQLConnection(ByRef dbConnection As OleDbConnection, ByVal DataSource As String) As Boolean
		'It Connects to the DataBase

		OpenOLEDBSQLConnection = False
		Try
			dbConnection = New OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
			dbConnection.Open()
			OpenOLEDBSQLConnection = True
		Catch exp As Exception
			OpenOLEDBSQLConnection = False
		End Try
	End Function

	''' <summary>
	''' Replaces the stored accounts for strReportID with one row per list item, using the item text
	''' as the account and strHostName as the server for every row.
	''' </summary>
	Public Sub SaveAccountsListSQL(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
		'Object declaration
		Dim intLoop As Int16
		Dim connDB As Object = Nothing
		Dim rst As Object = Nothing
		Dim strQuery As String = String.Empty
		Try
			'Delete all the recordsif any
			ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "BRtblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))

			If OpenDBConnectionEx(connDB, strDBName) Then
				' The "where 1=2" filter returns no rows, only the table's schema, so the
				' recordset can take new rows through AddNew.
				If OpenRecordsetEx(connDB, rst, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "BRtblAccountsList] where 1=2") Then
					For intLoop = 0 To objListView.Items.Count - 1
						rst.AddNew()
						' A blank task name leaves TaskName unset rather than storing spaces.
						If ISEmpty(Trim(strTaskName)) = False Then
							rst("TaskName").Value = strTaskName
						End If
						rst("ServerName").Value = strHostName
						rst("Account Name").Value = objListView.Items(intLoop).Text
						rst("ReportID").Value = strReportID
						rst.Update()
					Next
					CloseRecordsetEx(rst)
				End If
				CloseDBConnectionEx(connDB)
			End If
		Catch exp As Exception
			WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveAccountsListSQL")
			CloseRecordsetEx(rst)
			CloseDBConnectionEx(connDB)
		Finally
			rst = Nothing
		End Try

	End Sub

	''' <summary>
	''' Like SaveAccountsListSQL, but each row's server comes from the Tag of the item's second
	''' subitem. Errors skip the failing step and do not end the save.
	''' </summary>
	Public Sub SaveAccountsListForScanProfileSQL(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, Optional ByVal blnHideIdenticalPermissions As Boolean = True)
		'Object declaration
		On Error Resume Next

		Dim intLoop As Int16
		Dim connDB As Object = Nothing
		Dim rst As Object = Nothing

		'Delete all the recordsif any
		ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "BRtblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))

		If OpenDBConnectionEx(connDB, strDBName) Then
			If OpenRecordsetEx(connDB, rst, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "BRtblAccountsList] where 1=2") Then
				Dim strHostName As String
				For intLoop = 0 To objListView.Items.Count - 1
					rst.AddNew()
					If ISEmpty(Trim(strTaskName)) = False Then
						rst("TaskName").Value = strTaskName
					End If
					strHostName = String.Empty
					strHostName = objListView.Items(intLoop).SubItems(1).Tag
					If Not String.IsNullOrEmpty(strHostName) Then
						' A leading UNC prefix is removed, so "\\FS01" is stored as "FS01".
						If strHostName.StartsWith("\\") Then
							strHostName = strHostName.Remove(0, 2)
						End If
					End If
					rst("ServerName").Value = strHostName
					rst("Account Name").Value = objListView.Items(intLoop).Text
					rst("ReportID").Value = strReportID
					rst.Update()
				Next
				' When identical permissions are shown, one extra "Same as parent" account row is
				' added with no server name. This matches the text the grid fill marks in bold.
				If blnHideIdenticalPermissions = False Then
					rst.AddNew()
					If ISEmpty(Trim(strTaskName)) = False Then
						rst("TaskName").Value = strTaskName
					End If
					rst("Account Name").Value = "Same as parent"
					rst("ReportID").Value = strReportID
					rst.Update()
				End If
				CloseRecordsetEx(rst)
			End If
			CloseDBConnectionEx(connDB)
		End If
		rst = Nothing
	End Sub
#End Region
End Module
End Namespace
