Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon

Partial Friend Class ReportExportForm
	Inherits Form

	Public Function ValidateFolderPathPermissions(ByVal SharepathToValidate As String, ByRef swWriter As StreamWriter) As Boolean
		Dim FileSystemSecurity As DirectorySecurity

        Dim blnValidateSharePermission As Boolean = False
        Try
            FileSystemSecurity = Directory.GetAccessControl(SharepathToValidate)
            blnValidateSharePermission = True
            FileSystemSecurity = Nothing
        Catch ex As Exception
            swWriter.WriteLine("Accessing path " & SharepathToValidate & " resulted in error :" & Err.Description)
            blnValidateSharePermission = False
        End Try

        Return blnValidateSharePermission
	End Function

	Private Sub RunPermissionsReport(ByVal strCLIReportName As String, ByVal strSendEmail As String, ByVal strReportExportFolder As String, ByVal strExportType As String, ByRef ValidateFolderPermissionsInput As Boolean)
		On Error GoTo ErrorHandler
		' Declare variables 
		Dim blnFolders As Boolean = False
		Dim IncludeMembership As Boolean = False
		Dim IncludeSID As Boolean = False
		Dim intRepType As Integer = 0
		Dim strFoldersToProcess As String = String.Empty
		Dim strFilesToProcess As String = String.Empty
		Dim strIncludeErrorDetails As String = String.Empty
		Dim strReportSortOrder As String = String.Empty
		Dim strFoldersToProcess1 As String = String.Empty
		Dim strFilesToProcess1 As String = String.Empty
		Dim strReportSortOrder1 As String = String.Empty
		Dim strReportSelectString As String = String.Empty
		Dim blnExcludeInheritance As Boolean = False
		Dim strFilterString As String = String.Empty
		Dim Str_CustomFields As String = String.Empty
		Dim IncludeMember As Boolean = False
		Dim IncludeUnknowns As Boolean = False
		Dim IncludeAccounts As Boolean = False
		Dim IncludeExpiredAccounts As Boolean = False
		Dim blnIncludeOwnerforF As Boolean = False
		Dim varArrSkippedFolderList As Object() = Nothing
		Dim objReports214 As Object = Nothing
		Dim strIncludeNestedMembers As String = CStr(False)
		Dim strAncestorsString1 As String = ""
		Dim strExlcudeFileTypes1 As String = ""
		Dim strIncludeFileTypes1 As String = ""
		Dim blnIsUNCFolderPath1 As Boolean = True

		' Read variables 

		Call GetFolderPermBuiltinReportLevelOptions(strReportExportFolder, strCLIReportName, blnFolders, _dataHandler.Gstr_TableTimeStamp, _
				 IncludeMembership, IncludeSID, strFoldersToProcess, strFilesToProcess, strReportSortOrder, strFoldersToProcess1, strFilesToProcess1, strReportSortOrder1, _
				 strReportSelectString, strIncludeNestedMembers, strAncestorsString1, strExlcudeFileTypes1, strIncludeFileTypes1, strIncludeErrorDetails, blnExcludeInheritance, _
				 strFilterString, Str_CustomFields, IncludeMember, IncludeUnknowns, IncludeAccounts, IncludeExpiredAccounts, blnIncludeOwnerforF, _
				 strSendEmail, blnIsUNCFolderPath1)

		If PrepareSharedFoldersList(strCLIReportName, strSendEmail, strReportExportFolder, varArrSkippedFolderList, strExportType) Then
			' check the connectivity to the database server
			If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				Call _dataHandler.CheckDb("Reports")
				For i As Integer = 1 To 9
					Call _dataHandler.CheckDbWithCount("Reports", i)
				Next
			Else
				Call _dataHandler.CheckScheduleSQLDB("Reports", _dataHandler.Gstr_TableTimeStamp, "")
			End If

			objReports214 = New NTFSAuditorManager.Reports
			objReports214.GObj_DataHandler = _dataHandler
			_dataHandler.GStr_Tab = "Reports" & "-" & strCLIReportName
			objReports214.PermissionsReportStatusWindowHandle = Me.txtStatus.Handle.ToInt32
			objReports214.PermissionsReportFolderNameWindowHandle = Me.txtFolderName.Handle.ToInt32
			ADConnectionManager.BackEndDatabase = BackEndDatabase
			ADConnectionManager.SQLServerName = SQLServerName
			ADConnectionManager.SQLServerUserName = SQLServerUserName
			ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
			ADConnectionManager.CurrentAuthMode = CurrentAuthMode

			If strCLIReportName = "Report214" Or strCLIReportName = "Report215" _
				Or strCLIReportName = "Report224" Or strCLIReportName = "Report225" _
				Or strCLIReportName = "Report211" Or strCLIReportName = "Report212" _
				Or strCLIReportName = "Report222" Or strCLIReportName = "Report223" _
				Or strCLIReportName = "Report213" Or strCLIReportName = "Report210" Then

				If strCLIReportName = "Report214" Or strCLIReportName = "Report224" _
					Or strCLIReportName = "Report211" Or strCLIReportName = "Report222" _
					Or strCLIReportName = "Report213" Or strCLIReportName = "Report210" Then
					intRepType = 1
				Else
					intRepType = 2

				End If
				objReports214.ConnectionMGRObject = Nothing
				objReports214.PermissionReportFolderTexbox_PowerExport = Me.txtStatus
				objReports214.PermissionReportFolderProcessingTexbox_PowerExport = Me.txtFolderName
				objReports214.IncludeMembership = IncludeMembership
				objReports214.IncludeSID = IncludeSID
				objReports214.ValidatorInfo = ValidatorInfo
				objReports214.IncludeMember = IncludeMember
				objReports214.IncludefilesOwner = blnIncludeOwnerforF
			End If
			Dim blnIncludeErrorDetails As Boolean = False
			If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				blnIncludeErrorDetails = IIf(strIncludeErrorDetails = "True", True, False)
			Else
				blnIncludeErrorDetails = IIf(strIncludeErrorDetails = "-1", True, False)
			End If
			objReports214.IncludeErrorDetails = blnIncludeErrorDetails
			objReports214.ExcludeInheritance = blnExcludeInheritance
			objReports214.FilterString = strFilterString
			objReports214.CustomFields = Str_CustomFields
			objReports214.UnknownAccounts = IncludeUnknowns
			objReports214.DisabledAccounts = IncludeAccounts
			objReports214.ExpiredAccounts = IncludeExpiredAccounts
			objReports214.ValidateFolderPermissionsInputs(strCLIReportName, 0, False, intRepType, varArrSkippedFolderList, ValidateFolderPermissionsInput)
			objReports214 = Nothing
		End If

