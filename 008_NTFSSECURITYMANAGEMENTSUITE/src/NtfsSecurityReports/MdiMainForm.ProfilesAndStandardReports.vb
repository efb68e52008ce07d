' Menu actions for the main MDI window: they open the scan, user and share profile managers and
' run the built-in permission and resource report wizards. Each wizard passes its selection to a
' report child window. Two checks read shared state: one counts copy-permissions task rows in the
' report view table, and one walks the Modules list to rate licenses. Handlers that catch errors
' send them to WriteToLog and do not raise them.
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSuiteDomainScanner

Namespace NtfsSecurityReports
Partial Friend Class MainForm
	Inherits System.Windows.Forms.Form
	
	
	Private Sub OpenScanProfiles()
		Dim objNTFSProfile_Renamed As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum
		Try
			Dim intProfileType As Integer
			Dim cboProfiles As System.Windows.Forms.ComboBox = Nothing
			intProfileType = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum.spDialogStyleClose
			
			' Nothing is passed for the combo box and the string "IsMissing" for both trailing
			' arguments, with the close-button dialog style.
			Call InvokeScanProfileMgr(intProfileType, objNTFSProfile_Renamed, cboProfiles, "IsMissing", "IsMissing")
			
		Catch ex As Exception
			' Errors are logged under the source names written here, not under this method's name.
			Call WriteToLog(Err.Number, Err.Description, "mdiARK", "MnuToolScanProfiles_Click")
		End Try
	End Sub
	
	
	Private Sub OpenUserProfiles()
		Dim objUserProfile As NTFSSuiteDomainScanner.UserProfile
		Try
			objUserProfile = New NTFSSuiteDomainScanner.UserProfile
			With objUserProfile
				' Both paths are set before the dialog opens, so the profile object has them while
				' the dialog runs.
				.AppPath = CurrentPath("", False)
				.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
			End With
			objUserProfile.InvokeUserProfileDialog()
			
		Catch ex As Exception
			Call WriteToLog(Err.Number, Err.Description, "mdifrm", "UserProfilesManager_Click")
		End Try
	End Sub
	
	
	Private Sub OpenShareProfiles()
		Dim objShareProfiles As NTFSSuiteDomainScanner.ShareProfile
		Try
			objShareProfiles = New NTFSSuiteDomainScanner.ShareProfile
			objShareProfiles.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
			objShareProfiles.AppPath = CurrentPath("", False)
			objShareProfiles.InvokeShareProfileManager()
			
		Catch ex As Exception
			Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStripMenuItem3_Click")
		End Try
	End Sub
	
	
	''' <summary>
	''' The built-in report wizards (permissions, shares and resources) run on a new selection of
	''' their category; the action pane's pending report, if any, is the report to select. Unless
	''' the wizard is cancelled, the report window opens on that selection as a child of this window
	''' and collects it, as for the DAC reports.
	''' </summary>
	Private Sub RunBuiltinReportWizard(ByVal frmWizard As Form, ByVal strCategory As String, ByVal strReportKey As String)
		Dim objReportSelectionInfo As New NTFSSECURITYMANAGEMENTSUITE.BuiltinReportSelectionInfo
		Dim objfrmBuiltinReport As NTFSSECURITYMANAGEMENTSUITE.frmManagerReport
		objReportSelectionInfo.ReportCategory = strCategory
		objReportSelectionInfo.IspermissionReport = (strCategory = "Permissions")
		' With an empty key, ReportKey keeps its default and the wizard gets no preselected
		' report.
		If Not (ISEmpty(strReportKey)) Then objReportSelectionInfo.ReportKey = strReportKey
		' Cancelled is preset, so closing the wizard without clearing this flag opens no report.
		objReportSelectionInfo.IsDialogCancelled = True
		' The parameter is typed as Form, so the selection object is set through a late-bound
		' call; any wizard passed here must expose BRSelectionInfoObject.
		CObj(frmWizard).BRSelectionInfoObject = objReportSelectionInfo
		frmWizard.ShowDialog()
		' The wizard and the report window share the same selection object, so the report window
		' sees whatever the wizard wrote into it.
		If Not objReportSelectionInfo.IsDialogCancelled Then
			objfrmBuiltinReport = New NTFSSECURITYMANAGEMENTSUITE.frmManagerReport
			objfrmBuiltinReport.BRSelectionInfoObject = objReportSelectionInfo
			objfrmBuiltinReport.MdiParent = Me
			objfrmBuiltinReport.Show()
			objfrmBuiltinReport.BringToFront()
			objfrmBuiltinReport.Collect(False)
		End If
	End Sub
	
	
	Private Sub ShowStandardDomainReport()
		Try
			Dim objFrm As NTFSSECURITYMANAGEMENTSUITE.frmBRWizardForPermission
			
			objFrm = New NTFSSECURITYMANAGEMENTSUITE.frmBRWizardForPermission
			
			' The main window is repainted before the modal wizard takes over.
			Call Refresh()
			
			Call RunBuiltinReportWizard(objFrm, "Permissions", _pendingTabName)
			
			' Clearing the pending tab stops a later run from preselecting the same report; if the
			' wizard call throws, this line is skipped and the tab stays set.
			_pendingTabName = String.Empty
			
		Catch ex As Exception
			Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "StandardDomainReport")
		End Try
	End Sub
	
	
	Private Sub ShowStandardResourcesReport()
		Try
			Dim objfrmReports As NTFSSECURITYMANAGEMENTSUITE.frmBRWizard
			
			objfrmReports = New NTFSSECURITYMANAGEMENTSUITE.frmBRWizard
			
			Call Refresh()
			
			Call RunBuiltinReportWizard(objfrmReports, "Shares and Resources", _pendingTabName)
			
			_pendingTabName = String.Empty
			
		Catch ex As Exception
			Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "StandardResourcesReport")
		End Try
	End Sub
	
	
	Private Function HasRecentCopyPermissionsTask() As Boolean
		
		' Under Resume Next, a failing call moves on to the next statement, and the result stays
		' False unless a return below is reached.
		On Error Resume Next
		
		Dim ADOConnection As Object
		Dim ADORecordset As Object
		Dim strQuery As String
		Dim blnOpenCon As Boolean
		Dim LngHaveRecords As Integer
		Dim blnOpenRecordset As Boolean
		Dim strTableResName As String
		
		Dim lngCheckRecords As Integer
		
		ADOConnection = Nothing
		ADORecordset = Nothing
		HasRecentCopyPermissionsTask = False
		blnOpenCon = False
		blnOpenRecordset = False
		strQuery = String.Empty
		strTableResName = String.Empty
		lngCheckRecords = 0
		
		' The backend decides how the connection is opened, whether a table prefix is needed and
		' which close helpers are used.
		If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
			ADOConnection = CreateObject("ADODB.Connection")
			blnOpenCon = OpenConnection(ADOConnection, GObj_DataHandler.DbName("ViewReport"))
		ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
			blnOpenCon = OpenDBConnectionEx(ADOConnection, GObj_DataHandler.SingleSQLDbName("ViewReport"))
			strTableResName = GObj_DataHandler.GetTableResName("ViewReport")
		End If
		
		If blnOpenCon Then
			If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
				ADORecordset = CreateObject("ADODB.Recordset")
				strQuery = "Select * from [tblViewReport] Where TaskName like '<Copy Permissions>%' ORDER BY Date"
				blnOpenRecordset = OpenRecordSet(ADORecordset, strQuery, ADOConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
			ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
				' On SQL Server the table name is prefixed with the resource name taken from the
				' data handler.
				strQuery = "Select * from [" & strTableResName & "tblViewReport] Where TaskName like '<Copy Permissions>%' ORDER BY Date"
				blnOpenRecordset = OpenRecordsetEx(ADOConnection, ADORecordset, strQuery)
			End If
			
			If blnOpenRecordset Then
				' Rows are counted only up to ten. For example, three matching rows end the loop
				' and return True, while a tenth row returns False at once.
				While (Not ADORecordset.EOF)
					lngCheckRecords = lngCheckRecords + 1
					If lngCheckRecords >= 10 Then
						Return False
					End If
					Call ADORecordset.MoveNext()
				End While
				Return True
			Else
				If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
					Call CloseRecordset(ADORecordset, True)
				Else
					Call CloseRecordsetEx(ADORecordset)
				End If
			End If
		End If
		
		If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
			Call CloseConnection(ADOConnection)
		Else
			Call CloseDBConnectionEx(ADOConnection)
		End If
		
	End Function
	
	' Input       : None
	' Output      : Boolean Type
	' Referrals   : CheckEval
	' Purpose     : To check evalution status
	Private Function EvaluateModuleLicenses(ByRef bAsk As NTFSSecurityManagementSuiteCommon.mVariables.DialogButtonStyleEnum, ByRef bContinue As Boolean, ByRef bQuiet As Boolean) As Boolean
		
		Dim nCount As Short
		
		Dim bQuickScan As Boolean
		Dim strModuleString As String
		Dim strModuleCode As String
		
		' Quick scan stays True only while no module clears it in the loop.
		bQuickScan = True
		
		' first set all flags to true.
		bContinue = True
		
		For nCount = 0 To Modules.Items.Count - 1
			
			strModuleString = CStr(Modules.Items.Item(nCount).Text)
			strModuleCode = CStr(Modules.Items.Item(nCount).SubItems(1).Text)
			
			' The checks below read gFennodexEvalType, gblnEvalExpired and gstrLicenseType for this
			' module after this call.
			Call CheckEval(False, strModuleString, strModuleCode)
			
			' if not FULL or ONE TIME then set the flag to false.
			If (gFennodexEvalType = FENNODEXEvalType.Evaluation) Or (gFennodexEvalType = FENNODEXEvalType.Evaluation) Then
				' An unexpired Evaluation module clears bContinue, so one such module is enough to
				' make bContinue False.
				If (Not (gFennodexEvalType = FENNODEXEvalType.None)) And Not gblnEvalExpired Then
					bContinue = False
				End If
			End If
			
			If Not (gblnEvalExpired) Then
				If IsNothing(Trim(gstrLicenseType)) Then
					GoTo NextModule
				End If
				
				' Both branches clear quick scan, so any unexpired module that reaches this point
				' makes the result False, whatever its evaluation type.
				If (gFennodexEvalType = FENNODEXEvalType.None) Then
					bQuickScan = False
				Else
					bQuickScan = False
				End If
				
			End If
NextModule: 
		Next 
		
		' decide the ask flag.
		If bQuickScan Then
			bAsk = NTFSSecurityManagementSuiteCommon.mVariables.DialogButtonStyleEnum.DialogButtonClose
		Else
			bAsk = NTFSSecurityManagementSuiteCommon.mVariables.DialogButtonStyleEnum.DialogButtonStart
		End If
		
		bQuiet = bQuickScan
		EvaluateModuleLicenses = bQuickScan
	End Function
End Class
End Namespace
