' Runs permission-validation and audit-search reports over a set of shares, and builds SQL
' conditions that exclude a path. Both report subs follow one path. They read the report's options
' through ReportOptions and parse each non-blank share into parallel arrays of name, include-owner
' flag, folder option and domain. They then pass those arrays, with the first two entries of
' Tables, to a BuiltinReports instance that does the collection. The search path also clears old
' rows when forced, may ask to refresh after a cancelled run, and writes a timestamp before
' searching and status rows after it.
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports NTFSManagerDataCom
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports

    Dim GDataHandler As DataHandler
    ''' <summary>
    ''' Text box whose non-empty Text replaces the usual "D" status in SearchSharedFolderPermissions
    ''' and is copied back to the caller through DataEnumerationstatus.
    ''' </summary>
    Dim ExpImpSharedFolderName As TextBox
    ''' <summary>
    ''' Handed to every BuiltinReports instance as ConnectionMGRObject.
    ''' </summary>
    Dim objConnectionManager As ConnectionManager
    ' The auditor's twin Reports: its report-option readers and status writers serve this module's
    ' tables of the same names (tblSharedFoldersList, tblFolderLevelsBR, tblStatus, ...).
    Private ReportOptions As New NTFSAuditorManager.Reports

    ''' <summary>
    ''' Validation result comes back only through ValidationStatus, which this sub passes ByRef to
    ''' the BuiltinReports validator and never sets itself. Folder validation runs only for
    ''' Report214, Report224, Report211 and Report222. File validation runs for any report ID. If
    ''' varSharedFolders is Nothing, not an array, or holds only blank entries, nothing is
    ''' validated.
    ''' </summary>
    Public Sub ValidateFolderPermissionsInputs(ByRef strReportID As String, ByRef WndHandle As Integer, ByRef ABForced As Boolean, ByRef ObjectType As ObjectTypeEnum, ByRef varSharedFolders As Object, ByRef ValidationStatus As Boolean)
        On Error GoTo ErrorHandler
        Dim strStatus As String
        Dim intLoop As Short
        Dim objResources As Object
        Dim strDomainName As String
        Dim strFolderName As String
        Dim objSharedFolder As BuiltinReports
        Dim strDBName As String
        Dim varSharedFolder() As String
        Dim varSharedFolderName() As Object
        Dim varSharedFolderStartMonth() As Object
        Dim varSharedFolderEndMonth() As Object
        Dim varSharedFolderStartYear() As Object
        Dim cnt4 As Short
        Dim blnProcessTypeOption1 As Boolean
        Dim blnIncludeowner2 As Boolean
        Dim intFolderOption As Short

        strStatus = String.Empty
        strDomainName = String.Empty
        varSharedFolderStartYear = Nothing
        With m_objDataHandler
            ' Clears the shared grid's columns before any report work starts.
            .GGrid.ColumnCount = 0
            strDBName = .DbName("Enumerator")
            ' Both tests are evaluated because this is And, not AndAlso. IsArray(Nothing) is
            ' False, so a Nothing input simply skips the block.
            If Not IsNothing(varSharedFolders) And (IsArray(varSharedFolders)) Then
                ' Options are read once for the whole call, so blnProcessTypeOption1 is the same
                ' for every share. The IIf picks the Access file from DbName(".") for an MSAccess
                ' back end, otherwise SingleSQLDbName(".").
                ReportOptions.GetReportSelectionOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), strReportID, blnProcessTypeOption1, False, IncludeMembership, IncludeSID, False)

                ' Blank entries are skipped, so cnt4 counts only kept shares and the four arrays
                ' stay packed from index 0.
                For intLoop = 0 To UBound(varSharedFolders)
                    If Trim(varSharedFolders(intLoop)) <> "" Then
                        ReportOptions.Shared_ParseDrivesInformation(varSharedFolders(intLoop), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), strReportID, blnIncludeowner2, intFolderOption, strDomainName, False)
                        ' Boolean values concatenate as "True" or "False". A share "Share1" with
                        ' owner flag True, option 2 and process option False gives
                        ' "Share1|True|2|False".
                        strFolderName = varSharedFolders(intLoop) & "|" & blnIncludeowner2 & "|" & intFolderOption & "|" & blnProcessTypeOption1
                        cnt4 = cnt4 + 1
                        ' ReDim Preserve to cnt4 sets the upper bound to cnt4, leaving one spare
                        ' slot at the end. After two kept shares each array has three elements:
                        ' indexes 0 and 1 filled, index 2 Nothing.
                        ReDim Preserve varSharedFolderName(cnt4)
                        varSharedFolderName(cnt4 - 1) = varSharedFolders(intLoop)
                        ReDim Preserve varSharedFolderStartMonth(cnt4)
                        ' Index i in each of the four arrays belongs to the same share. StartMonth
                        ' holds the include-owner flag, EndMonth holds the folder option and
                        ' StartYear holds the domain name.
                        varSharedFolderStartMonth(cnt4 - 1) = blnIncludeowner2
                        ReDim Preserve varSharedFolderEndMonth(cnt4)
                        varSharedFolderEndMonth(cnt4 - 1) = intFolderOption
                        ReDim Preserve varSharedFolderStartYear(cnt4)
                        varSharedFolderStartYear(cnt4 - 1) = strDomainName
                    End If
                Next intLoop
            End If

            ' With no kept shares the With block ends and control falls through to
            ' ErrorHandler_Exit.
            If cnt4 <= 0 Then
                'nothing selected
            Else
                ' Late-bound COM object created by ProgID. Its properties are set from the data
                ' handler's log path and database file, the report ID and the status, folder-name
                ' and cancel window handles.
                objResources = CreateObject("NTFSSecAuditorRPT.Resources")
                objResources.WndHandle = WndHandle
                objResources.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                objResources.DBFileName = .DbName(".")
                objResources.ReportID = strReportID
                objResources.ReportStatusWndHandle = PermissionsReportStatusWindowHandle
                objResources.FolderNameWndHandle = PermissionsReportFolderNameWindowHandle
                objResources.ReportCancelStatus = PermissionsReportCancelWindowHandle
                ' Only elements 0 and 1 of the copy are used below. Tables needs at least two
                ' entries, or the index error is caught by ErrorHandler and logged.
                varSharedFolder = VB6.CopyArray(Tables)
                ' A folder type with a report ID outside the four listed below does nothing
                ' further. An object type that is neither folders nor files does nothing either.
                If ObjectType = ObjectTypeEnum.ObjectTypeFolders Then
                    If (strReportID = "Report214") Or (strReportID = "Report224") Or (strReportID = "Report211") Or (strReportID = "Report222") Then
                        ' Folder Permission and Accessed Trustee validation is done here
                        objSharedFolder = New BuiltinReports
                        objSharedFolder.AppPath = mGlob.GStr_AppPath
                        objSharedFolder.ReportId = strReportID
                        objSharedFolder.ConnectionMGRObject = objConnectionManager
                        objSharedFolder.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                        objSharedFolder.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        objSharedFolder.TimeStampName = m_objDataHandler.Gstr_TableTimeStamp
                        objSharedFolder.IncludeMembership = IncludeMembership
                        objSharedFolder.IncludeSID = IncludeSID
                        objSharedFolder.ValidatorInfo = ValidatorInfo
                        ' A non-zero window handle means an interactive run fed by the on-screen
                        ' progress boxes and cancel control. Zero selects the PowerExport boxes
                        ' and IsInteractive "N".
                        If WndHandle <> 0 Then
                            objSharedFolder.IsInteractive = "Y"
                            objSharedFolder.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            objSharedFolder.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            objSharedFolder.PermissionReportCancel = PermissionReportCancel
                        Else
                            objSharedFolder.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            objSharedFolder.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            objSharedFolder.IsInteractive = "N"
                        End If
                        ' Receives the parallel arrays, the two table names and the process flag.
                        ' It sets ValidationStatus.
                        objSharedFolder.ValidateShareFolderPermissions(varSharedFolderName, varSharedFolderStartMonth, varSharedFolderEndMonth, varSharedFolder(0), varSharedFolder(1), blnProcessTypeOption1, varSharedFolderStartYear, ValidationStatus)
                    End If
                ElseIf ObjectType = ObjectTypeEnum.ObjectTypeFiles Then
                    ' File Permission and Accessed Trustee validation is done here
                    objSharedFolder = New BuiltinReports
                    objSharedFolder.AppPath = mGlob.GStr_AppPath
                    objSharedFolder.ReportId = strReportID
                    objSharedFolder.ConnectionMGRObject = objConnectionManager
                    objSharedFolder.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                    objSharedFolder.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                    objSharedFolder.TimeStampName = m_objDataHandler.Gstr_TableTimeStamp
                    objSharedFolder.IncludeMembership = IncludeMembership
                    objSharedFolder.IncludeSID = IncludeSID
                    objSharedFolder.ValidatorInfo = ValidatorInfo
                    If WndHandle <> 0 Then
                        objSharedFolder.IsInteractive = "Y"
                        objSharedFolder.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                        objSharedFolder.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                        objSharedFolder.PermissionReportCancel = PermissionReportCancel
                    Else
                        objSharedFolder.IsInteractive = "N"
                        objSharedFolder.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                        objSharedFolder.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                    End If
                    ' File counterpart of the folder call, with identical arguments.
                    objSharedFolder.ValidateShareFilePermissions(varSharedFolderName, varSharedFolderStartMonth, varSharedFolderEndMonth, varSharedFolder(0), varSharedFolder(1), blnProcessTypeOption1, varSharedFolderStartYear, ValidationStatus)
                End If
            End If
        End With

