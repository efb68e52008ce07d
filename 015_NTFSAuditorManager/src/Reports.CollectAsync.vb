' Collects share, folder and file permission data for a report into the Access or SQL Server
' store, then writes a status for each row it collected. CollectAsync picks one of three
' collectors from the report ID and the search flag. Each collector can first empty the result
' tables, then reads the saved options for every selected entry and expands member entries into
' their enumerated shares. It builds parallel arrays in which index i describes one row, stores
' the row names in dobj_SharedFoldersArray, and hands the arrays to a BuiltinReports instance or
' to a late-bound report object. objDataHandler, Tables and the shared report option fields must
' already be set before any call.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports

#Region "Recursive REport Enhancement"

    ''' <summary>
    ''' Matches the report ID against fixed strings. Nine folder IDs and five file IDs go to
    ''' GetShareFolderPermissions, and each group passes its own object type. Report255 and
    ''' Report256 go to the search collectors only when GBln_IsSearch is True. Any other ID, or a
    ''' search ID while GBln_IsSearch is False, returns at once and does nothing. An exception from
    ''' GetShareFolderPermissions comes back through the Await and is logged by the Catch below. The
    ''' two search collectors catch and log their own exceptions.
    ''' </summary>
    Public Async Function CollectAsync(ByVal GStr_ReportID As String, ByVal WndHandle As Integer, ByVal ClearData As Boolean, ByVal DBFileNameArray As Object, ByVal GBln_IncludeShares As Boolean, ByVal GBln_IsSearch As Boolean) As Task
        Try
            With objDataHandler
                ' Resets the grid column count before routing. Each collector resets it again on
                ' entry, so the grid starts empty whichever path runs.
                .GGrid.ColumnCount = 0
                If GStr_ReportID = "Report222" Or GStr_ReportID = "Report211" Or GStr_ReportID = "Report213" Or GStr_ReportID = "Report214" Or GStr_ReportID = "Report224" Or GStr_ReportID = "Report226" Or GStr_ReportID = "Report216" Or GStr_ReportID = "Report218" Or GStr_ReportID = "Report219" Then
                    ' The folder group and the file group use the same collector. Only the
                    ' ObjectType argument differs, and that decides which branch of the collection
                    ' step runs.
                    Await GetShareFolderPermissions(GStr_ReportID, WndHandle, ClearData, ObjectTypeEnum.ObjectTypeFolders, DBFileNameArray, GBln_IncludeShares)
                    Exit Function
                ElseIf GStr_ReportID = "Report223" Or GStr_ReportID = "Report212" Or GStr_ReportID = "Report215" Or GStr_ReportID = "Report210" Or GStr_ReportID = "Report225" Then
                    Await GetShareFolderPermissions(GStr_ReportID, WndHandle, ClearData, ObjectTypeEnum.ObjectTypeFiles, DBFileNameArray, GBln_IncludeShares)
                    Exit Function
                ElseIf GBln_IsSearch And GStr_ReportID = "Report255" Then
                    ' Both search collectors receive the shared ReportName field as their report
                    ' ID argument, not GStr_ReportID. Their option lookups, ID comparisons and
                    ' status keys therefore all use ReportName.
                    Await SearchSharedFolderPermissions(ReportName, WndHandle, ClearData, ObjectTypeEnum.ObjectTypeFolders, DBFileNameArray, GBln_IncludeShares)
                    Exit Function
                ElseIf GBln_IsSearch And GStr_ReportID = "Report256" Then
                    ' DBFileNameArray is not passed on this path. The audit collector reads its
                    ' entries from the shared AuditReportInfoSelection instead.
                    Await SearchSharedFolderAuditPermissions(ReportName, WndHandle, ClearData, GBln_IncludeShares)
                    Exit Function
                End If
            End With
        Catch ex As Exception
            ' The exception is logged under fixed source and method labels and is not rethrown, so
            ' the Task returned to the caller completes normally even when collection failed.
            WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Auditor-modglob", "CollectAsync")
        End Try
    End Function

    ''' <summary>
    ''' Clears stored results if asked, turns every non-empty selection entry into one or more rows,
    ''' runs the collector chosen by ObjectType and report ID, and then marks each row's status.
    ''' DBFileNameArray must be Nothing or an array indexed from 0 to UBound. When no row is built,
    ''' nothing is collected and dobj_SharedFoldersArray becomes Nothing. Any exception inside this
    ''' method reaches CollectAsync's handler.
    ''' </summary>
    Private Async Function GetShareFolderPermissions(ByVal GStr_ReportID As String, ByVal WndHandle As Integer, ByVal ClearData As Boolean, ByVal ObjectType As ObjectTypeEnum, ByVal DBFileNameArray As Object, ByVal GBln_IncludeShares As Boolean) As Task
        ' The loop indexes and the row counter are Short. A selection or a row count above 32767
        ' raises an overflow exception, which ends the run in CollectAsync's Catch.
        Dim GI As Short
        Dim GI_Counter As Short
        Dim GI_CounterTotal As Short
        Dim GI_RowFilter As Short
        Dim lng_ShareCounter As Integer
        Dim GBln_ControlFlag As Boolean
        Dim GI_AclId As Short
        Dim GBln_IncludeMember As Boolean
        Dim GBln_UserNameFilter As Boolean
        Dim GBln_SharePermission As Boolean
        Dim GBln_ExcludeInheritance As Boolean
        Dim GBln_ExcludeAdministrative As Boolean
        Dim GI_DRV As DialogResult
        Dim GObj_AuditorRpt As Object
        Dim objBuiltinReports As NTFSAuditorDataCom.BuiltinReports
        Dim GArr_Tables() As String
        Dim GObj_DB As Object
        Dim GStr_NetShareNames As List(Of String)
        Dim GStr_ReportSection As String
        Dim GStr_ProgressText As String
        ' The row arrays start as Nothing and grow together with ReDim Preserve. Index i of every
        ' array describes the same row, so they must always be extended and written as a set.
        ' Otherwise the collectors would pair one row's name with another row's flags.
        Dim ReportDetails() As Object = Nothing
        Dim GArr_ControlFlag() As Object = Nothing
        Dim AclId() As Object = Nothing
        Dim GREC_rsUserNameFilter As Object = Nothing
        Dim GArr_StrPermissionLevels() As String = Nothing
        Dim GStr_UserGroupNames() As String = Nothing
        Dim GStr_ReportStatus As String = String.Empty
        Dim GStr_DomainName As String = String.Empty
        Dim GArr_DomainName() As Object = Nothing
        Dim GArr_IncludeMember() As Object = Nothing
        Dim GObj_DbCon As Object = Nothing
        Dim GREC_rsShareProp As Object = Nothing
        Dim GREC_rsShareSecurity As Object = Nothing
        Dim GStr_AclProtocol As String = String.Empty
        Dim GArr_UserNameFilter() As Object = Nothing
        Dim GArr_SharePermission() As Object = Nothing
        Dim GArr_Exclude_Inherited_Aces() As Object = Nothing
        Dim GArr_Exclude_Administrative_Aces() As Object = Nothing
        Dim GArr_AclProtocol() As Object = Nothing
        Dim GObj_DataModel As Object = Nothing

        With objDataHandler
            .GGrid.ColumnCount = 0 'Clears Enumerator Grid array.
            GObj_DB = .DbName("Enumerator")
            ' The clearing runs once for each non-empty entry, and inside that once for each name
            ' in Tables. Every pass empties one table and deletes this report's status rows. For
            ' example, two entries and three tables empty each table twice and delete the status
            ' rows six times. The end state is the same as a single pass.
            If ClearData Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ' MS Access Database Clear table-----
                    ' And evaluates both tests even when the argument is Nothing, and both accept
                    ' Nothing. When DBFileNameArray is not an array, nothing is cleared even
                    ' though ClearData is True.
                    If Not IsNothing(DBFileNameArray) And IsArray(DBFileNameArray) Then
                        For GI = 0 To UBound(DBFileNameArray)
                            ' Trim turns a Nothing element into an empty string. Nothing entries
                            ' and blank entries are therefore skipped here, in the row loop, and
                            ' in the status pass.
                            If Trim(DBFileNameArray(GI)) <> "" Then
                                For GI_CounterTotal = 0 To UBound(Tables)
                                    Zap(Tables(GI_CounterTotal), .DbName("."), "")
                                    ' The filter limits this delete to status rows whose
                                    ' ReportName is this report ID, so other reports keep their
                                    ' status rows.
                                    Zap("tblStatus", .DbName("."), "ReportName = " & Quotes(GStr_ReportID))
                                Next
                            End If
                        Next
                    End If
                Else 'SQL Server database
                    If Not IsNothing(DBFileNameArray) And IsArray(DBFileNameArray) Then
                        For GI = 0 To UBound(DBFileNameArray)
                            If Trim(DBFileNameArray(GI)) <> "" Then
                                For GI_CounterTotal = 0 To UBound(Tables)
                                    ' On SQL Server the names in Tables are used as they stand.
                                    ' The status table name is built in brackets from the
                                    ' configured table prefix, the current table time stamp and
                                    ' tblStatus.
                                    ZapSQLTable(Tables(GI_CounterTotal), ADConnectionManager.GetSQLDBName(), "")
                                    ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblStatus]", ADConnectionManager.GetSQLDBName(), "ReportName = " & Quotes(GStr_ReportID))
                                Next
                            End If
                        Next
                    End If
                End If
            End If
            GI_RowFilter = 0 ' Initialisation of Share counters.
            lng_ShareCounter = 0

            ' Everything after this point needs DBFileNameArray to be an array. Otherwise
            ' GI_RowFilter stays 0, ReportDetails stays Nothing, and no collection or status
            ' update happens.
            If Not IsNothing(DBFileNameArray) And IsArray(DBFileNameArray) Then

                ' The report options are read once per call, before any entry is processed. IIf
                ' evaluates both of its value arguments, so .DbName(".") and .SingleSQLDbName(".")
                ' are both called here and at every later IIf, whichever backend is active.
                GetReportSelectionOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportID, GBln_IncludeShares, False, IncludeMembership, IncludeSID, IncludeMember, True, False)

                For GI = 0 To UBound(DBFileNameArray)
                    If Trim(DBFileNameArray(GI)) <> "" Then
                        ' This call supplies the control flag, ACL id, domain and include-member
                        ' values used below, which are assigned nowhere else in this method. A
                        ' value this call leaves untouched keeps whatever it held for the previous
                        ' entry.
                        Shared_ParseDrivesInformation(DBFileNameArray(GI), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportID, GBln_ControlFlag, GI_AclId, GStr_DomainName, GBln_IncludeMember)

                        ' Likewise supplies the user-name filter, share-permission, two exclusion
                        ' and ACL protocol values that are copied into every row built for this
                        ' entry.
                        EnumerateFileDirectoryInfoGet(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportID, GBln_UserNameFilter, GBln_SharePermission, GBln_ExcludeInheritance, GBln_ExcludeAdministrative, GI_AclId, GStr_AclProtocol, DBFileNameArray(GI))

                        ' Builds the status key from the raw entry, before the member path trims
                        ' its backslashes. Fields are joined with a bar, and Booleans print as
                        ' True or False. For example, \\SRV\Data with control flag True, ACL id 3,
                        ' shares False and members False gives \\SRV\Data|True|3|False|False.
                        GStr_ReportSection = DBFileNameArray(GI) & "|" & GBln_ControlFlag & "|" & GI_AclId & "|" & GBln_IncludeShares & "|" & GBln_IncludeMember
                        ' The status is read from the table named by the task name followed by the
                        ' time stamp. GStr_ReportStatus is never reset between entries, so only
                        ' what this call leaves in it decides whether the C prompt below appears.
                        GetBuiltinReportStatus(GStr_ReportSection, GStr_ReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportStatus, objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp)

                        If GBln_IncludeMember Then
                            ' Writes the trimmed name back into the caller's own array element, so
                            ' the caller and the No branch below see it too. For example, \\SRV
                            ' becomes SRV.
                            DBFileNameArray(GI) = DBFileNameArray(GI).ToString.TrimStart("\"c)
                            ' Every name returned by the enumeration becomes its own row, and each
                            ' such row carries this entry's options. If the list is empty, the
                            ' entry adds no row.
                            GStr_NetShareNames = EnumerateShares(DBFileNameArray(GI), GStr_DomainName, True)
                            For Each GStr_ShareName As String In GStr_NetShareNames
                                ' GI_DRV is only assigned when the stored status is "C" and
                                ' WndHandle > 0, and it keeps its value for later shares and
                                ' later entries. Before any prompt it holds DialogResult.None,
                                ' which falls to the Else branch. After a Yes, later shares are
                                ' taken without asking unless their own status is also "C". A
                                ' status of "C" asks again for every share in the list.
                                If GStr_ReportStatus = "C" And WndHandle > 0 Then
                                    GI_DRV = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                End If
                                ' The Yes branch and the Else branch append the same row, so only
                                ' No changes the outcome. Both tests also require WndHandle > 0.
                                ' With a zero or negative handle no prompt is shown and the
                                ' share is always collected.
                                If GI_DRV = DialogResult.Yes And WndHandle > 0 Then 'The report already exists. Do you want to refresh the data ?
                                    ' Appending a row: GI_RowFilter counts the rows, and each
                                    ' array is resized to upper bound GI_RowFilter before index
                                    ' GI_RowFilter - 1 is written. The first row sets GI_RowFilter
                                    ' to 1, grows the arrays to indices 0 and 1, and fills index
                                    ' 0. After n rows, every array has n + 1 slots and the last
                                    ' one is empty.
                                    GI_RowFilter = GI_RowFilter + 1
                                    ReDim Preserve ReportDetails(GI_RowFilter)
                                    ReportDetails(GI_RowFilter - 1) = GStr_ShareName
                                    ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                    GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                    ReDim Preserve AclId(GI_RowFilter)
                                    AclId(GI_RowFilter - 1) = GI_AclId
                                    ReDim Preserve GArr_DomainName(GI_RowFilter)
                                    GArr_DomainName(GI_RowFilter - 1) = GStr_DomainName
                                    ReDim Preserve GArr_IncludeMember(GI_RowFilter)
                                    GArr_IncludeMember(GI_RowFilter - 1) = GBln_IncludeMember
                                    ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                    GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                    ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                    GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                    ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                    GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                    ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                    GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                    ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                    GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                                ElseIf GI_DRV = DialogResult.No And WndHandle > 0 Then
                                    ' Leaving here discards the rows already built for earlier
                                    ' entries. dobj_SharedFoldersArray is not updated, and nothing is
                                    ' collected or exported in this run.
                                    Exit Function ' Do not reload data from the storage.
                                Else
                                    ' Same append as the Yes branch. The row name is the
                                    ' enumerated share, not the selection entry.
                                    GI_RowFilter = GI_RowFilter + 1
                                    ReDim Preserve ReportDetails(GI_RowFilter)
                                    ReportDetails(GI_RowFilter - 1) = GStr_ShareName
                                    ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                    GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                    ReDim Preserve AclId(GI_RowFilter)
                                    AclId(GI_RowFilter - 1) = GI_AclId
                                    ReDim Preserve GArr_DomainName(GI_RowFilter)
                                    GArr_DomainName(GI_RowFilter - 1) = GStr_DomainName
                                    ReDim Preserve GArr_IncludeMember(GI_RowFilter)
                                    GArr_IncludeMember(GI_RowFilter - 1) = GBln_IncludeMember
                                    ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                    GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                    ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                    GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                    ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                    GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                    ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                    GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                    ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                    GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                                End If
                            Next
                        Else
                            ' Entries without member expansion use the same prompt rules, but add
                            ' exactly one row named by the selection entry.
                            If GStr_ReportStatus = "C" And WndHandle > 0 Then
                                GI_DRV = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            End If
                            If GI_DRV = DialogResult.Yes And WndHandle > 0 Then 'The report already exists. Do you want to refresh the data ?
                                GI_RowFilter = GI_RowFilter + 1
                                ReDim Preserve ReportDetails(GI_RowFilter)
                                ' The name is kept exactly as the caller gave it, leading
                                ' backslashes included, because only the member path trims.
                                ReportDetails(GI_RowFilter - 1) = DBFileNameArray(GI)
                                ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                ReDim Preserve AclId(GI_RowFilter)
                                AclId(GI_RowFilter - 1) = GI_AclId
                                ReDim Preserve GArr_DomainName(GI_RowFilter)
                                GArr_DomainName(GI_RowFilter - 1) = GStr_DomainName
                                ReDim Preserve GArr_IncludeMember(GI_RowFilter)
                                GArr_IncludeMember(GI_RowFilter - 1) = GBln_IncludeMember
                                ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                            ElseIf GI_DRV = DialogResult.No And WndHandle > 0 Then
                                ' This path stores the caller's raw selection array in
                                ' dobj_SharedFoldersArray before leaving. The member path above leaves
                                ' it unchanged.
                                dobj_SharedFoldersArray = DBFileNameArray
                                Exit Function ' Do not reload data from the storage.
                            Else
                                ' Default append for a single entry, taken when no prompt was
                                ' shown and no earlier answer was Yes or No.
                                GI_RowFilter = GI_RowFilter + 1
                                ReDim Preserve ReportDetails(GI_RowFilter)
                                ReportDetails(GI_RowFilter - 1) = DBFileNameArray(GI)
                                ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                ReDim Preserve AclId(GI_RowFilter)
                                AclId(GI_RowFilter - 1) = GI_AclId
                                ReDim Preserve GArr_DomainName(GI_RowFilter)
                                GArr_DomainName(GI_RowFilter - 1) = GStr_DomainName
                                ReDim Preserve GArr_IncludeMember(GI_RowFilter)
                                GArr_IncludeMember(GI_RowFilter - 1) = GBln_IncludeMember
                                ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                            End If
                        End If
                    End If
                Next
            End If

            ' Receives the row-name array itself, including its empty last slot, or Nothing when
            ' no row was built. Neither No branch above reaches this line.
            dobj_SharedFoldersArray = ReportDetails ' Storing the selected options in the stored memory.

            ' Runs only when at least one row was built. That also guarantees the arrays are
            ' allocated for the UBound calls in the status pass.
            If GI_RowFilter > 0 Then
                ' The report object is created late-bound from its ProgID. Every property and
                ' method on it is resolved at run time, so a missing member raises an exception at
                ' the call rather than failing to compile.
                GObj_AuditorRpt = CreateObject("NTFSSecAuditorRPT.Resources")
                GObj_AuditorRpt.WndHandle = WndHandle
                GObj_AuditorRpt.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                GObj_AuditorRpt.DBFileName = .DbName(".")
                GObj_AuditorRpt.ReportID = GStr_ReportID
                ' The status, folder-name and cancel handles are the class's shared
                ' permission-report handles, not the WndHandle argument.
                GObj_AuditorRpt.ReportStatusWndHandle = PermissionsReportStatusWindowHandle
                GObj_AuditorRpt.FolderNameWndHandle = PermissionsReportFolderNameWindowHandle
                GObj_AuditorRpt.ReportCancelStatus = PermissionsReportCancelWindowHandle

                ' Clone gives a new array holding the same table names. Index 0 feeds the
                ' rsShareProp query and most collectors, and index 1 feeds the rsShareSecurity
                ' query and every collector except Report218. Tables must therefore hold at least
                ' two names.
                GArr_Tables = Tables.Clone

                ' The Finally below closes the SQL recordsets and the connection when a collector
                ' throws or a recordset open fails. The exception still reaches CollectAsync, and
                ' the status pass after End Try is skipped.
                Try

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                    GObj_AuditorRpt.IsMDB = False

                    If GStr_ReportID <> "Report218" Then

                        ' The condition 1=2 is never true, so the query returns no rows but opens
                        ' a recordset carrying the table's columns. If either open fails, the
                        ' method leaves through Finally with no collection and no status update.
                        If Not GetSQLRecordSet(GObj_DbCon, GREC_rsShareProp, ADConnectionManager.GetSQLDBName(), "Select * from " & GArr_Tables(0) & " Where 1=2") Then Exit Function
                        If Not GetSQLRecordSet(GObj_DbCon, GREC_rsShareSecurity, ADConnectionManager.GetSQLDBName(), "Select * from " & GArr_Tables(1) & " Where 1=2") Then Exit Function

                        GObj_AuditorRpt.rsShareProp = GREC_rsShareProp
                        GObj_AuditorRpt.rsShareSecurity = GREC_rsShareSecurity
                    Else

                        ' Report218 opens only the property table. rsShareSecurity stays Nothing
                        ' but is still assigned, and its collector receives only GArr_Tables(0).
                        If Not GetSQLRecordSet(GObj_DbCon, GREC_rsShareProp, ADConnectionManager.GetSQLDBName(), "Select * from " & GArr_Tables(0) & " Where 1=2") Then Exit Function
                        GObj_AuditorRpt.rsShareProp = GREC_rsShareProp
                        GObj_AuditorRpt.rsShareSecurity = GREC_rsShareSecurity
                    End If

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' With Access no recordsets are opened here, and the Finally closes only for
                    ' SQL Server, so nothing is closed for this backend.
                    GObj_AuditorRpt.IsMDB = True
                End If

                ' Called before any collector starts, with the full row-name array including its
                ' trailing empty slot.
                InsertTimeStampTable(GStr_ReportID, ReportDetails, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")))

                If ObjectType = ObjectTypeEnum.ObjectTypeFolders Then

                    ' Every folder ID that CollectAsync sends here is in this exclusion list, so a
                    ' call from CollectAsync always takes the ElseIf branch. The late-bound
                    ' GetFolderPermissions serves only other folder IDs.
                    If GStr_ReportID <> "Report214" And GStr_ReportID <> "Report224" And GStr_ReportID <> "Report211" And GStr_ReportID <> "Report222" And GStr_ReportID <> "Report213" _
                                   And GStr_ReportID <> "Report226" And GStr_ReportID <> "Report216" And GStr_ReportID <> "Report217" And GStr_ReportID <> "Report218" And GStr_ReportID <> "Report219" Then
                        GObj_AuditorRpt.GetFolderPermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares)

                    ElseIf GStr_ReportID = "Report214" Or GStr_ReportID = "Report224" Or GStr_ReportID = "Report211" Or GStr_ReportID = "Report222" Or GStr_ReportID = "Report213" _
                                   Or GStr_ReportID = "Report226" Or GStr_ReportID = "Report216" Or GStr_ReportID = "Report217" Or GStr_ReportID = "Report218" Or GStr_ReportID = "Report219" Then
                        ' A new BuiltinReports instance is given the shared option fields, table
                        ' time stamp and task name as they stand when these lines run. Changing
                        ' those fields later does not affect this instance.
                        objBuiltinReports = New NTFSAuditorDataCom.BuiltinReports
                        objBuiltinReports.AppPath = GStr_AppPath
                        objBuiltinReports.ConnectionMGRObject = objConnectionMGR
                        objBuiltinReports.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                        objBuiltinReports.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        objBuiltinReports.TimeStampName = objDataHandler.Gstr_TableTimeStamp
                        objBuiltinReports.BRTaskName = objDataHandler.Gstr_TableTaskName
                        objBuiltinReports.IncludeErrorDetails = IncludeErrorDetails
                        objBuiltinReports.IncludeMembership = IncludeMembership
                        objBuiltinReports.IncludeSID = IncludeSID
                        objBuiltinReports.ReportId = GStr_ReportID
                        objBuiltinReports.ExcludeInheritance = ExcludeInheritance
                        objBuiltinReports.IncludeMember = IncludeMember
                        objBuiltinReports.UnknownAccounts = UnknownAccounts
                        objBuiltinReports.DisabledAccounts = DisabledAccounts
                        objBuiltinReports.ExpiredAccounts = ExpiredAccounts
                        objBuiltinReports.ValidatorInfo = ValidatorInfo

                        ' A non-zero WndHandle selects interactive mode, with the on-screen folder
                        ' text boxes and the cancel control. Zero selects the PowerExport text
                        ' boxes. The prompts above test WndHandle > 0 instead, so a negative
                        ' handle runs interactively here yet never prompts.
                        If WndHandle <> 0 Then
                            objBuiltinReports.IsInteractive = "Y"
                            objBuiltinReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            objBuiltinReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            objBuiltinReports.PermissionReportCancel = PermissionReportCancel
                        Else
                            objBuiltinReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            objBuiltinReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            objBuiltinReports.IsInteractive = "N"
                        End If

                        ' Report214 and Report224 go to the share-folder collector, which is not
                        ' given the include-member list.
                        If GStr_ReportID = "Report214" Or GStr_ReportID = "Report224" Then
                            Await objBuiltinReports.GetShareFolderPermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                        ElseIf GStr_ReportID = "Report211" Or GStr_ReportID = "Report222" Or GStr_ReportID = "Report219" Then
                            ' This is the only collector call that receives GArr_IncludeMember.
                            Await objBuiltinReports.GetSharesPermissionsForFolders(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, GArr_IncludeMember, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                        ElseIf GStr_ReportID = "Report213" Then
                            Await objBuiltinReports.GetSharesPermissionsForFoldersForNestedGroupMembers(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                        ElseIf GStr_ReportID = "Report226" Then
                            ' The DAC reports set IsDACReport before the call and pass the same
                            ' four per-folder level lists as 211, 222 and 219. They are not
                            ' awaited. CollectAsync does not send Report217 to this method.
                            objBuiltinReports.IsDACReport = True
                            objBuiltinReports.GetShareDACPermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                        ElseIf GStr_ReportID = "Report216" Then
                            objBuiltinReports.IsDACReport = True
                            objBuiltinReports.GetShareDACpermissionsforfolder(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                        ElseIf GStr_ReportID = "Report217" Then
                            objBuiltinReports.IsDACReport = True
                            ' Report217 receives only the names, control flags, ACL ids, both
                            ' table names, the share flag and the domains. None of the filter or
                            ' exclusion lists is passed.
                            objBuiltinReports.GetCAPandRulespermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName)
                        ElseIf GStr_ReportID = "Report218" Then
                            objBuiltinReports.IsDACReport = True
                            objBuiltinReports.GetShareDACPolicyAffected(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GBln_IncludeShares, GArr_DomainName, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                        End If
                    End If

                ElseIf ObjectType = ObjectTypeEnum.ObjectTypeFiles Then ' Else case comes for File department.

                    ' All five file IDs that CollectAsync routes here are in this list, so a call
                    ' from CollectAsync always builds a BuiltinReports instance. The late-bound
                    ' GetFilePermissions is used for other file IDs.
                    If GStr_ReportID <> "Report215" And GStr_ReportID <> "Report225" And GStr_ReportID <> "Report212" And GStr_ReportID <> "Report223" And GStr_ReportID <> "Report210" Then
                        GObj_AuditorRpt.GetFilePermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares)
                    Else
                        objBuiltinReports = New NTFSAuditorDataCom.BuiltinReports
                        objBuiltinReports.AppPath = GStr_AppPath
                        objBuiltinReports.ReportId = GStr_ReportID
                        objBuiltinReports.ConnectionMGRObject = objConnectionMGR
                        objBuiltinReports.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                        objBuiltinReports.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        objBuiltinReports.IncludeErrorDetails = IncludeErrorDetails
                        objBuiltinReports.ExcludeInheritance = ExcludeInheritance
                        ' The file instance sets IncludefilesOwner. It does not set the unknown,
                        ' disabled and expired account options that the folder instance receives.
                        objBuiltinReports.IncludefilesOwner = IncludefilesOwner
                        objBuiltinReports.TimeStampName = objDataHandler.Gstr_TableTimeStamp
                        objBuiltinReports.BRTaskName = objDataHandler.Gstr_TableTaskName
                        objBuiltinReports.IncludeMembership = IncludeMembership
                        objBuiltinReports.IncludeSID = IncludeSID
                        objBuiltinReports.IncludeMember = IncludeMember
                        objBuiltinReports.ValidatorInfo = ValidatorInfo

                        If WndHandle <> 0 Then
                            objBuiltinReports.IsInteractive = "Y"
                            objBuiltinReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            objBuiltinReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            objBuiltinReports.PermissionReportCancel = PermissionReportCancel
                        Else
                            objBuiltinReports.IsInteractive = "N"
                            objBuiltinReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            objBuiltinReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                        End If

                        ' Report215 and Report225 use the asynchronous file-permission method.
                        ' Report212, Report223 and Report210 use GetSharePermisisonsForFiles with
                        ' the same arguments.
                        If GStr_ReportID = "Report215" Or GStr_ReportID = "Report225" Then
                            Await objBuiltinReports.GetShareFilePermissionsAsync(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                        ElseIf GStr_ReportID = "Report212" Or GStr_ReportID = "Report223" Or GStr_ReportID = "Report210" Then
                            Await objBuiltinReports.GetSharePermisisonsForFiles(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                        End If
                    End If

                End If

                Finally
                ' Only the SQL backend opened recordsets. They are closed here except for
                ' Report214, Report224, Report215 and Report225, whose recordsets and connection
                ' are left as they are.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If Not (GStr_ReportID = "Report214" Or GStr_ReportID = "Report224" Or GStr_ReportID = "Report215" Or GStr_ReportID = "Report225") Then
                        CloseRecordsetEx(GREC_rsShareProp)
                        CloseRecordsetEx(GREC_rsShareSecurity)
                        CloseDBConnectionEx(GObj_DbCon)
                    End If
                End If
                End Try

                ' The status pass walks every slot, including the empty last one. Trim turns that
                ' slot into an empty string, so it is skipped.
                For GI_Counter = 0 To UBound(ReportDetails)
                    If Trim(ReportDetails(GI_Counter)) <> "" Then
                        ' The last field is the row's own include-member value, matching the
                        ' status key built for its selection entry.
                        GStr_ReportSection = ReportDetails(GI_Counter) & "|" & GArr_ControlFlag(GI_Counter) & "|" & AclId(GI_Counter) & "|" & GBln_IncludeShares & "|" & GArr_IncludeMember(GI_Counter)

                        ' Reads the status text box only when the box exists. The test below needs
                        ' the same guard before it reads .Text.
                        If Not txtReportStatus Is Nothing Then
                            GStr_ProgressText = txtReportStatus.Text
                        End If

                        ' If the status text box holds text, that text becomes the status of the
                        ' first non-empty row only, and the loop stops. Otherwise every row is
                        ' marked D, so three rows with an empty box give three D updates.
                        If (Not txtReportStatus Is Nothing) AndAlso txtReportStatus.Text <> "" Then 'True condition comes for the Agent Direct call.
                            Dim GDt_CallTime As DateTime = DateTime.Now
                            ' Formats the current local time as a two-digit day, abbreviated month
                            ' name, comma, four-digit year and 12-hour clock with an AM or PM
                            ' marker, using the current culture's names.
                            Dim GStr_CallDateTime As String = GDt_CallTime.ToString("dd MMM, yyyy hh:mm:ss tt")
                            ' Passes the class's CurrentWindowHandle, not the WndHandle argument,
                            ' together with the status text.
                            UpdateStatus(GStr_ReportSection, GStr_ReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), txtReportStatus.Text, CurrentWindowHandle, GStr_CallDateTime)
                            Exit For
                        Else
                            Dim GDt_CallTime As DateTime = DateTime.Now
                            Dim GStr_CallDateTime As String = GDt_CallTime.ToString("dd MMM, yyyy hh:mm:ss tt")
                            UpdateStatus(GStr_ReportSection, GStr_ReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), "D", CurrentWindowHandle, GStr_CallDateTime) 'If the call is from report studio.
                        End If
                    End If
                Next
            End If
        End With

        ' These resets run only when the method reaches its end. Every Exit Function above skips
        ' them.
        ReportDetails = Nothing
        AclId = Nothing
        GArr_ControlFlag = Nothing
        GArr_Tables = Nothing
    End Function

    ''' <summary>
    ''' Search version of the share collector. It clears, reads options and builds rows like
    ''' GetShareFolderPermissions, but reads status from the Power Search table and keeps no
    ''' include-member list. Its prompts ignore WndHandle, and collection is steered by the shared
    ''' IsSearchReport, IsAuditReport and IncludeFiles fields. Exceptions inside the Try are logged
    ''' by object type and not rethrown, and the Finally clears the row arrays on every exit.
    ''' </summary>
    Private Async Function SearchSharedFolderPermissions(ByVal GStr_ReportID As String, ByVal WndHandle As Integer, ByVal ClearData As Boolean, ByVal ObjectType As ObjectTypeEnum, ByVal DBFileNameArray As Object, ByVal GBln_IncludeShares As Boolean) As Task
        Dim GI As Short
        Dim GI_Counter As Short
        Dim GI_CounterTotal As Short
        Dim GI_RowFilter As Short
        Dim lng_ShareCounter As Integer
        Dim GBln_ControlFlag As Boolean
        Dim GI_AclId As Short
        Dim GBln_IncludeMember As Boolean
        Dim GBln_UserNameFilter As Boolean
        Dim GBln_SharePermission As Boolean
        Dim GBln_ExcludeInheritance As Boolean
        Dim GBln_ExcludeAdministrative As Boolean
        ' Starts as DialogResult.None and changes only when a prompt is answered. It keeps the
        ' last answer for every later share and entry in this call.
        Dim GI_DRV As DialogResult
        Dim GObj_AuditorRpt As Object
        Dim GArr_Tables() As String
        Dim GObj_DB As Object
        Dim GStr_NetShareNames As List(Of String)
        Dim GStr_ReportSection As String
        Dim GStr_ProgressText As String
        Dim ReportDetails() As Object = Nothing
        Dim GArr_ControlFlag() As Object = Nothing
        Dim AclId() As Object = Nothing
        Dim GBln_ReportOption As Boolean = False
        ' Created up front and reused by both folder search branches. The file branch replaces it
        ' with a new instance.
        Dim objBuiltinReports As New NTFSAuditorDataCom.BuiltinReports
        Dim GStr_ReportStatus As String = String.Empty
        Dim GStr_DomainName As String = String.Empty
        Dim GArr_DomainName() As Object = Nothing
        Dim GObj_DbCon As Object = Nothing
        Dim GREC_rsShareProp As Object = Nothing
        Dim GREC_rsShareSecurity As Object = Nothing
        Dim GStr_AclProtocol As String = String.Empty
        Dim GArr_UserNameFilter() As Object = Nothing
        Dim GArr_SharePermission() As Object = Nothing
        Dim GArr_Exclude_Inherited_Aces() As Object = Nothing
        Dim GArr_Exclude_Administrative_Aces() As Object = Nothing
        Dim GArr_AclProtocol() As Object = Nothing
        Dim GObj_DataModel As Object = Nothing

        Try
            With objDataHandler
                ' Resets the grid again, so this collector starts from an empty grid even when
                ' called directly.
                .GGrid.ColumnCount = 0 'Clears Enumerator Grid array.
                GObj_DB = .DbName("Enumerator")
                If ClearData Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ' MS Access Database Clear table-----
                        If Not IsNothing(DBFileNameArray) And IsArray(DBFileNameArray) Then
                            For GI = 0 To UBound(DBFileNameArray)
                                If Trim(DBFileNameArray(GI)) <> "" Then
                                    ' As in the other collectors, each table is emptied once per
                                    ' non-empty entry. The clear is therefore repeated for every
                                    ' entry but leaves the same result.
                                    For GI_CounterTotal = 0 To UBound(Tables)
                                        Zap(Tables(GI_CounterTotal), .DbName("."), "")
                                        Zap("tblStatus", .DbName("."), "ReportName = " & Quotes(GStr_ReportID))
                                    Next
                                End If
                            Next
                        End If
                    Else 'SQL Server database
                        If Not IsNothing(DBFileNameArray) And IsArray(DBFileNameArray) Then
                            For GI = 0 To UBound(DBFileNameArray)
                                If Trim(DBFileNameArray(GI)) <> "" Then
                                    For GI_CounterTotal = 0 To UBound(Tables)
                                        ZapSQLTable(Tables(GI_CounterTotal), ADConnectionManager.GetSQLDBName(), "")
                                        ' On SQL Server the status rows are deleted from the fixed
                                        ' PowerSearchtblStatus table under the configured prefix,
                                        ' with no time stamp. The Access path deletes from
                                        ' tblStatus.
                                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblStatus]", ADConnectionManager.GetSQLDBName(), "ReportName = " & Quotes(GStr_ReportID))
                                    Next
                                End If
                            Next
                        End If
                    End If
                End If
                GI_RowFilter = 0 ' Initialisation of Share counters.
                lng_ShareCounter = 0

                If Not IsNothing(DBFileNameArray) And IsArray(DBFileNameArray) Then

                    ' The membership, SID and member arguments are literal False here, while
                    ' GetShareFolderPermissions passes the shared fields. This call therefore
                    ' cannot write those fields back.
                    GetReportSelectionOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportID, GBln_IncludeShares, GBln_ReportOption, False, False, False, True, False)

                    For GI = 0 To UBound(DBFileNameArray)
                        If Trim(DBFileNameArray(GI)) <> "" Then
                            Shared_ParseDrivesInformation(DBFileNameArray(GI), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportID, GBln_ControlFlag, GI_AclId, GStr_DomainName, GBln_IncludeMember)

                            EnumerateFileDirectoryInfoGet(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportID, GBln_UserNameFilter, GBln_SharePermission, GBln_ExcludeInheritance, GBln_ExcludeAdministrative, GI_AclId, GStr_AclProtocol, DBFileNameArray(GI))

                            ' Same key format as GetShareFolderPermissions, so the same entry and
                            ' options give the same five fields.
                            GStr_ReportSection = DBFileNameArray(GI) & "|" & GBln_ControlFlag & "|" & GI_AclId & "|" & GBln_IncludeShares & "|" & GBln_IncludeMember
                            ' Status is read from the table named by GetTableResName for Power
                            ' Search, not from the task and time stamp table.
                            GetBuiltinReportStatus(GStr_ReportSection, GStr_ReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportStatus, .GetTableResName("Power Search"))

                            If GBln_IncludeMember Then
                                DBFileNameArray(GI) = DBFileNameArray(GI).ToString.TrimStart("\"c)
                                GStr_NetShareNames = EnumerateShares(DBFileNameArray(GI), GStr_DomainName, True)
                                For Each GStr_ShareName As String In GStr_NetShareNames
                                    ' The prompt appears whenever the status is C, even when
                                    ' WndHandle is 0, so unattended runs can still show a message
                                    ' box here. Before any prompt GI_DRV is DialogResult.None,
                                    ' which takes the default append.
                                    If GStr_ReportStatus = "C" Then
                                        GI_DRV = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                    End If
                                    ' Nine parallel arrays grow together here. No include-member
                                    ' array is built.
                                    If GI_DRV = DialogResult.Yes Then 'The report already exists. Do you want to refresh the data ?
                                        GI_RowFilter = GI_RowFilter + 1
                                        ReDim Preserve ReportDetails(GI_RowFilter)
                                        ReportDetails(GI_RowFilter - 1) = GStr_ShareName
                                        ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                        GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                        ReDim Preserve AclId(GI_RowFilter)
                                        AclId(GI_RowFilter - 1) = GI_AclId
                                        ReDim Preserve GArr_DomainName(GI_RowFilter)
                                        GArr_DomainName(GI_RowFilter - 1) = GStr_DomainName
                                        ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                        GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                        ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                        GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                        ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                        GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                        ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                        GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                        ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                        GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                                    ElseIf GI_DRV = DialogResult.No Then
                                        ' Leaving here runs the Finally block but skips collection
                                        ' and export for every row gathered so far.
                                        ' dobj_SharedFoldersArray is not updated.
                                        Exit Function ' Do not reload data from the storage.
                                    Else
                                        GI_RowFilter = GI_RowFilter + 1
                                        ReDim Preserve ReportDetails(GI_RowFilter)
                                        ReportDetails(GI_RowFilter - 1) = GStr_ShareName
                                        ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                        GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                        ReDim Preserve AclId(GI_RowFilter)
                                        AclId(GI_RowFilter - 1) = GI_AclId
                                        ReDim Preserve GArr_DomainName(GI_RowFilter)
                                        GArr_DomainName(GI_RowFilter - 1) = GStr_DomainName
                                        ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                        GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                        ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                        GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                        ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                        GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                        ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                        GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                        ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                        GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                                    End If
                                Next
                            Else

                                ' Entries without member expansion add one row named by the entry,
                                ' under the same prompt rules.
                                If GStr_ReportStatus = "C" Then
                                    GI_DRV = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                End If
                                If GI_DRV = DialogResult.Yes Then 'The report already exists. Do you want to refresh the data ?
                                    GI_RowFilter = GI_RowFilter + 1
                                    ReDim Preserve ReportDetails(GI_RowFilter)
                                    ReportDetails(GI_RowFilter - 1) = DBFileNameArray(GI)
                                    ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                    GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                    ReDim Preserve AclId(GI_RowFilter)
                                    AclId(GI_RowFilter - 1) = GI_AclId
                                    ReDim Preserve GArr_DomainName(GI_RowFilter)
                                    GArr_DomainName(GI_RowFilter - 1) = GStr_DomainName
                                    ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                    GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                    ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                    GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                    ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                    GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                    ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                    GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                    ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                    GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                                ElseIf GI_DRV = DialogResult.No Then
                                    ' Like the member path's No, this leaves through Finally
                                    ' without collection, without status updates, and without
                                    ' changing dobj_SharedFoldersArray.
                                    Exit Function ' Do not reload data from the storage.
                                Else
                                    GI_RowFilter = GI_RowFilter + 1
                                    ReDim Preserve ReportDetails(GI_RowFilter)
                                    ReportDetails(GI_RowFilter - 1) = DBFileNameArray(GI)
                                    ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                    GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                    ReDim Preserve AclId(GI_RowFilter)
                                    AclId(GI_RowFilter - 1) = GI_AclId
                                    ReDim Preserve GArr_DomainName(GI_RowFilter)
                                    GArr_DomainName(GI_RowFilter - 1) = GStr_DomainName
                                    ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                    GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                    ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                    GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                    ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                    GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                    ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                    GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                    ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                    GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                                End If
                            End If
                        End If
                    Next
                End If

                ' Reached only after every entry was read without a No answer. It stores the row
                ' names with their trailing empty slot, or Nothing when no row was built.
                dobj_SharedFoldersArray = ReportDetails ' Storing the selected options in the stored memory.

                If GI_RowFilter > 0 Then
                    GObj_AuditorRpt = CreateObject("NTFSSecAuditorRPT.Resources")
                    GObj_AuditorRpt.WndHandle = WndHandle
                    GObj_AuditorRpt.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                    GObj_AuditorRpt.DBFileName = .DbName(".")
                    GObj_AuditorRpt.ReportID = GStr_ReportID
                    GObj_AuditorRpt.ReportStatusWndHandle = PermissionsReportStatusWindowHandle
                    GObj_AuditorRpt.FolderNameWndHandle = PermissionsReportFolderNameWindowHandle
                    GObj_AuditorRpt.ReportCancelStatus = PermissionsReportCancelWindowHandle

                    ' Index 0 and index 1 of this copy are read by every collector call below, so
                    ' Tables must hold at least two names.
                    GArr_Tables = VB6.Support.CopyArray(Tables)

                    ' Recordsets are opened only for non-search runs whose ID is not Report214,
                    ' Report224, Report215, Report225 or Report255. For search runs IsMDB and the
                    ' recordset properties are never assigned.
                    If Not IsSearchReport And GStr_ReportID <> "Report214" And GStr_ReportID <> "Report224" And GStr_ReportID <> "Report215" And GStr_ReportID <> "Report225" And GStr_ReportID <> "Report255" Then
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                            GObj_AuditorRpt.IsMDB = False

                            ' A failed open ends the method through Finally, with no collection
                            ' and no status update.
                            If Not GetSQLRecordSet(GObj_DbCon, GREC_rsShareProp, ADConnectionManager.GetSQLDBName(), "Select * from " & GArr_Tables(0) & " Where 1=2") Then Exit Function
                            If Not GetSQLRecordSet(GObj_DbCon, GREC_rsShareSecurity, ADConnectionManager.GetSQLDBName(), "Select * from " & GArr_Tables(1) & " Where 1=2") Then Exit Function

                            GObj_AuditorRpt.rsShareProp = GREC_rsShareProp
                            GObj_AuditorRpt.rsShareSecurity = GREC_rsShareSecurity

                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            GObj_AuditorRpt.IsMDB = True
                        End If
                    End If

                    ' Runs before the collector branch is chosen, so it runs even when none of the
                    ' branches below matches.
                    InsertTimeStampTable(GStr_ReportID, ReportDetails, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")))

                    If ObjectType = ObjectTypeEnum.ObjectTypeFolders Then

                        ' For a non-search run with Report214, Report224 or Report255, none of the
                        ' three branches matches. Nothing is collected, but the status pass still
                        ' marks each row.
                        If Not IsSearchReport And GStr_ReportID <> "Report214" And GStr_ReportID <> "Report224" And GStr_ReportID <> "Report255" Then
                            GObj_AuditorRpt.GetFolderPermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares)

                        ElseIf IsSearchReport And Not IsAuditReport Then
                            ' The search criteria come from the class's shared fields as they
                            ' stand now: ACE types, permission sets, exact-match and account
                            ' filters, account selection, inheritance mode and search string
                            ' lists.
                            objBuiltinReports.AppPath = GStr_AppPath
                            objBuiltinReports.ReportId = GStr_ReportID
                            objBuiltinReports.ConnectionMGRObject = objConnectionMGR
                            objBuiltinReports.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                            objBuiltinReports.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                            objBuiltinReports.SelectedAceTypes = SelectedAceTypes
                            objBuiltinReports.BasicPermissions = BasicPermissions
                            objBuiltinReports.CommonPermissions = CommonPermissions
                            objBuiltinReports.AdvancedPermissions = AdvancedPermissions
                            objBuiltinReports.ReportName = ReportName
                            objBuiltinReports.IsSearchReport = IsSearchReport
                            objBuiltinReports.ExactPermissions = ExactPermissions
                            objBuiltinReports.Exact = Exact
                            objBuiltinReports.NotExact = NotExact
                            objBuiltinReports.OnlyUsers = OnlyUsers
                            objBuiltinReports.OnlyGroup = OnlyGroup
                            objBuiltinReports.AccountType = AccountType
                            objBuiltinReports.ShowExactAccount = ShowExactAccount
                            objBuiltinReports.ExactAccount = ExactAccount
                            objBuiltinReports.NotExactAccount = NotExactAccount
                            objBuiltinReports.ACLAllAccount = ACLAllAccount
                            objBuiltinReports.ACLSelectAccount = ACLSelectAccount
                            objBuiltinReports.TimeStampName = objDataHandler.Gstr_TableTimeStamp
                            objBuiltinReports.InheritanceMode = InheritanceMode
                            objBuiltinReports.IsBasic = IsBasic
                            objBuiltinReports.SearchStartStringlist = SearchStartStringlist
                            objBuiltinReports.SearchEndStringlist = SearchEndStringlist

                            If WndHandle <> 0 Then
                                objBuiltinReports.IsInteractive = "Y"
                                objBuiltinReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                                objBuiltinReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                                objBuiltinReports.PermissionReportCancel = PermissionReportCancel
                            Else
                                objBuiltinReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                                objBuiltinReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                                objBuiltinReports.IsInteractive = "N"
                            End If
                            'For Ace Type
                            objBuiltinReports.ACEType = ACEType
                            ' IncludeFiles False searches folders only. True calls the file search
                            ' method with the same arguments.
                            If IncludeFiles = False Then
                                Await objBuiltinReports.SearchSharedFolderPermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                            Else
                                Await objBuiltinReports.SearchShareFileAuditPermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                            End If
                        ElseIf IsSearchReport And IsAuditReport Then

                            ' The audit search branch sets only the search string lists and the
                            ' interaction properties on the reused instance. It passes Nothing for
                            ' the four filter and exclusion lists.
                            objBuiltinReports.SearchStartStringlist = SearchStartStringlist
                            objBuiltinReports.SearchEndStringlist = SearchEndStringlist
                            If WndHandle <> 0 Then
                                objBuiltinReports.IsInteractive = "Y"
                                objBuiltinReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                                objBuiltinReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                                objBuiltinReports.PermissionReportCancel = PermissionReportCancel
                            Else
                                objBuiltinReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                                objBuiltinReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                                objBuiltinReports.IsInteractive = "N"
                            End If
                            If IncludeFiles = False Then
                                Await objBuiltinReports.SearchSharedFolderPermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, Nothing, Nothing, Nothing, Nothing)
                            Else
                                Await objBuiltinReports.SearchShareFileAuditPermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, Nothing, Nothing, Nothing, Nothing)
                            End If
                        End If

                    ElseIf ObjectType = ObjectTypeEnum.ObjectTypeFiles Then ' Else case comes for File department.

                        ' Reached only when ObjectType is files, while CollectAsync sends
                        ' ObjectTypeFolders to this method. Search runs, and Report215 or
                        ' Report225, take the Else branch.
                        If Not IsSearchReport And GStr_ReportID <> "Report215" And GStr_ReportID <> "Report225" Then
                            GObj_AuditorRpt.GetFilePermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares)

                        Else 'For Search Permission
                            objBuiltinReports = New NTFSAuditorDataCom.BuiltinReports
                            objBuiltinReports.AppPath = GStr_AppPath
                            objBuiltinReports.ReportId = GStr_ReportID
                            objBuiltinReports.ConnectionMGRObject = objConnectionMGR
                            objBuiltinReports.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                            objBuiltinReports.MainWindowHandle = PermissionsReportFolderNameWindowHandle

                            If WndHandle <> 0 Then
                                objBuiltinReports.IsInteractive = "Y"
                                objBuiltinReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                                objBuiltinReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                                objBuiltinReports.PermissionReportCancel = PermissionReportCancel
                            Else
                                objBuiltinReports.IsInteractive = "N"
                                objBuiltinReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                                objBuiltinReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            End If

                            'For Ace Type
                            objBuiltinReports.ACEType = ACEType
                            ' Called without Await, and with only the domain list as an extra
                            ' argument beyond the names, flags, ACL ids, tables and share flag.
                            objBuiltinReports.GetShareFilePermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName)
                        End If
                    End If

                    ' Runs only on the normal path. The Catch and Finally below do not close the
                    ' recordsets or the connection.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        If Not (GStr_ReportID = "Report214" Or GStr_ReportID = "Report224" Or GStr_ReportID = "Report215" Or GStr_ReportID = "Report225") Then
                            CloseRecordsetEx(GREC_rsShareProp)
                            CloseRecordsetEx(GREC_rsShareSecurity)
                            CloseDBConnectionEx(GObj_DbCon)
                        End If
                    End If

                    For GI_Counter = 0 To UBound(ReportDetails)
                        If Trim(ReportDetails(GI_Counter)) <> "" Then
                            ' The search status key has four fields: name, control flag, ACL id
                            ' and share flag, joined with bars.
                            GStr_ReportSection = ReportDetails(GI_Counter) & "|" & GArr_ControlFlag(GI_Counter) & "|" & AclId(GI_Counter) & "|" & GBln_IncludeShares

                            If Not txtReportStatus Is Nothing Then
                                GStr_ProgressText = txtReportStatus.Text
                            End If

                            ' Same rule as the non-search collector: a non-empty status box writes
                            ' its text to the first row and stops. With an empty box, each row
                            ' gets D.
                            If (Not txtReportStatus Is Nothing) AndAlso txtReportStatus.Text <> "" Then 'True condition comes for the Agent Direct call.
                                Dim GDt_CallTime As DateTime = DateTime.Now
                                Dim GStr_CallDateTime As String = GDt_CallTime.ToString("dd MMM, yyyy hh:mm:ss tt")
                                UpdateStatus(GStr_ReportSection, GStr_ReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), txtReportStatus.Text, CurrentWindowHandle, GStr_CallDateTime)
                                Exit For
                            Else
                                Dim GDt_CallTime As DateTime = DateTime.Now
                                Dim GStr_CallDateTime As String = GDt_CallTime.ToString("dd MMM, yyyy hh:mm:ss tt")
                                UpdateStatus(GStr_ReportSection, GStr_ReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), "D", CurrentWindowHandle, GStr_CallDateTime) 'If the call is from report studio.
                            End If
                        End If
                    Next
                End If
            End With

        Catch ex As Exception
            ' The log label depends on ObjectType, and Report213 gets its own folder label.
            ' Err.Description holds the caught exception's message.
            If ObjectType = ObjectTypeEnum.ObjectTypeFolders Then
                If GStr_ReportID = "Report213" Then
                    WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folders-GetFolderPermissions(Builtin Report)")
                Else
                    WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folder")
                End If
            ElseIf ObjectType = ObjectTypeEnum.ObjectTypeFiles Then
                WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - File")
            End If
        Finally
            ' Clears the arrays on every exit, including a No answer, a failed recordset open and
            ' a logged exception.
            ReportDetails = Nothing
            AclId = Nothing
            GArr_ControlFlag = Nothing
            GArr_Tables = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Audit search collector. It reads its entries from the shared AuditReportInfoSelection
    ''' instead of a selection array, and builds rows the same way as the other search collector. It
    ''' calls the BuiltinReports audit search only when IsSearchReport and IsAuditReport are both
    ''' True. No late-bound report object and no recordsets are used, and exceptions are logged and
    ''' not rethrown.
    ''' </summary>
    Private Async Function SearchSharedFolderAuditPermissions(ByVal GStr_ReportID As String, ByVal WndHandle As Integer, ByVal ClearData As Boolean, ByVal GBln_IncludeShares As Boolean) As Task
        Dim GI_Counter As Short
        Dim GI_CounterTotal As Short
        Dim GI_RowFilter As Short
        Dim lng_ShareCounter As Integer
        Dim GBln_ControlFlag As Boolean
        Dim GI_AclId As Short
        Dim GBln_IncludeMember As Boolean
        Dim GBln_UserNameFilter As Boolean
        Dim GBln_SharePermission As Boolean
        Dim GBln_ExcludeInheritance As Boolean
        Dim GBln_ExcludeAdministrative As Boolean
        Dim GI_DRV As DialogResult
        Dim GArr_Tables() As String
        Dim GObj_DB As Object
        Dim GStr_NetShareNames As List(Of String)
        Dim GStr_ReportSection As String
        Dim GStr_ProgressText As String
        Dim ReportDetails() As Object = Nothing
        Dim GArr_ControlFlag() As Object = Nothing
        Dim AclId() As Object = Nothing
        Dim GBln_ReportOption As Boolean = False
        Dim objBuiltinReports As New NTFSAuditorDataCom.BuiltinReports
        Dim GStr_ReportStatus As String = String.Empty
        Dim GArr_DomainName() As Object = Nothing
        Dim GStr_AclProtocol As String = String.Empty
        Dim GArr_UserNameFilter() As Object = Nothing
        Dim GArr_SharePermission() As Object = Nothing
        Dim GArr_Exclude_Inherited_Aces() As Object = Nothing
        Dim GArr_Exclude_Administrative_Aces() As Object = Nothing
        Dim GArr_AclProtocol() As Object = Nothing
        Dim GObj_DataModel As Object = Nothing

        Try
            With objDataHandler
                .GGrid.ColumnCount = 0 'Clears Enumerator Grid array.
                GObj_DB = .DbName("Enumerator")
                If ClearData Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ' MS Access Database Clear table-----
                        ' AndAlso stops before ShareWrapper is read when the selection is Nothing.
                        ' An empty ShareWrapper also skips the clearing.
                        If Not IsNothing(AuditReportInfoSelection) AndAlso AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                            For Each objShare As ShareFolderWrapper In AuditReportInfoSelection.ShareWrapper
                                If Trim(objShare.ShareName) <> "" Then
                                    For GI_CounterTotal = 0 To UBound(Tables)
                                        Zap(Tables(GI_CounterTotal), .DbName("."), "")
                                        Zap("tblStatus", .DbName("."), "ReportName = " & Quotes(GStr_ReportID))
                                    Next
                                End If
                            Next
                        End If
                    Else 'SQL Server database
                        If Not IsNothing(AuditReportInfoSelection) AndAlso AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                            For Each objShare As ShareFolderWrapper In AuditReportInfoSelection.ShareWrapper
                                If Trim(objShare.ShareName) <> "" Then
                                    For GI_CounterTotal = 0 To UBound(Tables)
                                        ZapSQLTable(Tables(GI_CounterTotal), ADConnectionManager.GetSQLDBName(), "")
                                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblStatus]", ADConnectionManager.GetSQLDBName(), "ReportName = " & Quotes(GStr_ReportID))
                                    Next
                                End If
                            Next
                        End If
                    End If
                End If
                GI_RowFilter = 0 ' Initialisation of Share counters.
                lng_ShareCounter = 0

                ' With no selection or no shares, no rows are built, dobj_SharedFoldersArray
                ' becomes Nothing, and nothing is collected.
                If Not IsNothing(AuditReportInfoSelection) AndAlso AuditReportInfoSelection.ShareWrapper.Count > 0 Then

                    GetReportSelectionOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportID, GBln_IncludeShares, GBln_ReportOption, False, False, False, True, False)

                    For Each objShare As ShareFolderWrapper In AuditReportInfoSelection.ShareWrapper
                        If Trim(objShare.ShareName) <> "" Then
                            ' The domain comes from each share wrapper rather than a local. That
                            ' wrapper value is stored in every row built for the entry.
                            Shared_ParseDrivesInformation(objShare.ShareName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportID, GBln_ControlFlag, GI_AclId, objShare.DomainName, GBln_IncludeMember)

                            EnumerateFileDirectoryInfoGet(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportID, GBln_UserNameFilter, GBln_SharePermission, GBln_ExcludeInheritance, GBln_ExcludeAdministrative, GI_AclId, GStr_AclProtocol, objShare.ShareName)

                            ' The key is built from the wrapper's ShareName before the member path
                            ' trims it below.
                            GStr_ReportSection = objShare.ShareName & "|" & GBln_ControlFlag & "|" & GI_AclId & "|" & GBln_IncludeShares & "|" & GBln_IncludeMember
                            GetBuiltinReportStatus(GStr_ReportSection, GStr_ReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), GStr_ReportStatus, .GetTableResName("Power Search"))

                            If GBln_IncludeMember Then
                                ' The trimmed name is assigned to objShare.ShareName and then
                                ' passed to EnumerateShares, so leading backslashes never reach
                                ' the enumeration.
                                objShare.ShareName = objShare.ShareName.ToString.TrimStart("\"c)
                                GStr_NetShareNames = EnumerateShares(objShare.ShareName, objShare.DomainName, True)
                                For Each GStr_ShareName As String In GStr_NetShareNames
                                    ' As in the other search collector, status C prompts whatever
                                    ' WndHandle is, and the answer carries over to later shares
                                    ' and entries.
                                    If GStr_ReportStatus = "C" Then
                                        GI_DRV = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                    End If
                                    If GI_DRV = DialogResult.Yes Then 'The report already exists. Do you want to refresh the data ?
                                        GI_RowFilter = GI_RowFilter + 1
                                        ReDim Preserve ReportDetails(GI_RowFilter)
                                        ReportDetails(GI_RowFilter - 1) = GStr_ShareName
                                        ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                        GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                        ReDim Preserve AclId(GI_RowFilter)
                                        AclId(GI_RowFilter - 1) = GI_AclId
                                        ReDim Preserve GArr_DomainName(GI_RowFilter)
                                        GArr_DomainName(GI_RowFilter - 1) = objShare.DomainName
                                        ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                        GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                        ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                        GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                        ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                        GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                        ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                        GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                        ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                        GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                                    ElseIf GI_DRV = DialogResult.No Then
                                        ' Leaves through Finally with no collection and no status
                                        ' update. dobj_SharedFoldersArray keeps its earlier value.
                                        Exit Function ' Do not reload data from the storage.
                                    Else
                                        GI_RowFilter = GI_RowFilter + 1
                                        ReDim Preserve ReportDetails(GI_RowFilter)
                                        ReportDetails(GI_RowFilter - 1) = GStr_ShareName
                                        ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                        GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                        ReDim Preserve AclId(GI_RowFilter)
                                        AclId(GI_RowFilter - 1) = GI_AclId
                                        ReDim Preserve GArr_DomainName(GI_RowFilter)
                                        GArr_DomainName(GI_RowFilter - 1) = objShare.DomainName
                                        ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                        GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                        ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                        GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                        ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                        GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                        ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                        GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                        ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                        GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                                    End If
                                Next
                            Else
                                ' Shares without member expansion add one row named by the
                                ' wrapper's ShareName, under the same prompt rules.
                                If GStr_ReportStatus = "C" Then
                                    GI_DRV = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                End If
                                If GI_DRV = DialogResult.Yes Then 'The report already exists. Do you want to refresh the data ?
                                    GI_RowFilter = GI_RowFilter + 1
                                    ReDim Preserve ReportDetails(GI_RowFilter)
                                    ReportDetails(GI_RowFilter - 1) = objShare.ShareName
                                    ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                    GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                    ReDim Preserve AclId(GI_RowFilter)
                                    AclId(GI_RowFilter - 1) = GI_AclId
                                    ReDim Preserve GArr_DomainName(GI_RowFilter)
                                    GArr_DomainName(GI_RowFilter - 1) = objShare.DomainName
                                    ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                    GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                    ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                    GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                    ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                    GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                    ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                    GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                    ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                    GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                                ElseIf GI_DRV = DialogResult.No Then
                                    Exit Function ' Do not reload data from the storage.
                                Else
                                    GI_RowFilter = GI_RowFilter + 1
                                    ReDim Preserve ReportDetails(GI_RowFilter)
                                    ReportDetails(GI_RowFilter - 1) = objShare.ShareName
                                    ReDim Preserve GArr_ControlFlag(GI_RowFilter)
                                    GArr_ControlFlag(GI_RowFilter - 1) = GBln_ControlFlag
                                    ReDim Preserve AclId(GI_RowFilter)
                                    AclId(GI_RowFilter - 1) = GI_AclId
                                    ReDim Preserve GArr_DomainName(GI_RowFilter)
                                    GArr_DomainName(GI_RowFilter - 1) = objShare.DomainName
                                    ReDim Preserve GArr_Exclude_Inherited_Aces(GI_RowFilter)
                                    GArr_Exclude_Inherited_Aces(GI_RowFilter - 1) = GBln_ExcludeInheritance
                                    ReDim Preserve GArr_Exclude_Administrative_Aces(GI_RowFilter)
                                    GArr_Exclude_Administrative_Aces(GI_RowFilter - 1) = GBln_ExcludeAdministrative
                                    ReDim Preserve GArr_SharePermission(GI_RowFilter)
                                    GArr_SharePermission(GI_RowFilter - 1) = GBln_SharePermission
                                    ReDim Preserve GArr_UserNameFilter(GI_RowFilter)
                                    GArr_UserNameFilter(GI_RowFilter - 1) = GBln_UserNameFilter
                                    ReDim Preserve GArr_AclProtocol(GI_RowFilter)
                                    GArr_AclProtocol(GI_RowFilter - 1) = GStr_AclProtocol
                                End If
                            End If
                        End If
                    Next
                End If

                dobj_SharedFoldersArray = ReportDetails ' Storing the selected options in the stored memory.

                If GI_RowFilter > 0 Then
                    ' Indexes 0 and 1 are both passed to the audit folder and file searches, so
                    ' Tables needs at least two names here too.
                    GArr_Tables = VB6.Support.CopyArray(Tables)

                    ' Runs before the IsSearchReport and IsAuditReport test. If that test fails,
                    ' nothing is collected, yet the status pass below still writes a status for
                    ' each row.
                    InsertTimeStampTable(GStr_ReportID, ReportDetails, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")))

                    If IsSearchReport And IsAuditReport Then
                        If WndHandle <> 0 Then
                            objBuiltinReports.IsInteractive = "Y"
                            objBuiltinReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            objBuiltinReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            objBuiltinReports.PermissionReportCancel = PermissionReportCancel
                        Else
                            objBuiltinReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            objBuiltinReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            objBuiltinReports.IsInteractive = "N"
                        End If
                        ' The whole selection goes to BuiltinReports. Its Permissions are copied
                        ' both to the instance and to the class's shared AdvancedPermissions
                        ' field, which stays set after this call returns.
                        objBuiltinReports.AuditReportInfoSelection = AuditReportInfoSelection
                        objBuiltinReports.AdvancedPermissions = AuditReportInfoSelection.Permissions
                        AdvancedPermissions = AuditReportInfoSelection.Permissions
                        objBuiltinReports.AppPath = GStr_AppPath
                        objBuiltinReports.ReportId = GStr_ReportID
                        objBuiltinReports.ConnectionMGRObject = objConnectionMGR
                        objBuiltinReports.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                        objBuiltinReports.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        objBuiltinReports.ReportName = ReportName
                        objBuiltinReports.IsSearchReport = IsSearchReport
                        objBuiltinReports.TimeStampName = objDataHandler.Gstr_TableTimeStamp
                        objBuiltinReports.SearchStartStringlist = SearchStartStringlist
                        objBuiltinReports.SearchEndStringlist = SearchEndStringlist
                        objBuiltinReports.ACEType = ACEType
                        ' The selection's own IncludeFiles picks the method here, not the shared
                        ' IncludeFiles field read by the other search collector. The file path
                        ' receives only names, flags, ACL ids, tables, share flag and domains.
                        If AuditReportInfoSelection.IncludeFiles = False Then
                            Await objBuiltinReports.SearchSharedFolderAuditPermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName, GArr_UserNameFilter, GArr_SharePermission, GArr_Exclude_Inherited_Aces, GArr_Exclude_Administrative_Aces)
                        Else
                            Await objBuiltinReports.SearchShareFileAuditPermissions(ReportDetails, GArr_ControlFlag, AclId, GArr_Tables(0), GArr_Tables(1), GBln_IncludeShares, GArr_DomainName)
                        End If
                    End If

                    For GI_Counter = 0 To UBound(ReportDetails)
                        If Trim(ReportDetails(GI_Counter)) <> "" Then
                            ' Four-field key as in the other search collector: name, control flag,
                            ' ACL id and share flag.
                            GStr_ReportSection = ReportDetails(GI_Counter) & "|" & GArr_ControlFlag(GI_Counter) & "|" & AclId(GI_Counter) & "|" & GBln_IncludeShares

                            If Not txtReportStatus Is Nothing Then
                                GStr_ProgressText = txtReportStatus.Text
                            End If

                            ' A non-empty status box writes its text to the first non-empty row
                            ' and stops. Otherwise every row is marked D.
                            If (Not txtReportStatus Is Nothing) AndAlso txtReportStatus.Text <> "" Then 'True condition comes for the Agent Direct call.
                                Dim GDt_CallTime As DateTime = DateTime.Now
                                Dim GStr_CallDateTime As String = GDt_CallTime.ToString("dd MMM, yyyy hh:mm:ss tt")
                                UpdateStatus(GStr_ReportSection, GStr_ReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), txtReportStatus.Text, CurrentWindowHandle, GStr_CallDateTime)
                                Exit For
                            Else
                                Dim GDt_CallTime As DateTime = DateTime.Now
                                Dim GStr_CallDateTime As String = GDt_CallTime.ToString("dd MMM, yyyy hh:mm:ss tt")
                                UpdateStatus(GStr_ReportSection, GStr_ReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), "D", CurrentWindowHandle, GStr_CallDateTime) 'If the call is from report studio.
                            End If
                        End If
                    Next
                End If
            End With

        Catch ex As Exception
            ' Uses the same source and method labels as the folder branch of
            ' SearchSharedFolderPermissions, so the label alone does not tell the two collectors
            ' apart.
            WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folder")
        Finally
            ' Clears the local arrays on every exit, including a No answer and a logged exception.
            ReportDetails = Nothing
            AclId = Nothing
            GArr_ControlFlag = Nothing
            GArr_Tables = Nothing
        End Try
    End Function

#End Region

End Class