OnError:
		' PLEASE DO NOT RESUME NEXT HERE AS THE VARIABLE IS BEING SET IN THE OBJECT.
		If Not IsNothing(varArrSkippedFolderList) Then
			varArrSkippedFolderList = Nothing
		End If

		If Not objReports214 Is Nothing Then
            objReports214 = Nothing
		End If
		Exit Sub
ErrorHandler:
		WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "ValidatePermissionsReportFolders", Nothing)
		Resume OnError
	End Sub


	Public Function GetExportOrEmailRecordSet(ByVal AStr_Query As String, ByRef AStr_DbFullPath As String)
		On Error GoTo Err_Handler
		Dim lObj_Conn As Object
		Dim lObj_Rs As Object
		lObj_Conn = Nothing
		lObj_Rs = Nothing
		If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
			lObj_Conn = CreateObject("ADODB.Connection")
			lObj_Rs = CreateObject("ADODB.Recordset")
			lObj_Conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullPath)
			lObj_Rs.CursorLocation = 3
			lObj_Rs.Open(AStr_Query, lObj_Conn, 2, 3)
		Else
			If OpenDBConnectionEx(lObj_Conn, AStr_DbFullPath) = True Then
				OpenRecordsetEx_WithLocation(lObj_Conn, lObj_Rs, AStr_Query, CursorLocationEnum.adUseClient)
			End If
		End If

		lObj_Rs.Requery()
		InitializeExportDetails(lObj_Rs, Me._reportSource("Export Format").value.ToString)