' Reached after a normal finish and through Resume from the handler, so the working arrays are
' erased on both paths.
ErrorHandler_Exit:
        Erase varSharedFolderName
        Erase varSharedFolderEndMonth
        Erase varSharedFolderStartMonth
        Erase varSharedFolder
        Exit Sub

ErrorHandler:
        ' Log context is chosen by object type, with its own label for Report213. An error under
        ' any other object type is not logged.
        If ObjectType = ObjectTypeEnum.ObjectTypeFolders Then
            If strReportID = "Report213" Then
                WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - Folders-GetFolderPermissions(Builtin Report)")
            Else
                WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - Folder")
            End If
        ElseIf ObjectType = ObjectTypeEnum.ObjectTypeFiles Then
            WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - File")
        End If
        ' Resume clears the error state before cleanup; the sub then returns without raising.
        Resume ErrorHandler_Exit
    End Sub

    ''' <summary>
    ''' Shares come from AuditReportInfoSelection.ShareWrapper, not from a parameter. The search
    ''' itself runs only when IsSearchReport and IsAuditReport are both True. Status rows are
    ''' written for the kept shares in either case.
    ''' </summary>
    Private Sub SearchSharedFolderPermissions(ByRef strReportID As String, ByRef WndHandle As Integer, ByRef ABForced As Boolean, Optional ByRef DataEnumerationstatus As String = Nothing)
        On Error GoTo ErrorHandler
        Dim intLoop As Short
        Dim strFolderName As String
        Dim varSharedFolderStartMonth As Short
        Dim objSharedFolderAudit As BuiltinReports
        Dim Response As DialogResult
        Dim strDBName As String
        Dim varSharedFolder() As String
        Dim varSharedFolderName() As Object
        Dim varSharedFolderStartMont() As Object
        Dim varSharedFolderEndMont() As Object
        Dim cnt3 As Short
        Dim cnt4 As Short
        Dim blnIncludeowner As Boolean
        Dim intLoop2 As Short
        Dim strStatus As String
        Dim blnProcessTypeOption1 As Boolean
        Dim blnProcessTypeOption2 As Boolean
        Dim CurrentDate As Date
        Dim CurrentDateParam As String
        Dim PreviousExecutionDate As Date
        Dim PreviousExecutionDateParam As String
        Dim DomainName() As Object

        blnProcessTypeOption2 = False
        ' Created up front, but configured only inside the IsSearchReport And IsAuditReport
        ' branch.
        objSharedFolderAudit = New BuiltinReports
        strStatus = String.Empty
        DomainName = Nothing
        With m_objDataHandler
            .GGrid.ColumnCount = 0
            strDBName = .DbName("Enumerator")

            ' A forced run first deletes earlier results and this report's status rows. These
            ' calls repeat once per non-blank share and once per Tables entry, each time with the
            ' same arguments.
            If ABForced Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If Not IsNothing(AuditReportInfoSelection) Then
                        If AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                            For Each SSFolder As ShareFolderWrapper In AuditReportInfoSelection.ShareWrapper
                                If Trim(SSFolder.ShareName) <> "" Then
                                    For intLoop = 0 To UBound(Tables)
                                        ' Access back end: each table is cleared in the local
                                        ' database with an empty condition, and tblStatus is
                                        ' cleared for this report name only.
                                        mGlob.Zap(Tables(intLoop), .DbName("."), "")
                                        mGlob.Zap("tblStatus", .DbName("."), "ReportName = " & mGlob.Quotes(strReportID))
                                    Next
                                End If
                            Next
                        End If
                    End If
                Else
                    If Not IsNothing(AuditReportInfoSelection) Then
                        If AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                            For Each SSFolder As ShareFolderWrapper In AuditReportInfoSelection.ShareWrapper
                                If Trim(SSFolder.ShareName) <> "" Then
                                    For intLoop = 0 To UBound(Tables)
                                        ' SQL back end: the database name is NTFS_AUDITOR, a
                                        ' hyphen and the machine name. Status rows live in
                                        ' [ManagerPowerSearchtblStatus] instead of tblStatus.
                                        mGlob.ZapSQLTable(Tables(intLoop), NTFS_AUDITOR & "-" & My.Computer.Name, "")
                                        mGlob.ZapSQLTable("[ManagerPowerSearchtblStatus]", NTFS_AUDITOR & "-" & My.Computer.Name, "ReportName = " & mGlob.Quotes(strReportID))
                                    Next
                                End If
                            Next
                        End If
                    End If
                End If
            End If

            cnt4 = 0
            cnt3 = 0

            If Not IsNothing(AuditReportInfoSelection) Then
                If AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                    ' blnProcessTypeOption2 was set to False beforehand and goes in its own
                    ' argument position. blnProcessTypeOption1 is shared by every share's key.
                    ReportOptions.GetReportSelectionOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), strReportID, blnProcessTypeOption1, blnProcessTypeOption2, False, False, False)
                    For Each SSFolder As ShareFolderWrapper In AuditReportInfoSelection.ShareWrapper
                        If Trim(SSFolder.ShareName) <> "" Then
                            ' Fills blnIncludeowner and varSharedFolderStartMonth for this share.
                            ' Despite its name, varSharedFolderStartMonth is the Short folder
                            ' option stored in the EndMont array below.
                            ReportOptions.Shared_ParseDrivesInformation(SSFolder.ShareName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), strReportID, blnIncludeowner, varSharedFolderStartMonth, SSFolder.DomainName, False)
                            strFolderName = SSFolder.ShareName & "|" & blnIncludeowner & "|" & varSharedFolderStartMonth & "|" & blnProcessTypeOption1
                            ' Looks up the status under the same pipe-joined key that UpdateStatus
                            ' writes at the end, using the "Manager Power Search" table name from
                            ' GetTableResName.
                            Call ReportOptions.GetBuiltinReportStatus(strFolderName, strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), strStatus, .GetTableResName("Manager Power Search"))
                            ' Only a "C" status prompts. Response starts as DialogResult.None, so
                            ' a share with any other status falls to the Else branch and is kept.
                            If strStatus = "C" Then
                                Response = MessageBox.Show("The previous data collection was canceled." + Chr(13) + Chr(10) + "Do you want to refresh data ?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            End If
                            ' Response carries over from share to share. That has no effect on
                            ' which shares are kept, because the Yes branch and the Else branch
                            ' add the share identically.
                            If Response = DialogResult.Yes Then
                                cnt4 = cnt4 + 1
                                ReDim Preserve varSharedFolderName(cnt4)
                                varSharedFolderName(cnt4 - 1) = SSFolder.ShareName
                                ReDim Preserve varSharedFolderStartMont(cnt4)
                                varSharedFolderStartMont(cnt4 - 1) = blnIncludeowner
                                ReDim Preserve varSharedFolderEndMont(cnt4)
                                varSharedFolderEndMont(cnt4 - 1) = varSharedFolderStartMonth
                                ReDim Preserve DomainName(cnt4)
                                DomainName(cnt4 - 1) = SSFolder.DomainName
                            ElseIf Response = DialogResult.No Then
                                ' Answering No for any cancelled share leaves at once. No search
                                ' runs and no timestamp or status row is written, even for shares
                                ' kept earlier.
                                Exit Sub
                            Else
                                cnt4 = cnt4 + 1
                                ReDim Preserve varSharedFolderName(cnt4)
                                varSharedFolderName(cnt4 - 1) = SSFolder.ShareName
                                ReDim Preserve varSharedFolderStartMont(cnt4)
                                varSharedFolderStartMont(cnt4 - 1) = blnIncludeowner
                                ReDim Preserve varSharedFolderEndMont(cnt4)
                                varSharedFolderEndMont(cnt4 - 1) = varSharedFolderStartMonth
                                ReDim Preserve DomainName(cnt4)
                                DomainName(cnt4 - 1) = SSFolder.DomainName
                            End If
                        End If
                    Next
                End If
            End If

            If cnt4 <= 0 Then
                'nothing selected
            Else
                ' The first two entries of this copy are passed to the search as table names, so
                ' Tables needs at least two elements.
                varSharedFolder = VB6.CopyArray(Tables)
                ' The timestamp row is inserted for all kept share names before the search starts,
                ' including the spare Nothing slot at the end of the array.
                ReportOptions.InsertTimeStampTable(strReportID, varSharedFolderName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")))
                ' When either flag is False, no search runs, but the status loop below still marks
                ' each share.
                If IsSearchReport And IsAuditReport Then
                    If WndHandle <> 0 Then
                        objSharedFolderAudit.IsInteractive = "Y"
                        objSharedFolderAudit.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                        objSharedFolderAudit.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                        objSharedFolderAudit.PermissionReportCancel = PermissionReportCancel

                    Else
                        objSharedFolderAudit.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                        objSharedFolderAudit.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                        objSharedFolderAudit.IsInteractive = "N"

                    End If
                    objSharedFolderAudit.AuditReportInfoSelection = AuditReportInfoSelection
                    objSharedFolderAudit.AdvancedPermissions = AuditReportInfoSelection.Permissions
                    ' Also stored in the class-level AdvancedPermissions, so other members see the
                    ' permissions used by this search.
                    AdvancedPermissions = AuditReportInfoSelection.Permissions
                    objSharedFolderAudit.AppPath = mGlob.GStr_AppPath
                    objSharedFolderAudit.ReportId = strReportID
                    objSharedFolderAudit.ConnectionMGRObject = objConnectionManager
                    objSharedFolderAudit.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                    objSharedFolderAudit.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                    objSharedFolderAudit.ReportName = ReportName
                    objSharedFolderAudit.IsSearchReport = IsSearchReport
                    objSharedFolderAudit.TimeStampName = m_objDataHandler.Gstr_TableTimeStamp

                    ' IncludeFiles chooses between a folder-only search and a search that includes
                    ' files. Both take the same argument list, with DomainName last.
                    If AuditReportInfoSelection.IncludeFiles = False Then
                        objSharedFolderAudit.SearchSharedFolderAuditPermissions(varSharedFolderName, varSharedFolderStartMont, varSharedFolderEndMont, varSharedFolder(0), varSharedFolder(1), blnProcessTypeOption1, DomainName)
                    Else
                        objSharedFolderAudit.SearchShareFileAuditPermissions(varSharedFolderName, varSharedFolderStartMont, varSharedFolderEndMont, varSharedFolder(0), varSharedFolder(1), blnProcessTypeOption1, DomainName)
                    End If
                End If

                ' UBound includes the spare trailing slot left by ReDim Preserve. Trim of that
                ' Nothing element gives "", so the slot is skipped.
                For intLoop2 = 0 To UBound(varSharedFolderName)
                    If Trim(varSharedFolderName(intLoop2)) <> "" Then
                        ' Same field order as the lookup key above: name, include-owner flag,
                        ' folder option, process flag, for example "Share1|True|2|False".
                        strFolderName = varSharedFolderName(intLoop2) & "|" & varSharedFolderStartMont(intLoop2) & "|" & varSharedFolderEndMont(intLoop2) & "|" & blnProcessTypeOption1
                        If ExpImpSharedFolderName IsNot Nothing Then
                            ' Copied on every pass, so the caller gets the text box contents
                            ' whenever the box exists.
                            DataEnumerationstatus = ExpImpSharedFolderName.Text
                        End If

                        ' With non-empty text box text, that text is written as the status of the
                        ' first kept share and the loop stops. The remaining shares get no status
                        ' row in this pass.
                        If ExpImpSharedFolderName IsNot Nothing AndAlso ExpImpSharedFolderName.Text <> "" Then
                            PreviousExecutionDate = Date.Now
                            ' Format: two-digit day, abbreviated month name, comma, four-digit
                            ' year, then 12-hour time with seconds and an AM/PM designator.
                            PreviousExecutionDateParam = PreviousExecutionDate.ToString("dd MMM, yyyy hh:mm:ss tt")
                            Call ReportOptions.UpdateStatus(strFolderName, strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), ExpImpSharedFolderName.Text, CurrentWindowHandle, PreviousExecutionDateParam)
                            Exit For
                        Else
                            CurrentDate = Date.Now
                            CurrentDateParam = CurrentDate.ToString("dd MMM, yyyy hh:mm:ss tt")
                            ' Default path: each kept share gets status "D" with its own
                            ' current-time stamp, in the same format as above.
                            Call ReportOptions.UpdateStatus(strFolderName, strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), "D", CurrentWindowHandle, CurrentDateParam)
                        End If

                    End If
                Next
            End If
        End With

' Shared cleanup for the normal end and for errors resumed from the handler. The Exit Sub on a No
' answer does not pass through here.
ErrorHandler_Exit:
        Erase varSharedFolderName
        Erase varSharedFolderEndMont
        Erase varSharedFolderStartMont
        Erase varSharedFolder
        Exit Sub

ErrorHandler:
        ' Every failure in this sub, including one inside a dialog or BuiltinReports call, is
        ' logged under one context label and then resumed to cleanup.
        WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folder")
        Resume ErrorHandler_Exit
    End Sub

    ''' <summary>
    ''' Builds a "Not like" condition that excludes rows whose column contains the path anywhere. An
    ''' empty path, or an error, returns Nothing. For search reports the column is always
    ''' [Permissions] and strParamName is ignored. For example, path "Share1" with the default
    ''' column gives ([Permissions] Not like %Share1%), with the pattern wrapped by mGlob.Quotes.
    ''' </summary>
    Private Function GetUNCFolderPathNameSQLExclusionCondition(ByVal strPathName As String, Optional ByVal strParamName As String = "[Permissions]") As String
        On Error GoTo ErrorHandler
        Dim strTempSQL As String = Nothing

        ' ISEmpty guards the build, so an empty path leaves strTempSQL as Nothing and the caller
        ' gets no condition.
        If Not mGlob.ISEmpty(strPathName) Then
            If IsSearchReport = False Then
                strTempSQL = "(" & strParamName & " Not like " & mGlob.Quotes("%" + strPathName & "%") & ")"
            Else
                strTempSQL = "([Permissions] Not like " & mGlob.Quotes("%" + strPathName & "%") & ")"
            End If
        End If

ErrorHandler_Exit:
        ' Assigned at the exit label, so the normal path and the error path both return through
        ' this single assignment.
        GetUNCFolderPathNameSQLExclusionCondition = strTempSQL
        Exit Function

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "Reports", "GetUNCFolderPathNameSQLExclusionCondition")
        ' Any condition built before the error is discarded; callers must allow for a Nothing
        ' result.
        strTempSQL = Nothing
        Resume ErrorHandler_Exit
    End Function

End Class
