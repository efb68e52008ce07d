' Runs a built-in or search permission report over a list of folder or file paths and records its
' progress in a status table. It optionally empties the backend result tables first, then reads
' each path's saved report options and, if the last run was canceled, asks whether to refresh.
' Each accepted path and its option values are stored at the same index of a set of parallel
' arrays. These arrays go to a report engine object, chosen by object type, search and audit mode
' and report ID, which writes into the first two tables of Tables. Afterwards each path's status
' row is updated with either the status text box contents or the completion marker "D", under the
' same pipe-joined key used for the earlier lookup.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon
#If CONFIG = "x86" Then
Imports NTFSManagerDataCom
#ElseIf CONFIG = "x64" Then
Imports NTFSManagerDataComX64
#End If
Partial Public Class Reports
    'Folder Permissions
    Private txtReportStatus As System.Windows.Forms.TextBox
#Region "Search Folder Permission report Using builtin report aceess control"
    'Search Folder or File Permission
    Private Sub SearchSharedFolderPermissions(ByRef StrReportName As String, ByRef IsBuiltinReport As Integer, ByRef IsBackend As Boolean, ByRef ObjectStatus As ObjectTypeEnum, Optional ByRef FolderNames As Object = Nothing, Optional ByRef strQuery As String = Nothing)
        ' Any runtime error in the body jumps to ErrHand, which logs it and resumes at the cleanup
        ' label; the Exit Sub statements inside the body skip that cleanup.
        On Error GoTo ErrHand
        ' These per-folder values are passed to the ReportOptions calls for each folder, and
        ' whatever they hold after those calls is copied into the matching parallel array.
        Dim ReviewFlag, AceInheritanceFlag, AceStatus, AceInheritedFrom, SharedRowFlag, AceApplies As Boolean
        Dim strAnswer As DialogResult
        Dim InheritanceValue As Short
        Dim RetVal As Boolean
        ' The counters are Short, so more than 32767 accepted folders would overflow and be routed
        ' to ErrHand.
        Dim i, i1, iIndex, iCount, j As Short
        Dim TableNameFolderDef, strEndDate As String
        Dim TableNames() As String
        ' All the arrays declared as Object() here are parallel: index k in each one refers to the
        ' same accepted folder.
        Dim SelectedFolders() As Object = Nothing
        Dim SharedRowFlagArray() As Object = Nothing
        Dim InheritanceValueArray() As Object = Nothing
        RetVal = False
        ' Created up front for the folder branch; the file branch replaces it with a fresh
        ' instance before use.
        Dim BuiltinReports As New NTFSAuditorDataCom.BuiltinReports
        Dim strStatus As String = String.Empty
        Dim FSFolder As String = String.Empty
        Dim FSFolderArray() As Object = Nothing
        Dim PermissionManagerDBCon As Object = Nothing
        Dim RsPermTable As Object = Nothing
        Dim RsCommonTable As Object = Nothing
        Dim strSharePermission As String = String.Empty
        Dim AceAppliesArray() As Object = Nothing
        Dim AceInheritedFromArray() As Object = Nothing
        Dim AceInheritanceFlagArray() As Object = Nothing
        Dim AceStatusArray() As Object = Nothing
        Dim sharePermission() As Object = Nothing
        Dim StatusString() As Object = Nothing
        Dim strTime As String
        Dim strEndTime As String
        ' Clearing the grid's columns before the run means no earlier report layout carries over.
        With m_objDataHandler
            .GGrid.ColumnCount = 0
            TableNameFolderDef = .DbName("Enumerator")
            ' Backend runs start from empty result tables, using Access or SQL Server helpers
            ' depending on the configured backend.
            If IsBackend Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' For each non-blank folder every table in Tables is emptied, and this
                    ' report's status rows are deleted once per table, so the work repeats for
                    ' each folder.
                    If Not IsNothing(FolderNames) And IsArray(FolderNames) Then
                        For i = 0 To UBound(FolderNames)
                            If Trim(FolderNames(i)) <> "" Then
                                For j = 0 To UBound(Tables)
                                    mGlob.Zap(Tables(j), .DbName("."), "")
                                    mGlob.Zap("tblStatus", .DbName("."), "ReportName = " & mGlob.Quotes(StrReportName))
                                Next j
                            End If
                        Next i
                    End If
                Else
                    If Not IsNothing(FolderNames) And IsArray(FolderNames) Then
                        For i = 0 To UBound(FolderNames)
                            If Trim(FolderNames(i)) <> "" Then
                                For j = 0 To UBound(Tables)
                                    ' The SQL database name is built from NTFS_AUDITOR, a hyphen
                                    ' and the local machine name, the same name used when opening
                                    ' recordsets below.
                                    mGlob.ZapSQLTable(Tables(j), NTFS_AUDITOR & "-" & My.Computer.Name, "")
                                    mGlob.ZapSQLTable("[ManagerPowerSearchtblStatus]", NTFS_AUDITOR & "-" & My.Computer.Name, "ReportName = " & mGlob.Quotes(StrReportName))
                                Next j
                            End If
                        Next i
                    End If
                End If
            End If
            ' iCount counts the folders accepted so far and sets the size of every parallel array.
            iCount = 0
            iIndex = 0
            If Not IsNothing(FolderNames) And IsArray(FolderNames) Then
                ' IIf picks the Access database name or the single SQL database name; both
                ' arguments are evaluated, but only the one matching the backend is passed.
                ReportOptions.GetReportSelectionOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), StrReportName, ReviewFlag, RetVal, False, False, False)
                For i = 0 To UBound(FolderNames)
                    If Trim(FolderNames(i)) <> "" Then
                        ' For each non-blank path this reads the share row flag, inheritance value
                        ' and file system folder, then the ACE filter settings and share
                        ' permission stored for this report.
                        ReportOptions.Shared_ParseDrivesInformation(FolderNames(i), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), StrReportName, SharedRowFlag, InheritanceValue, FSFolder, False)
                        ReportOptions.EnumerateFileDirectoryInfoGet(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), StrReportName, AceApplies, AceInheritedFrom, AceInheritanceFlag, AceStatus, InheritanceValue, strSharePermission, FolderNames(i))
                        strEndDate = FolderNames(i) & "|" & SharedRowFlag & "|" & InheritanceValue & "|" & ReviewFlag
                        ReportOptions.GetBuiltinReportStatus(strEndDate, StrReportName, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName("."))), strStatus, .GetTableResName("Manager Power Search"))
                        ' Only status "C" (a canceled earlier collection) prompts the user; other
                        ' statuses leave strAnswer unchanged.
                        Select Case strStatus
                            Case "C"
                                strAnswer = MessageBox.Show("The previous data collection was canceled." + vbCrLf + "Do you want to refresh data ?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        End Select
                        ' strAnswer is not reset inside the loop, so once a prompt is answered
                        ' that answer also governs the later folders. Yes and the untouched
                        ' default (None) both store the folder; No ends the whole method without
                        ' cleanup.
                        If strAnswer = Windows.Forms.DialogResult.Yes Then
                            iCount = iCount + 1
                            ' ReDim Preserve to iCount keeps one spare slot: after two folders
                            ' each array has indices 0 to 2, with index 2 empty, which the blank
                            ' check in the status loop skips.
                            ReDim Preserve SelectedFolders(iCount)
                            SelectedFolders(iCount - 1) = FolderNames(i)
                            ReDim Preserve SharedRowFlagArray(iCount)
                            SharedRowFlagArray(iCount - 1) = SharedRowFlag
                            ReDim Preserve InheritanceValueArray(iCount)
                            InheritanceValueArray(iCount - 1) = InheritanceValue
                            ReDim Preserve FSFolderArray(iCount)
                            FSFolderArray(iCount - 1) = FSFolder
                            ReDim Preserve AceInheritanceFlagArray(iCount)
                            AceInheritanceFlagArray(iCount - 1) = AceInheritanceFlag
                            ReDim Preserve AceStatusArray(iCount)
                            AceStatusArray(iCount - 1) = AceStatus
                            ReDim Preserve AceInheritedFromArray(iCount)
                            AceInheritedFromArray(iCount - 1) = AceInheritedFrom
                            ReDim Preserve AceAppliesArray(iCount)
                            AceAppliesArray(iCount - 1) = AceApplies
                            ReDim Preserve sharePermission(iCount)
                            sharePermission(iCount - 1) = strSharePermission
                        ElseIf strAnswer = Windows.Forms.DialogResult.No Then
                            Exit Sub
                        Else
                            iCount = iCount + 1
                            ReDim Preserve SelectedFolders(iCount)
                            SelectedFolders(iCount - 1) = FolderNames(i)
                            ReDim Preserve SharedRowFlagArray(iCount)
                            SharedRowFlagArray(iCount - 1) = SharedRowFlag
                            ReDim Preserve InheritanceValueArray(iCount)
                            InheritanceValueArray(iCount - 1) = InheritanceValue
                            ReDim Preserve FSFolderArray(iCount)
                            FSFolderArray(iCount - 1) = FSFolder
                            ReDim Preserve AceInheritanceFlagArray(iCount)
                            AceInheritanceFlagArray(iCount - 1) = AceInheritanceFlag
                            ReDim Preserve AceStatusArray(iCount)
                            AceStatusArray(iCount - 1) = AceStatus
                            ReDim Preserve AceInheritedFromArray(iCount)
                            AceInheritedFromArray(iCount - 1) = AceInheritedFrom
                            ReDim Preserve AceAppliesArray(iCount)
                            AceAppliesArray(iCount - 1) = AceApplies
                            ReDim Preserve sharePermission(iCount)
                            sharePermission(iCount - 1) = strSharePermission
                        End If
                    End If
                Next i
            End If
            ' Nothing is run or recorded when no folder was accepted, for example when every entry
            ' was blank.
            If iCount > 0 Then
                ' VB6.CopyArray gives a String array; index 0 is passed as the permission table
                ' and index 1 as the common table.
                TableNames = CType(VB6.CopyArray(Tables), String())
                ' For non-search reports other than the listed IDs on SQL Server, both tables are
                ' opened with "Where 1=2", which returns no rows and only the column layout. If
                ' the second open fails, the first recordset and the connection are closed before
                ' exiting.
                If Not Me.IsSearchReport And StrReportName <> "Report214" And StrReportName <> "Report224" And StrReportName <> "Report215" And StrReportName <> "Report225" And StrReportName <> "Report255" Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        If Not GetSQLRecordSet(PermissionManagerDBCon, RsPermTable, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & TableNames(0) & " Where 1=2") Then Exit Sub
                        If Not GetSQLRecordSet(PermissionManagerDBCon, RsCommonTable, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & TableNames(1) & " Where 1=2") Then
                            Call CloseRecordsetEx(RsPermTable)
                            Call CloseDBConnectionEx(PermissionManagerDBCon)
                            Exit Sub
                        End If
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    End If
                End If

                ' Writes the timestamp entries for the accepted folders before the engine runs.
                ReportOptions.InsertTimeStampTable(StrReportName, SelectedFolders, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName("."))))

                If ObjectStatus = ObjectTypeEnum.ObjectTypeFolders Then
                    ' Both later branches require IsSearchReport, so in the folder case a
                    ' non-search report never reaches the engine, whatever its ID.
                    If Not Me.IsSearchReport And StrReportName <> "Report214" And StrReportName <> "Report224" And StrReportName <> "Report255" Then
                        'Do nothing
                    ElseIf Me.IsSearchReport And Not Me.IsAuditReport Then
                        BuiltinReports.AppPath = mGlob.GStr_AppPath
                        BuiltinReports.ReportId = StrReportName
                        BuiltinReports.ConnectionMGRObject = objConnectionMGR
                        BuiltinReports.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                        BuiltinReports.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        BuiltinReports.SelectedAceTypes = SelectedAceTypes
                        BuiltinReports.BasicPermissions = BasicPermissions
                        BuiltinReports.CommonPermissions = CommonPermissions
                        BuiltinReports.AdvancedPermissions = AdvancedPermissions
                        BuiltinReports.ReportName = ReportName
                        BuiltinReports.IsSearchReport = Me.IsSearchReport
                        BuiltinReports.ExactPermissions = ExactPermissions
                        BuiltinReports.TimeStampName = m_objDataHandler.Gstr_TableTimeStamp
                        BuiltinReports.InheritanceMode = InheritanceMode
                        BuiltinReports.IsBasic = IsBasic
                        BuiltinReports.SearchStartStringlist = SearchStartStringlist
                        BuiltinReports.SearchEndStringlist = SearchEndStringlist
                        ' A nonzero IsBuiltinReport runs in interactive mode ("Y") with the form's
                        ' text boxes and cancel control; otherwise mode "N" uses the PowerExport
                        ' text boxes.
                        If IsBuiltinReport <> 0 Then
                            BuiltinReports.IsInteractive = "Y"
                            BuiltinReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            BuiltinReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            BuiltinReports.PermissionReportCancel = PermissionReportCancel
                        Else
                            BuiltinReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            BuiltinReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            BuiltinReports.IsInteractive = "N"
                        End If
                        ' IncludeFiles picks the file-audit search method instead of the
                        ' folder-only one; both take the same arguments.
                        If IncludeFiles Then
                            BuiltinReports.SearchShareFileAuditPermissions(SelectedFolders, SharedRowFlagArray, InheritanceValueArray, TableNames(0), TableNames(1), ReviewFlag, FSFolderArray, AceAppliesArray, AceInheritedFromArray, AceInheritanceFlagArray, AceStatusArray)
                        Else
                            BuiltinReports.SearchSharedFolderPermissions(SelectedFolders, SharedRowFlagArray, InheritanceValueArray, TableNames(0), TableNames(1), ReviewFlag, FSFolderArray, AceAppliesArray, AceInheritedFromArray, AceInheritanceFlagArray, AceStatusArray)
                        End If
                    ElseIf Me.IsSearchReport And Me.IsAuditReport Then
                        If IsBuiltinReport <> 0 Then
                            BuiltinReports.IsInteractive = "Y"
                            BuiltinReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            BuiltinReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            BuiltinReports.PermissionReportCancel = PermissionReportCancel
                        Else
                            BuiltinReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            BuiltinReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            BuiltinReports.IsInteractive = "N"
                        End If
                        If IncludeFiles Then
                            BuiltinReports.SearchShareFileAuditPermissions(SelectedFolders, SharedRowFlagArray, InheritanceValueArray, TableNames(0), TableNames(1), ReviewFlag, FSFolderArray, Nothing, Nothing, Nothing, Nothing)
                        Else
                            BuiltinReports.SearchSharedFolderPermissions(SelectedFolders, SharedRowFlagArray, InheritanceValueArray, TableNames(0), TableNames(1), ReviewFlag, FSFolderArray, Nothing, Nothing, Nothing, Nothing)
                        End If
                    End If
                ElseIf ObjectStatus = ObjectTypeEnum.ObjectTypeFiles Then
                    ' In the file case the engine runs for search reports and for Report215 and
                    ' Report225; other non-search reports do nothing here.
                    If Not Me.IsSearchReport And StrReportName <> "Report215" And StrReportName <> "Report225" Then
                        'nothing
                    Else
                        ' A new engine instance is used here, so none of the folder branch
                        ' settings apply; only the connection, paths, window handle and
                        ' interactive settings are set before collecting file permissions.
                        BuiltinReports = New NTFSAuditorDataCom.BuiltinReports
                        BuiltinReports.AppPath = mGlob.GStr_AppPath
                        BuiltinReports.ReportId = StrReportName
                        BuiltinReports.ConnectionMGRObject = objConnectionMGR
                        BuiltinReports.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                        BuiltinReports.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        If IsBuiltinReport <> 0 Then
                            BuiltinReports.IsInteractive = "Y"
                            BuiltinReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            BuiltinReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            BuiltinReports.PermissionReportCancel = PermissionReportCancel
                        Else
                            BuiltinReports.IsInteractive = "N"
                            BuiltinReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            BuiltinReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                        End If
                        BuiltinReports.GetShareFilePermissions(SelectedFolders, SharedRowFlagArray, InheritanceValueArray, TableNames(0), TableNames(1), ReviewFlag, FSFolderArray)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If Not (StrReportName = "Report214" Or StrReportName = "Report224" Or StrReportName = "Report215" Or StrReportName = "Report225") Then
                        Call CloseRecordsetEx(RsPermTable)
                        Call CloseRecordsetEx(RsCommonTable)
                        Call CloseDBConnectionEx(PermissionManagerDBCon)
                    End If
                End If
                ' Iterates to UBound, which includes the spare empty slot; Trim of an empty
                ' element gives "" so that slot is skipped.
                For i1 = 0 To UBound(SelectedFolders)
                    If Trim(SelectedFolders(i1)) <> "" Then
                        strEndDate = SelectedFolders(i1) & "|" & SharedRowFlagArray(i1) & "|" & InheritanceValueArray(i1) & "|" & ReviewFlag
                        ' strQuery is ByRef, so the caller receives the text box contents whenever
                        ' txtReportStatus exists.
                        If (Not txtReportStatus Is Nothing) Then
                            strQuery = txtReportStatus.Text
                        End If
                        ' When the status text box has text, that text is stored with a timestamp
                        ' for the first folder only and the loop stops; otherwise every folder is
                        ' marked "D" with the finish time. The timestamp format is day,
                        ' abbreviated month, year, then 12-hour time with AM/PM.
                        If ((Not txtReportStatus Is Nothing) AndAlso txtReportStatus.Text <> "") Then
                            strTime = Date.Now.ToString("dd MMM, yyyy hh:mm:ss tt")
                            ReportOptions.UpdateStatus(strEndDate, StrReportName, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName("."))), txtReportStatus.Text, CurrentWindowHandle, strTime)
                            Exit For
                        Else
                            strEndTime = Date.Now.ToString("dd MMM, yyyy hh:mm:ss tt")
                            ReportOptions.UpdateStatus(strEndDate, StrReportName, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName("."))), "D", CurrentWindowHandle, strEndTime)
                        End If
                    End If
                Next i1
            End If
        End With
' Reached by normal completion and by Resume from the handler; it releases the main parallel
' arrays and the table list.
NoFolderPermissions:
        SelectedFolders = Nothing
        InheritanceValueArray = Nothing
        SharedRowFlagArray = Nothing
        TableNames = Nothing
        Exit Sub
' The log context is chosen from the object type, with Report213 folders tagged separately; errors
' with any other object type are not logged. Resume clears the error and continues at the cleanup
' label.
ErrHand:
        If ObjectStatus = ObjectTypeEnum.ObjectTypeFolders Then
            If StrReportName = "Report213" Then
                Call WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folders-GetFolderPermissions(Builtin Report)")
            Else
                Call WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folder")
            End If
        ElseIf ObjectStatus = ObjectTypeEnum.ObjectTypeFiles Then
            Call WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - File")
        End If
        Resume NoFolderPermissions
    End Sub
#End Region
End Class