Err_Handler:
		If Err.Number <> 0 Then Call mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "GetExportOrEmailRecordSet")
		On Error Resume Next
		lObj_Rs.Close()
		lObj_Conn.Close()
		lObj_Rs = Nothing
		lObj_Conn = Nothing
	End Function

	Public Sub InitializeExportDetails(ByRef InputRecordSet As Object, ByVal ExportFormat As String)
		Try
			Select Case ExportFormat
				Case "HTML"
				Case "CSV"
				Case ""
			End Select

		Catch ex As Exception
			Call mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "InitializeExportDetails")
		End Try
	End Sub

	Public Sub AddDirectorySecurity(ByRef folderPath As String)
		' Create a new DirectoryInfo object.
		Dim dInfo As New DirectoryInfo(folderPath)
		' Get a DirectorySecurity object that represents the 
		' current security settings.
		Dim dSecurity As DirectorySecurity = dInfo.GetAccessControl()
		' Add the FileSystemAccessRule to the security settings. 
		dSecurity.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.AuthenticatedUserSid, Nothing), FileSystemRights.Modify, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))
		' Set the new access settings.
		dInfo.SetAccessControl(dSecurity)
	End Sub


	Private Sub HideFromTaskbar(ByVal sender As Object, ByVal e As System.EventArgs) Handles HideMenuItem.Click
		Try
            If Me.WindowState = System.Windows.Forms.FormWindowState.Normal AndAlso Me.Visible = True Then Me.Visible = False

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "HideMenuItem_Click")

		End Try
	End Sub

	Private Sub ShowAndCenter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowMenuItem.Click
		Try
			If Me.Visible = False Then Me.Visible = True
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
			Me.CenterToScreen()

		Catch ex As Exception
			Call mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "ShowMenuItem_Click")

		End Try
	End Sub

	Private Sub OnTrayIconDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NTFSSANotification.DoubleClick
		Try
			If (Me.WindowState = System.Windows.Forms.FormWindowState.Normal AndAlso Me.Visible = False) Then Me.Visible = True

			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Catch ex As Exception
			Call mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "NTFSSANotification_DoubleClick")

		End Try
	End Sub

	Public Sub FillGridViewForEvalSQlExport(ByRef Grd As System.Windows.Forms.DataGridView, ByVal AStr_Query As String)
		On Error GoTo OnError
		Dim lngLoopCounter As Short
		Dim lobjConn As Object
		Dim lobjRs As Object
		Dim arg_Params() As String
		lobjConn = Nothing
		lobjRs = Nothing
		Dim grd1 As System.Windows.Forms.DataGridView

		If OpenDBConnectionEx(lobjConn, ADConnectionManager.GetSQLDBName()) = True Then
			OpenRecordsetEx_WithLocation(lobjConn, lobjRs, AStr_Query, CursorLocationEnum.adUseClient)
		End If
		lobjRs.Requery()
		grd1 = Grd
		strTotalUnits = NTFSSecurityManagementSuiteCommon.mVariables.gstrAuditorModuleTotalUnits
		strUnitDisplayName = NTFSSecurityManagementSuiteCommon.mVariables.gstrAuditorModuleUnitDisplayName
		If strTotalUnits = "Unlimited" Then
			lngTotalUnits = -1
		ElseIf ISEmpty(strTotalUnits) = False Then
			lngTotalUnits = strTotalUnits
		Else
			lngTotalUnits = 10
		End If

		If ReportGrid.ColumnCount = 0 Then
            ReportGrid.ColumnCount = lobjRs.Fields.Count
            Dim i As Integer = 0
            For lngLoopCounter = 0 To lobjRs.Fields.Count - 1
                grd1.Columns.Item(lngLoopCounter).HeaderText = lobjRs.Fields(lngLoopCounter).Name
            Next lngLoopCounter
        End If
        Do Until lobjRs.EOF
            grd1.RowCount = grd1.RowCount + 1
            Dim j As Integer = 0
            For lngLoopCounter = 0 To grd1.ColumnCount - 1
                If Nvl(lobjRs.Fields(lngLoopCounter).value, "") = "Yes" Or Nvl(lobjRs.Fields(lngLoopCounter).value, "") = "No" Then
                    grd1.Rows(grd1.RowCount - 1).Cells.Item(lngLoopCounter).Value = lobjRs.Fields(lngLoopCounter).value
                Else
                    grd1.Rows(grd1.RowCount - 1).Cells.Item(lngLoopCounter).Value = Nvl(lobjRs.Fields(lngLoopCounter).value, "")
                End If
            Next lngLoopCounter
            If lngTotalUnits <> -1 Then ' Ver 1.3.2.0 from grd
                If Grd.Rows.Count >= lngTotalUnits Then
                    Exit Do
                End If
            End If
            lobjRs.MoveNext()
        Loop
		grd1 = Nothing

OnError:
		If Err.Number <> 0 Then Call mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "FillGridViewForEvalSQlExport")
		On Error Resume Next
		grd1 = Grd
		lobjRs.Close()
		lobjConn.Close()
		lobjRs = Nothing
		lobjConn = Nothing
		grd1 = Nothing

	End Sub

End Class
