' Builds the shared-folder part of a built-in Power Search permission report.
' SearchSharedFolderPermissions can first empty the report tables. It then walks each non-blank
' share in AuditReportInfoSelection and reads that share's scan state. When the share is flagged
' for it, the entry is expanded through EnumerateShares into several share names. For every share
' kept, the name, scan flag, status and domain go into four parallel arrays, which are handed with
' this class's report settings and progress controls to a BuiltinReports object that runs the
' folder or file search. Afterwards a status row is written per share, and
' SearchSharedFolderPermissionsAsync runs the search off the calling thread.
#Region "Imports"
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSAuditorDataCom
Imports NTFSSecurityManagementSuiteCommon
#End Region
Partial Public Class Reports

#Region "DataMembers"
    ''' <summary>
    ''' When this box exists, its text is copied into PermisssionType after the search. When the box
    ''' also has text, that text replaces the default "D" status and only the first non-blank share
    ''' gets a status row.
    ''' </summary>
    Private txtReportStatus As TextBox

    ''' <summary>
    ''' Holds the array of collected share names for use after the method ends. That array includes
    ''' the empty slot left at its upper bound by the ReDim pattern below.
    ''' </summary>
    Dim objSharedFolderNames As Object
#End Region

#Region "Reports Builtin - Folder Permission Reporting"
    ''' <summary>
    ''' Hands every argument to SearchSharedFolderPermissions inside Task.Run, so the work runs on a
    ''' thread-pool thread. ConfigureAwait(False) means the code after the await does not return to
    ''' the caller's synchronization context.
    ''' </summary>
    Private Async Function SearchSharedFolderPermissionsAsync(ByVal reportID As String, intLevel As Integer, blnDefaultORG As Boolean, enumType As ObjectTypeEnum,
                                          Optional ByVal domainList As Object = Nothing, Optional PermisssionType As String = Nothing) As Threading.Tasks.Task
        Await Task.Run(Sub() SearchSharedFolderPermissions(reportID, intLevel, blnDefaultORG, enumType, domainList, PermisssionType)).ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' blnClearData and PermisssionType are ByRef. PermisssionType is assigned near the end, so the
    ''' caller's variable can change. Any runtime error jumps to the handler at the bottom, which
    ''' logs it and returns without rethrowing.
    ''' </summary>
    Private Sub SearchSharedFolderPermissions(ByRef reportID As String, ByRef intLevel As Integer, ByRef blnClearData As Boolean, Optional ByRef PermisssionType As String = Nothing)
        Dim blnPreviousScan As Boolean
        Dim blnPermScanned As Boolean
        Dim blnDefaultORG As Boolean
        Dim result As DialogResult
        Dim intStatus As Int16
        On Error GoTo ErrSearchSharedFolderPermissions
        Dim strPreviousScan As String
        Dim blnNTFSAuditManagerPermissions As Boolean
        Dim intRowCount As Int16
        Dim intCount As Int16
        Dim intRecordCount As Int16
        Dim intTableCount As Int16
        Dim colShareFolderNames As List(Of String)
        Dim NTFSSecurityManagementReport As BuiltinReports
        Dim strEnumerator As String
        Dim strPermissions As String
        Dim strPermissionReports As String()
        Dim arrScanResult() As Object
        Dim arrSharedFolderNames() As Object = Nothing
        arrScanResult = Nothing
        Dim arrDomainNames() As Object
        Dim arrStatus() As Object = Nothing
        blnNTFSAuditManagerPermissions = False
        NTFSSecurityManagementReport = New BuiltinReports
        strPreviousScan = String.Empty
        arrDomainNames = Nothing
        With objDataHandler
            ' Sets the grid to zero columns before any report data is gathered.
            .GGrid.ColumnCount = 0
            strEnumerator = .DbName("Enumerator")

            ' The deletes take no share filter, so each table in Me.Tables is emptied whole and
            ' the status rows for reportID are removed. The share loops only decide whether this
            ' happens, which needs at least one non-blank share, and how many times it repeats.
            If blnClearData Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If Not IsNothing(AuditReportInfoSelection) AndAlso AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                        For Each objShareWrapper As NTFSSecurityManagementSuiteCommon.ShareFolderWrapper In AuditReportInfoSelection.ShareWrapper
                            If Trim(objShareWrapper.ShareName) <> "" Then
                                For intTableCount = 0 To UBound(Me.Tables)
                                    Zap(Me.Tables(intTableCount), .DbName("."), "")
                                    Zap("tblStatus", .DbName("."), "ReportName = " & Quotes(reportID))
                                Next
                            End If
                        Next
                    End If
                Else
                    If Not IsNothing(AuditReportInfoSelection) AndAlso AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                        For Each objShareWrapper As NTFSSecurityManagementSuiteCommon.ShareFolderWrapper In AuditReportInfoSelection.ShareWrapper
                            If Trim(objShareWrapper.ShareName) <> "" Then
                                For intTableCount = 0 To UBound(Me.Tables)
                                    ZapSQLTable(Me.Tables(intTableCount), ADConnectionManager.GetSQLDBName(), "")
                                    ' On SQL the status table name is built from the configured
                                    ' table prefix and wrapped in brackets. On Access the fixed
                                    ' name tblStatus is used instead.
                                    ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblStatus]", ADConnectionManager.GetSQLDBName(), "ReportName = " & Quotes(reportID))
                                Next
                            End If
                        Next
                    End If
                End If
            End If

            ' intRecordCount is an Int16, so collecting more than 32,767 shares overflows and ends
            ' in the error handler.
            intRecordCount = 0
            intCount = 0

            If Not IsNothing(AuditReportInfoSelection) AndAlso AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                ' IIf evaluates both arguments, so DbName(".") and SingleSQLDbName(".") are both
                ' called on every use. Only the one matching the back end is passed.
                ' blnPreviousScan is handed in here and read later by every share.
                GetReportSelectionOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), reportID, blnPreviousScan, blnNTFSAuditManagerPermissions, False, False, False, True, False)
                For Each objShareWrapper As NTFSSecurityManagementSuiteCommon.ShareFolderWrapper In AuditReportInfoSelection.ShareWrapper
                    If Trim(objShareWrapper.ShareName) <> "" Then
                        ' Gives blnPermScanned, intStatus and blnDefaultORG to the parse call, and
                        ' the next steps read them for this share. For example, a share "\\srv01"
                        ' with scanned True, status 1, no previous scan and flag True yields
                        ' "\\srv01|True|1|False|True".
                        Shared_ParseDrivesInformation(objShareWrapper.ShareName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), reportID, blnPermScanned, intStatus, objShareWrapper.DomainName, blnDefaultORG)
                        strPermissions = objShareWrapper.ShareName & "|" & blnPermScanned & "|" & intStatus & "|" & blnPreviousScan & "|" & blnDefaultORG

                        ' Receives strPreviousScan, which the prompts below test against "C".
                        GetBuiltinReportStatus(strPermissions, reportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), strPreviousScan, .GetTableResName("Power Search"))

                        If blnDefaultORG Then
                            ' Leading backslashes are removed and written back to the wrapper
                            ' before enumeration, so "\\srv01" becomes "srv01".
                            objShareWrapper.ShareName = objShareWrapper.ShareName.ToString.TrimStart("\"c)
                            colShareFolderNames = EnumerateShares(objShareWrapper.ShareName, objShareWrapper.DomainName, True)

                            ' Each enumerated name gets the same scan flag, status and domain that
                            ' were read for its parent entry.
                            For Each shareName As String In colShareFolderNames

                                ' strPreviousScan is cleared after the prompt, so the prompt
                                ' appears once for this server and its answer applies to every share.
                                If strPreviousScan = "C" Then
                                    result = MessageBox.Show("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data ?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                    strPreviousScan = String.Empty
                                End If
                                ' result keeps its value across shares and wrappers. If no prompt
                                ' was ever shown it stays DialogResult.None and takes the Else
                                ' branch, which appends exactly as Yes does. No leaves the method
                                ' at once, with no status rows and no cleanup.
                                If result = DialogResult.Yes Then
                                    intRecordCount = intRecordCount + 1
                                    ' ReDim to intRecordCount while storing at intRecordCount - 1
                                    ' always leaves one empty slot at the top. After two shares,
                                    ' indexes 0 and 1 hold data and index 2 is Nothing.
                                    ReDim Preserve arrSharedFolderNames(intRecordCount)
                                    arrSharedFolderNames(intRecordCount - 1) = shareName

                                    ReDim Preserve arrScanResult(intRecordCount)
                                    arrScanResult(intRecordCount - 1) = blnPermScanned

                                    ReDim Preserve arrStatus(intRecordCount)
                                    arrStatus(intRecordCount - 1) = intStatus

                                    ReDim Preserve arrDomainNames(intRecordCount)
                                    arrDomainNames(intRecordCount - 1) = objShareWrapper.DomainName

                                ElseIf result = DialogResult.No Then
                                    Exit Sub
                                Else
                                    intRecordCount = intRecordCount + 1
                                    ReDim Preserve arrSharedFolderNames(intRecordCount)
                                    arrSharedFolderNames(intRecordCount - 1) = shareName
                                    ReDim Preserve arrScanResult(intRecordCount)
                                    arrScanResult(intRecordCount - 1) = blnPermScanned

                                    ReDim Preserve arrStatus(intRecordCount)
                                    arrStatus(intRecordCount - 1) = intStatus

                                    ReDim Preserve arrDomainNames(intRecordCount)
                                    arrDomainNames(intRecordCount - 1) = objShareWrapper.DomainName

                                End If

                            Next

                        Else
                            ' Unlike the loop above, strPreviousScan is not cleared here, so
                            ' whether this prompt appears depends on what GetBuiltinReportStatus
                            ' left for this wrapper.
                            If strPreviousScan = "C" Then
                                result = MessageBox.Show("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data ?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            End If
                            If result = DialogResult.Yes Then
                                intRecordCount = intRecordCount + 1
                                ReDim Preserve arrSharedFolderNames(intRecordCount)
                                arrSharedFolderNames(intRecordCount - 1) = objShareWrapper.ShareName

                                ReDim Preserve arrScanResult(intRecordCount)
                                arrScanResult(intRecordCount - 1) = blnPermScanned

                                ReDim Preserve arrStatus(intRecordCount)
                                arrStatus(intRecordCount - 1) = intStatus

                                ReDim Preserve arrDomainNames(intRecordCount)
                                arrDomainNames(intRecordCount - 1) = objShareWrapper.DomainName

                            ElseIf result = DialogResult.No Then
                                ' Ends the method before any timestamp, search or status update.
                                Exit Sub

                            Else
                                intRecordCount = intRecordCount + 1
                                ReDim Preserve arrSharedFolderNames(intRecordCount)
                                arrSharedFolderNames(intRecordCount - 1) = objShareWrapper.ShareName

                                ReDim Preserve arrScanResult(intRecordCount)
                                arrScanResult(intRecordCount - 1) = blnPermScanned

                                ReDim Preserve arrStatus(intRecordCount)
                                arrStatus(intRecordCount - 1) = intStatus

                                ReDim Preserve arrDomainNames(intRecordCount)
                                arrDomainNames(intRecordCount - 1) = objShareWrapper.DomainName

                            End If

                        End If
                    End If
                Next

            End If
            ' objSharedFolderNames keeps a reference to the names array after the local is cleared in cleanup.
            objSharedFolderNames = arrSharedFolderNames

            ' Nothing is written or searched when every share was blank or no selection existed.
            If intRecordCount > 0 Then

                ' Indexes 0 and 1 of this copy are passed as the two table names to the search, so
                ' Me.Tables needs at least two entries when the audit runs.
                strPermissionReports = CopyArray(Me.Tables)

                InsertTimeStampTable(reportID, arrSharedFolderNames, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")))
                ' And, not AndAlso, so both properties are read. The search runs only when both
                ' are True.
                If IsSearchReport And IsAuditReport Then
                    ' A nonzero level runs interactively, with the regular progress boxes and
                    ' cancel control. Level 0 sets "N" and wires the PowerExport progress boxes
                    ' instead.
                    If intLevel <> 0 Then
                        NTFSSecurityManagementReport.IsInteractive = "Y"
                        NTFSSecurityManagementReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                        NTFSSecurityManagementReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                        NTFSSecurityManagementReport.PermissionReportCancel = PermissionReportCancel

                    Else
                        NTFSSecurityManagementReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                        NTFSSecurityManagementReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport

                        NTFSSecurityManagementReport.IsInteractive = "N"
                    End If

                    NTFSSecurityManagementReport.AuditReportInfoSelection = AuditReportInfoSelection

                    NTFSSecurityManagementReport.AdvancedPermissions = AuditReportInfoSelection.Permissions
                    ' Both the report object and this class keep the selection's permissions.
                    AdvancedPermissions = AuditReportInfoSelection.Permissions
                    NTFSSecurityManagementReport.AppPath = GStr_AppPath
                    NTFSSecurityManagementReport.ReportId = reportID
                    NTFSSecurityManagementReport.ConnectionMGRObject = objConnectionMGR

                    ' No separator is inserted, so GStr_Path must already end with one for the log
                    ' to land inside that folder.
                    NTFSSecurityManagementReport.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                    NTFSSecurityManagementReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                    NTFSSecurityManagementReport.ReportName = ReportName
                    NTFSSecurityManagementReport.IsSearchReport = IsSearchReport

                    NTFSSecurityManagementReport.TimeStampName = objDataHandler.Gstr_TableTimeStamp
                    NTFSSecurityManagementReport.SearchStartStringlist = SearchStartStringlist
                    NTFSSecurityManagementReport.SearchEndStringlist = SearchEndStringlist
                    NTFSSecurityManagementReport.ACEType = ACEType
                    ' Chooses the folder-only search unless the selection includes files. The
                    ' folder call fills its four trailing optional arguments with Nothing.
                    If Not AuditReportInfoSelection.IncludeFiles Then
                        NTFSSecurityManagementReport.SearchSharedFolderAuditPermissions(arrSharedFolderNames, arrScanResult, arrStatus, strPermissionReports(0), strPermissionReports(1), blnPreviousScan, arrDomainNames, Nothing, Nothing, Nothing, Nothing)
                    Else

                        NTFSSecurityManagementReport.SearchShareFileAuditPermissions(arrSharedFolderNames, arrScanResult, arrStatus, strPermissionReports(0), strPermissionReports(1), blnPreviousScan, arrDomainNames)
                    End If

                End If

                ' The loop runs up to UBound, which is the empty top slot. Trim turns that Nothing
                ' into "", so the blank check skips it.
                For intRowCount = 0 To UBound(arrSharedFolderNames)
                    If Trim(arrSharedFolderNames(intRowCount)) <> "" Then
                        ' This status string has four fields, without the default flag that the
                        ' earlier string at 87 carried.
                        strPermissions = arrSharedFolderNames(intRowCount) & "|" & arrScanResult(intRowCount) & "|" & arrStatus(intRowCount) & "|" & blnPreviousScan
                        If txtReportStatus IsNot Nothing Then
                            ' PermisssionType is ByRef, so the caller sees txtReportStatus's text.
                            PermisssionType = txtReportStatus.Text
                        End If
                        ' When txtReportStatus has text, only the first non-blank share gets a status, and it
                        ' uses that text. Otherwise, every share gets "D".
                        If txtReportStatus IsNot Nothing AndAlso txtReportStatus.Text <> "" Then

                            Dim strFDT2 As DateTime = DateTime.Now
                            ' Two-digit day, abbreviated month name and a 12-hour clock with AM/PM
                            ' designator, all taken from the current culture.
                            Dim fdt2 As String = strFDT2.ToString("dd MMM, yyyy hh:mm:ss tt")
                            UpdateStatus(strPermissions, reportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), txtReportStatus.Text, CurrentWindowHandle, fdt2)

                            Exit For

                        Else
                            Dim strFDT2 As DateTime = DateTime.Now
                            Dim fdt2 As String = strFDT2.ToString("dd MMM, yyyy hh:mm:ss tt")
                            UpdateStatus(strPermissions, reportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), "D", CurrentWindowHandle, fdt2)

                        End If
                    End If
                Next
            End If
        End With
' Normal completion and the error handler both end here. The two Exit Sub paths taken on a No
' answer skip this block.
ExitSearchSharedFolderPermissions:
        arrSharedFolderNames = Nothing
        arrStatus = Nothing
        arrScanResult = Nothing

        strPermissionReports = Nothing
        Exit Sub
ErrSearchSharedFolderPermissions:
        ' Logs the error number and text under the Reports module, then resumes at the cleanup
        ' label so the error goes no further.
        mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folder")
        Resume ExitSearchSharedFolderPermissions
    End Sub
#End Region

End Class
