' Builds one of the shared-folder vulnerability reports (Report231 to Report240) from a
' caller-supplied list of folder or share paths. When ABForced is set, it first clears the report
' tables and this report's status rows. For each non-blank path it gathers folder attributes
' through the parsing and enumeration helpers, records the path's status, and expands a share into
' its folders. The results go into nine parallel arrays kept in step by one counter, and the
' folder list is also kept in dobj_SharedFoldersArray. If anything was collected, it writes the
' timestamp table, configures a BuiltinReports object for interactive or export mode, and calls
' the report method that matches strReportID.
Imports VB = Microsoft.VisualBasic

Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.MODSQL

Partial Public Class Reports

    Dim dobj_datahandler As DataHandler
    Dim dobj_ConnectionManager As NTFSSecurityManagementSuiteCommon.ConnectionManager

    ''' <summary>
    ''' Receives the folder array from the most recent call, even when that call collected nothing,
    ''' in which case it is Nothing. When filled, it carries one trailing empty slot, because the
    ''' arrays are sized with ReDim Preserve to the count rather than to count minus one.
    ''' </summary>
    Dim dobj_SharedFoldersArray As Object

    ''' <summary>
    ''' varSharedFolders is ByRef, and share entries are rewritten in place without their leading
    ''' backslashes, so the caller sees the change. A positive WndHandle enables the refresh prompt,
    ''' and any non-zero WndHandle selects interactive mode.
    ''' </summary>
    Sub VulnerabilitiesSharedFolderPermissions(ByRef strReportID As String, ByRef WndHandle As Integer, ByRef ABForced As Boolean, Optional ByRef varSharedFolders As Object = Nothing, Optional ByRef CollectionStatus As String = Nothing)

        Dim blnFolderStatus As Boolean
        Dim blnSharedFolderCreated As Boolean
        Dim blnSharedFolderLastAccess As Boolean
        Dim blnSharedFolderGroup As Boolean
        Dim blnSharedFolderClass As Boolean
        Dim blnSharedFolderOwner As Boolean
        Dim blnIsShare As Boolean
        Dim dlgResult As System.Windows.Forms.DialogResult
        Dim intSharedFolderLevel As Short

        ' Every runtime error, including a Short overflow of the counters or an index error on
        ' TablesArray, jumps to the logging label at the end.
        On Error GoTo VulnerabilitiesSharedFolderPermissions_Error

        Dim StartTime As String
        Dim intobjCnt As Short
        Dim ii As Short
        Dim CountOUs As Short
        Dim intTableCnt As Short

        Dim ShareFolders As List(Of String)
        Dim objReports As NTFSAuditorDataCom.BuiltinReports

        Dim strSharedFolderParentPath As String
        Dim strEnumeratorDB As String
        Dim varDeleteOUDNs As String
        Dim TablesArray() As String
        Dim strSharedFolderSDDL As String

        Dim lvarSharedFolderCreated() As Object
        Dim lvarSharedFolderLastAccess() As Object
        Dim lvarSharedFolderGroup() As Object
        Dim lvarSharedFolderOwner() As Object
        Dim lvarSharedFolderSDDL() As Object
        Dim lvarSharedFolderClass() As Object
        Dim lvarSFolders() As Object = Nothing
        Dim lvarSharedFolderParentPath() As Object
        Dim lvarSharedFolderLevel() As Object = Nothing

        Dim gobj As DataHandler

        lvarSharedFolderClass = Nothing
        StartTime = String.Empty
        strSharedFolderParentPath = String.Empty
        lvarSharedFolderParentPath = Nothing

        lvarSharedFolderOwner = Nothing
        lvarSharedFolderGroup = Nothing
        lvarSharedFolderCreated = Nothing
        lvarSharedFolderLastAccess = Nothing
        lvarSharedFolderSDDL = Nothing

        strSharedFolderSDDL = String.Empty

        ' gobj is only a local alias for objDataHandler; both names are used below for the same
        ' object.
        gobj = objDataHandler

        ' Resets the grid columns on the shared data handler before any collection starts.
        gobj.GGrid.ColumnCount = 0

        '//DB Name

        strEnumeratorDB = gobj.DbName("Enumerator")

        ' Clearing happens only on a forced run, and only if there is at least one non-blank
        ' entry. Without ABForced, earlier rows stay, and the status lookup further down may
        ' report an earlier cancellation.
        If ABForced Then

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' And does not short-circuit, so IsArray is evaluated too. IsArray(Nothing) is
                ' False, so a missing list skips the block.
                If Not IsNothing(varSharedFolders) And IsArray(varSharedFolders) Then

                    For intobjCnt = 0 To UBound(varSharedFolders)

                        ' The entry's own value is not used in the clearing. Every non-blank entry
                        ' repeats the same deletes over all tables, so three entries mean three
                        ' passes.
                        If Trim(varSharedFolders(intobjCnt)) <> "" Then

                            For intTableCnt = 0 To UBound(Tables)
                                ' Each report table is zapped with an empty filter, while
                                ' tblStatus is limited to rows whose ReportName equals this report
                                ' ID.
                                Zap(Tables(intTableCnt), gobj.DbName("."), "")
                                Zap("tblStatus", gobj.DbName("."), "ReportName = " & Quotes(strReportID))
                            Next
                        End If
                    Next
                End If
            Else
                If Not IsNothing(varSharedFolders) And IsArray(varSharedFolders) Then

                    For intobjCnt = 0 To UBound(varSharedFolders)

                        If Trim(varSharedFolders(intobjCnt)) <> "" Then

                            For intTableCnt = 0 To UBound(Tables)
                                ' This is the SQL Server path. The status table name is assembled
                                ' in brackets from the tables prefix, the handler's timestamp and
                                ' "tblStatus", and the database comes from GetSQLDBName instead of
                                ' DbName.
                                ZapSQLTable(Tables(intTableCnt), GetSQLDBName(), "")

                                ZapSQLTable("[" & GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus" & "]", GetSQLDBName(), "ReportName = " & Quotes(strReportID))

                            Next
                        End If
                    Next

                End If
            End If
        End If

        ' CountOUs counts the rows added to the parallel arrays. It is a Short, so more than 32767
        ' folders after share expansion raises an overflow and ends in the error handler.
        CountOUs = 0

        ii = 0
        If Not IsNothing(varSharedFolders) And IsArray(varSharedFolders) Then

            ' Runs once per call, before any path is processed, with the module's IncludeFiles and
            ' IncludeMember settings. IIf evaluates both arguments, so DbName(".") and
            ' SingleSQLDbName(".") are both called whichever backend is active.
            Enumerate_ParseFolder(CStr(IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, gobj.DbName("."), gobj.SingleSQLDbName("."))), strReportID, IncludeFiles, IncludeMember)

            For intobjCnt = 0 To UBound(varSharedFolders)

                ' Blank or whitespace-only entries are skipped entirely: they are not parsed,
                ' counted or passed to the report.
                If Trim(varSharedFolders(intobjCnt)) <> "" Then

                    ' The class, level, parent path and share flag variables it receives are read
                    ' afterwards as this entry's attributes and copied into the arrays below.
                    Call Shared_ParseDrivesInformation(varSharedFolders(intobjCnt), CStr(IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, gobj.DbName("."), gobj.SingleSQLDbName("."))), strReportID, blnSharedFolderClass, intSharedFolderLevel, strSharedFolderParentPath, blnIsShare)

                    ' Supplies the owner, group, created and last-access flags and the SDDL string
                    ' that are stored with each row for this entry.
                    Call EnumerateFileDirectoryInfoGet(CStr(IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, gobj.DbName("."), gobj.SingleSQLDbName("."))), strReportID, blnSharedFolderOwner, blnSharedFolderGroup, blnSharedFolderCreated, blnSharedFolderLastAccess, intSharedFolderLevel, strSharedFolderSDDL, varSharedFolders(intobjCnt))

                    ' Builds a pipe-joined status key, for example "\\srv\data|True|2|False|True".
                    ' blnFolderStatus is not assigned before this point, so its field is always
                    ' False here.
                    varDeleteOUDNs = varSharedFolders(intobjCnt) & "|" & blnSharedFolderClass & "|" & intSharedFolderLevel & "|" & blnFolderStatus & "|" & blnIsShare

                    ' StartTime starts empty and is compared with "C" just below, so only a value
                    ' placed in it by this call can trigger the refresh prompt.
                    Call GetBuiltinReportStatus(varDeleteOUDNs, strReportID, CStr(IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, gobj.DbName("."), gobj.SingleSQLDbName("."))), StartTime, objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp)

                    If blnIsShare Then

                        ' Strips every leading backslash, so "\\srv\data" becomes "srv\data"
                        ' before the share is enumerated. The stripped form is written back into
                        ' the caller's array.
                        varSharedFolders(intobjCnt) = varSharedFolders(intobjCnt).ToString().TrimStart("\"c)

                        'Share Enumerate

                        ShareFolders = EnumerateShares(varSharedFolders(intobjCnt), strSharedFolderParentPath, True)

                        ' Each enumerated folder becomes its own row and inherits the attributes
                        ' gathered for the parent share entry, so all rows from one share carry
                        ' identical class, level, owner and SDDL values.
                        For Each Item As String In ShareFolders

                            'Share
                            If StartTime = "C" And dlgResult = System.Windows.Forms.DialogResult.None And WndHandle > 0 Then
                                ' The prompt appears at most once per call, for the first
                                ' share or folder met with "C", and only with a positive
                                ' WndHandle. dlgResult is never reset, so an answer carries over
                                ' to later entries. Before any prompt it holds None, and entries
                                ' are added.
                                dlgResult = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            End If

                            ' The Yes branch and the fall-through branch add identical entries.
                            ' Only a No with a positive WndHandle differs: it leaves the Sub,
                            ' discarding the entries gathered so far and running no report. With
                            ' WndHandle zero or below, no prompt is shown and every entry is added.
                            If dlgResult = System.Windows.Forms.DialogResult.Yes And WndHandle > 0 Then
                                CountOUs = CountOUs + 1
                                ' ReDim Preserve to CountOUs leaves the upper bound equal to the
                                ' count. After the first add, CountOUs is 1 and the array spans
                                ' indices 0 to 1, with the item at 0 and index 1 still Nothing.
                                ' All nine arrays must grow together so that index i describes the
                                ' same folder in each one.
                                ReDim Preserve lvarSFolders(CountOUs)
                                lvarSFolders(CountOUs - 1) = Item

                                ReDim Preserve lvarSharedFolderClass(CountOUs)
                                lvarSharedFolderClass(CountOUs - 1) = blnSharedFolderClass

                                ReDim Preserve lvarSharedFolderLevel(CountOUs)
                                lvarSharedFolderLevel(CountOUs - 1) = intSharedFolderLevel

                                ReDim Preserve lvarSharedFolderParentPath(CountOUs)
                                lvarSharedFolderParentPath(CountOUs - 1) = strSharedFolderParentPath

                                ReDim Preserve lvarSharedFolderCreated(CountOUs)
                                lvarSharedFolderCreated(CountOUs - 1) = blnSharedFolderCreated

                                ReDim Preserve lvarSharedFolderLastAccess(CountOUs)
                                lvarSharedFolderLastAccess(CountOUs - 1) = blnSharedFolderLastAccess

                                ReDim Preserve lvarSharedFolderGroup(CountOUs)
                                lvarSharedFolderGroup(CountOUs - 1) = blnSharedFolderGroup

                                ReDim Preserve lvarSharedFolderOwner(CountOUs)
                                lvarSharedFolderOwner(CountOUs - 1) = blnSharedFolderOwner

                                ReDim Preserve lvarSharedFolderSDDL(CountOUs)
                                lvarSharedFolderSDDL(CountOUs - 1) = strSharedFolderSDDL

                            Else
                                ' Leaving here bypasses the logging label and the report entirely,
                                ' and rows already gathered in this call are discarded.
                                If dlgResult = System.Windows.Forms.DialogResult.No And WndHandle > 0 Then
                                    Exit Sub
                                End If

                                CountOUs = CountOUs + 1
                                ReDim Preserve lvarSFolders(CountOUs)
                                lvarSFolders(CountOUs - 1) = Item

                                ReDim Preserve lvarSharedFolderClass(CountOUs)
                                lvarSharedFolderClass(CountOUs - 1) = blnSharedFolderClass

                                ReDim Preserve lvarSharedFolderLevel(CountOUs)
                                lvarSharedFolderLevel(CountOUs - 1) = intSharedFolderLevel

                                ReDim Preserve lvarSharedFolderParentPath(CountOUs)
                                lvarSharedFolderParentPath(CountOUs - 1) = strSharedFolderParentPath

                                ReDim Preserve lvarSharedFolderCreated(CountOUs)
                                lvarSharedFolderCreated(CountOUs - 1) = blnSharedFolderCreated

                                ReDim Preserve lvarSharedFolderLastAccess(CountOUs)
                                lvarSharedFolderLastAccess(CountOUs - 1) = blnSharedFolderLastAccess

                                ReDim Preserve lvarSharedFolderGroup(CountOUs)
                                lvarSharedFolderGroup(CountOUs - 1) = blnSharedFolderGroup

                                ReDim Preserve lvarSharedFolderOwner(CountOUs)
                                lvarSharedFolderOwner(CountOUs - 1) = blnSharedFolderOwner

                                ReDim Preserve lvarSharedFolderSDDL(CountOUs)
                                lvarSharedFolderSDDL(CountOUs - 1) = strSharedFolderSDDL
                            End If

                        Next
                    Else

                        ' This is the same prompt as in the share loop and uses the same
                        ' dlgResult. An answer given for a share also applies to plain folder
                        ' entries later in the list, and the reverse is also true.
                        If StartTime = "C" And dlgResult = System.Windows.Forms.DialogResult.None And WndHandle > 0 Then
                            dlgResult = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        End If

                        If dlgResult = System.Windows.Forms.DialogResult.Yes And WndHandle > 0 Then

                            CountOUs = CountOUs + 1
                            ReDim Preserve lvarSFolders(CountOUs)
                            ' A non-share entry is stored exactly as given, with its leading
                            ' backslashes kept, unlike share entries.
                            lvarSFolders(CountOUs - 1) = varSharedFolders(intobjCnt)

                            ReDim Preserve lvarSharedFolderClass(CountOUs)
                            lvarSharedFolderClass(CountOUs - 1) = blnSharedFolderClass

                            ReDim Preserve lvarSharedFolderLevel(CountOUs)
                            lvarSharedFolderLevel(CountOUs - 1) = intSharedFolderLevel

                            ReDim Preserve lvarSharedFolderParentPath(CountOUs)
                            lvarSharedFolderParentPath(CountOUs - 1) = strSharedFolderParentPath

                            ReDim Preserve lvarSharedFolderCreated(CountOUs)
                            lvarSharedFolderCreated(CountOUs - 1) = blnSharedFolderCreated

                            ReDim Preserve lvarSharedFolderLastAccess(CountOUs)
                            lvarSharedFolderLastAccess(CountOUs - 1) = blnSharedFolderLastAccess

                            ReDim Preserve lvarSharedFolderGroup(CountOUs)
                            lvarSharedFolderGroup(CountOUs - 1) = blnSharedFolderGroup

                            ReDim Preserve lvarSharedFolderOwner(CountOUs)
                            lvarSharedFolderOwner(CountOUs - 1) = blnSharedFolderOwner

                            ReDim Preserve lvarSharedFolderSDDL(CountOUs)
                            lvarSharedFolderSDDL(CountOUs - 1) = strSharedFolderSDDL

                        Else
                            If dlgResult = System.Windows.Forms.DialogResult.No And WndHandle > 0 Then
                                Exit Sub
                            End If

                            CountOUs = CountOUs + 1
                            ReDim Preserve lvarSFolders(CountOUs)
                            lvarSFolders(CountOUs - 1) = varSharedFolders(intobjCnt)

                            ReDim Preserve lvarSharedFolderClass(CountOUs)
                            lvarSharedFolderClass(CountOUs - 1) = blnSharedFolderClass

                            ReDim Preserve lvarSharedFolderLevel(CountOUs)
                            lvarSharedFolderLevel(CountOUs - 1) = intSharedFolderLevel

                            ReDim Preserve lvarSharedFolderParentPath(CountOUs)
                            lvarSharedFolderParentPath(CountOUs - 1) = strSharedFolderParentPath

                            ReDim Preserve lvarSharedFolderCreated(CountOUs)
                            lvarSharedFolderCreated(CountOUs - 1) = blnSharedFolderCreated

                            ReDim Preserve lvarSharedFolderLastAccess(CountOUs)
                            lvarSharedFolderLastAccess(CountOUs - 1) = blnSharedFolderLastAccess

                            ReDim Preserve lvarSharedFolderGroup(CountOUs)
                            lvarSharedFolderGroup(CountOUs - 1) = blnSharedFolderGroup

                            ReDim Preserve lvarSharedFolderOwner(CountOUs)
                            lvarSharedFolderOwner(CountOUs - 1) = blnSharedFolderOwner

                            ReDim Preserve lvarSharedFolderSDDL(CountOUs)
                            lvarSharedFolderSDDL(CountOUs - 1) = strSharedFolderSDDL
                        End If

                    End If

                End If
            Next intobjCnt

        End If

        ' This is assigned before the count check, so the field holds Nothing after a call that
        ' added no rows.
        dobj_SharedFoldersArray = lvarSFolders

        ' With no rows collected, neither the timestamp table nor any report runs, and the Sub
        ' falls through to the logging label.
        If CountOUs > 0 Then

            ' Every report call below uses the first two table names, so Tables needs at least two
            ' entries. Otherwise the index error ends in the handler.
            TablesArray = Tables.Clone()

            ' The timestamp rows are written from lvarSFolders, including its trailing empty slot.
            Call InsertTimeStampTable(strReportID, lvarSFolders, CStr(IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, gobj.DbName("."), gobj.SingleSQLDbName("."))))

            objReports = New NTFSAuditorDataCom.BuiltinReports

            objReports.AppPath = GStr_AppPath

            objReports.ConnectionMGRObject = objConnectionMGR

            ' The error log file lives under the data handler's path, so the report object logs to
            ' the same folder as the rest of the handler's output.
            objReports.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"

            objReports.MainWindowHandle = PermissionsReportFolderNameWindowHandle

            objReports.TimeStampName = objDataHandler.Gstr_TableTimeStamp

            objReports.BRTaskName = objDataHandler.Gstr_TableTaskName

            objReports.ReportId = strReportID

            objReports.ExcludeInheritance = ExcludeInheritance

            objReports.IncludeMember = IncludeMember

            objReports.IncludeFile = IncludeFiles

            objReports.ValidatorInfo = ValidatorInfo

            ' The test here is non-zero, while the prompt tests for a positive value. A negative
            ' WndHandle therefore gives an interactive report with the form's text boxes and
            ' cancel control, but never shows the refresh prompt.
            If WndHandle <> 0 Then

                objReports.IsInteractive = "Y"
                objReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                objReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                objReports.PermissionReportCancel = PermissionReportCancel
            Else

                ' Export mode writes progress to the PowerExport text boxes instead of the
                ' interactive ones.
                objReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                objReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport

                objReports.IsInteractive = "N"

            End If

            ' The report is chosen by exact, case-sensitive string comparison of the ID. An ID
            ' outside Report231 to Report240 still writes the timestamp rows but runs no report.
            If strReportID = "Report231" Then

                ' Every branch passes the same arguments: the folder array, class and level
                ' arrays, two table names, the folder status flag (False here), and the parent
                ' path, owner, group, created and last-access arrays, each with its trailing empty
                ' slot.
                objReports.VulnerabilitiesSharesForExplicitPermissions(lvarSFolders, lvarSharedFolderClass, lvarSharedFolderLevel, TablesArray(0), TablesArray(1), blnFolderStatus, lvarSharedFolderParentPath, lvarSharedFolderOwner, lvarSharedFolderGroup, lvarSharedFolderCreated, lvarSharedFolderLastAccess)

            ElseIf strReportID = "Report232" Then

                objReports.VulnerabilitiesSharesForBrokenInheritance(lvarSFolders, lvarSharedFolderClass, lvarSharedFolderLevel, TablesArray(0), TablesArray(1), blnFolderStatus, lvarSharedFolderParentPath, lvarSharedFolderOwner, lvarSharedFolderGroup, lvarSharedFolderCreated, lvarSharedFolderLastAccess)
            ElseIf strReportID = "Report233" Then

                objReports.VulnerabilitiesSharesForOrphaned(lvarSFolders, lvarSharedFolderClass, lvarSharedFolderLevel, TablesArray(0), TablesArray(1), blnFolderStatus, lvarSharedFolderParentPath, lvarSharedFolderOwner, lvarSharedFolderGroup, lvarSharedFolderCreated, lvarSharedFolderLastAccess)

            ElseIf strReportID = "Report234" Then

                objReports.VulnerabilitiesSharesForDisableAccount(lvarSFolders, lvarSharedFolderClass, lvarSharedFolderLevel, TablesArray(0), TablesArray(1), blnFolderStatus, lvarSharedFolderParentPath, lvarSharedFolderOwner, lvarSharedFolderGroup, lvarSharedFolderCreated, lvarSharedFolderLastAccess)

            ElseIf strReportID = "Report235" Then

                objReports.VulnerabilitiesSharesForDestructiveAccess(lvarSFolders, lvarSharedFolderClass, lvarSharedFolderLevel, TablesArray(0), TablesArray(1), blnFolderStatus, lvarSharedFolderParentPath, lvarSharedFolderOwner, lvarSharedFolderGroup, lvarSharedFolderCreated, lvarSharedFolderLastAccess)
            ElseIf strReportID = "Report236" Then

                objReports.VulnerabilitiesSharesForDenyAccess(lvarSFolders, lvarSharedFolderClass, lvarSharedFolderLevel, TablesArray(0), TablesArray(1), blnFolderStatus, lvarSharedFolderParentPath, lvarSharedFolderOwner, lvarSharedFolderGroup, lvarSharedFolderCreated, lvarSharedFolderLastAccess)

            ElseIf strReportID = "Report237" Then

                objReports.VulnerabilitiesSharesForNestedGroupMembers(lvarSFolders, lvarSharedFolderClass, lvarSharedFolderLevel, TablesArray(0), TablesArray(1), blnFolderStatus, lvarSharedFolderParentPath, lvarSharedFolderOwner, lvarSharedFolderGroup, lvarSharedFolderCreated, lvarSharedFolderLastAccess)

            ElseIf strReportID = "Report238" Then

                objReports.VulnerabiltiesSharesForEffectiveAccess(lvarSFolders, lvarSharedFolderClass, lvarSharedFolderLevel, TablesArray(0), TablesArray(1), blnFolderStatus, lvarSharedFolderParentPath, lvarSharedFolderOwner, lvarSharedFolderGroup, lvarSharedFolderCreated, lvarSharedFolderLastAccess)

            ElseIf strReportID = "Report239" Then

                objReports.VulnerabilitiesSharesForEveryOne(lvarSFolders, lvarSharedFolderClass, lvarSharedFolderLevel, TablesArray(0), TablesArray(1), blnFolderStatus, lvarSharedFolderParentPath, lvarSharedFolderOwner, lvarSharedFolderGroup, lvarSharedFolderCreated, lvarSharedFolderLastAccess)

            ElseIf strReportID = "Report240" Then

                objReports.VulnerabilitiesSharesForDifferentPermissionsforFoldersFromParentFolder(lvarSFolders, lvarSharedFolderClass, lvarSharedFolderLevel, TablesArray(0), TablesArray(1), blnFolderStatus, lvarSharedFolderParentPath, lvarSharedFolderOwner, lvarSharedFolderGroup, lvarSharedFolderCreated, lvarSharedFolderLastAccess)

            End If

        End If

        ' This only drops the local reference; objDataHandler keeps its object.
        gobj = Nothing

' The label is also reached by falling through after a normal run, so WriteToLog is called on
' every path except the Exit Sub on No, and Err.Number is 0 when no error occurred.
VulnerabilitiesSharedFolderPermissions_Error:

        ' Logs the error number and description under this routine's name. After an error,
        ' execution does not return to the loop, so the rest of the report is skipped.
        Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Auditor-modglob", "VulnerabilitiesSharedFolderPermissions")

    End Sub

End Class
