' Builds one-row summaries for the suite's applied-task reports, opens the modal window that shows
' a task's details, and reads back saved folder lists for revoke tasks. Every database routine
' picks its path from ADConnectionManager.BackEndDatabase. An Access back end goes through
' late-bound ADODB objects created with CreateObject. The SQL back end uses OpenDBConnectionEx and
' OpenRecordsetEx, with table names prefixed by the logical database name. Each routine opens a
' connection, opens a recordset only if that succeeded, and closes the recordset before the
' connection; failures are not rethrown but passed to WriteToLog.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports System.Data.SqlClient
Imports Pelvera.Windows.Management

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Reads every saved row for one revoke task and appends its folder paths to lstItems, which
    ''' the caller must pass in already created. Existing entries are kept and duplicates are not
    ''' removed. The two ByRef flags are overwritten on each row, so they end up holding the last
    ''' row's values. They stay as passed in when no row matches or the connection fails.
    ''' </summary>
    Public Sub GetSavedSearchShareFolderListforRevoke(ByVal strTaskName As String, ByRef lstItems As List(Of String), ByRef Includesubfolder As Boolean, ByRef Includefiles As Boolean)
        Dim blnOpenCon As Boolean = False
        Dim con As Object = Nothing
        Dim rst As Object = Nothing
        Dim blnOpenRecordset As Boolean = False

        Try




            ' The back-end choice is tested again before each recordset call and each close call.
            ' This keeps the Access objects from CreateObject and the SQL objects from the Ex
            ' helpers from being mixed on one connection.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                con = CreateObject("ADODB.Connection")
                blnOpenCon = OpenConnection(con, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnOpenCon = OpenDBConnectionEx(con, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If blnOpenCon = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rst = CreateObject("ADODB.Recordset")
                    ' The task name is joined into the SQL text through Quotes. A forward-only
                    ' cursor is enough because the rows are read once, front to back.
                    blnOpenRecordset = OpenRecordSet(rst, "Select * from [tblRevokeSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), con, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' Same query as the Access branch, but on SQL Server the table name carries
                    ' the PermissionManager prefix, matching the database name passed to
                    ' SingleSQLDbName above.
                    blnOpenRecordset = mGlob.OpenRecordsetEx(con, rst, "Select * from [PermissionManagertblRevokeSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If


                If blnOpenRecordset = True Then
                    If Err.Number = 0 Then
                        Do While Not rst.Eof
                            ' A row with a Null path is skipped for the list, but its flags below
                            ' are still read.
                            If Not IsDBNull(rst("Folder Path").value) Then
                                lstItems.Add(rst("Folder Path").value.ToString())
                            End If
                            ' These late-bound reads are converted to Boolean. A Null flag fails
                            ' the conversion and jumps to the Catch, and any paths already added
                            ' stay in lstItems.
                            Includesubfolder = rst("Include subFolders").Value
                            Includefiles = rst("Include Files").Value
                            rst.Movenext()
                        Loop
                    End If
                    ' The recordset is released before the connection, and each back end uses its
                    ' own close helper.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then CloseRecordset(rst, True) Else CloseRecordsetEx(rst)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then CloseConnection(con) Else CloseDBConnectionEx(con)
            End If

        Catch ex As Exception
            ' Inside a Catch block the Err object reflects the caught exception, so Err.Number and
            ' Err.Description describe ex.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedSearchShareFolderListforRevoke")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a fresh summary form, has it load the grant task's details from the given lists,
    ''' then shows it modally. The call blocks until the user closes the window, and the form
    ''' decides how the lists are rendered.
    ''' </summary>
    Public Sub LoadAppliedGrantpermissionsDetail(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, Applyontotype As String, Reportname As String)
        Try
            Dim objDetails As New NTFSSECURITYMANAGEMENTSUITE.SearchSummaryForm
            objDetails.LoadAppliedpermissionDetailsforGrant(Managertask, pathlst, selectedAccountlist, permissions, ACEtype, Applyontotype, Reportname)
            ' lus is made visible after loading and before ShowDialog, so it is already on screen
            ' when the dialog opens.
            objDetails.lus.Visible = True
            objDetails.ShowDialog()
            objDetails = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAppliedGrantpermissionsDetail")
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as LoadAppliedGrantpermissionsDetail, except that the form loads through its
    ''' manage-share routine.
    ''' </summary>
    Public Sub LoadAppliedManageSharepermissionsDetail(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, Applyontotype As String, Reportname As String)
        Try
            Dim objDetails As New NTFSSECURITYMANAGEMENTSUITE.SearchSummaryForm
            objDetails.LoadAppliedpermissionDetailsforManageShare(Managertask, pathlst, selectedAccountlist, permissions, ACEtype, Applyontotype, Reportname)
            objDetails.lus.Visible = True
            objDetails.ShowDialog()
            objDetails = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAppliedGrantpermissionsDetail")
        End Try
    End Sub

    ''' <summary>
    ''' Copy variant: source and target path lists are passed separately, and the account ListView
    ''' control itself is handed over rather than a list of names.
    ''' </summary>
    Public Sub LoadAppliedCopypermissionsDetail(ByVal Managertask As String, ByVal sourcepathlst As List(Of String), ByVal targetpathlst As List(Of String), ByVal selectedAccountlist As ListView, Reportname As String)
        Try
            Dim objDetails As New NTFSSECURITYMANAGEMENTSUITE.SearchSummaryForm
            objDetails.LoadAppliedpermissionDetailsforCopy(Managertask, sourcepathlst, targetpathlst, selectedAccountlist, Reportname)
            objDetails.lus.Visible = True
            objDetails.ShowDialog()
            objDetails = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAppliedCopypermissionsDetail")
        End Try
    End Sub
    ''' <summary>
    ''' Apply-policy variant, where the policy name and the chosen option strings go to the form
    ''' unchanged.
    ''' </summary>
    Public Sub LoadAppliedApplyCAPDetail(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal SelectedOptions As List(Of String), Reportname As String)
        Try
            Dim objDetails As New NTFSSECURITYMANAGEMENTSUITE.SearchSummaryForm
            objDetails.LoadAppliedpermissionDetailsforApplyCAP(Managertask, pathlst, policyname, SelectedOptions, Reportname)
            objDetails.lus.Visible = True
            objDetails.ShowDialog()
            objDetails = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAppliedApplyCAPDetail")
        End Try
    End Sub

    ''' <summary>
    ''' Revoke-policy variant, where the four Boolean switches are forwarded as given, in the same
    ''' order as the form method's parameters.
    ''' </summary>
    Public Sub LoadAppliedRevokeCAPDetail(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal RevokeCAP As Boolean, ByVal RevokeSpecifiedCAP As Boolean, ByVal Applymode As Boolean, ByVal IncludeFiles As Boolean, ByVal Reportname As String)
        Try
            Dim objDetails As New NTFSSECURITYMANAGEMENTSUITE.SearchSummaryForm
            objDetails.LoadAppliedpermissionDetailsforRevokeCAP(Managertask, pathlst, policyname, RevokeCAP, RevokeSpecifiedCAP, Applymode, IncludeFiles, Reportname)
            objDetails.lus.Visible = True
            objDetails.ShowDialog()
            objDetails = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAppliedRevokeCAPDetail")
        End Try
    End Sub

    ''' <summary>
    ''' Revoke variant with the widest input, including orphaned SIDs, an option string and a
    ''' dictionary keyed by lists of strings.
    ''' </summary>
    Public Sub LoadAppliedRevokePermissionDetail(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As List(Of String), Applyontotype As String, Reportname As String, ByVal OrphanedSIDs As List(Of String), ByVal strAceOption As String, ByVal lstOfAccounts As Dictionary(Of List(Of String), List(Of String)))
        ' The form is constructed before the Try, so an exception from its constructor reaches the
        ' caller instead of being logged. Only loading and showing are covered by the Catch.
        Dim objDetails As New NTFSSECURITYMANAGEMENTSUITE.SearchSummaryForm
        Try
            objDetails.loadAppliedpermissionDetailforRevoke(Managertask, pathlst, selectedAccountlist, permissions, ACEtype, Applyontotype, Reportname, OrphanedSIDs, strAceOption, lstOfAccounts)
            objDetails.lus.Visible = True
            objDetails.ShowDialog()
            objDetails = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAppliedRevokePermissionDetail")
        End Try
    End Sub

    ''' <summary>
    ''' Copy-account variant, which also forwards the success flag and the error texts to the form.
    ''' </summary>
    Public Sub LoadAppliedCopyAccountpermissionsDetail(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedReplacelist As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, Applyontotype As String, Reportname As String, ByVal Selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))
        Try
            Dim objDetails As New NTFSSECURITYMANAGEMENTSUITE.SearchSummaryForm
            objDetails.LoadAppliedpermissionDetailforCopyAccount(Managertask, pathlst, selectedReplacelist, selectedAccountlist, permissions, ACEtype, Applyontotype, Reportname, Selectedoptions, IsErrorFreeStatus, ErrorDescription)
            objDetails.lus.Visible = True
            objDetails.ShowDialog()
            objDetails = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "CmdDetails_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Flattens one grant task into a single report row. Each list is joined into one string and a
    ''' status message is built. The report table is then processed by DeleteTableRows or
    ''' ZapSQLTable, and the row is inserted with AddNew and Update. None of the lists may be
    ''' Nothing, since each is enumerated. An exception while building the strings is raised before
    ''' the table is touched, so no row is written.
    ''' </summary>
    Public Sub AddGrantReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, Applyontotype As String, Reportname As String, ByVal selectedoptions As List(Of String), IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))
        Dim con As Object = Nothing
        Dim rst As Object = Nothing
        Dim blnOpenCon As Boolean = False
        Dim blnOpenRecordset As Boolean = False
        Dim strDate As String = Nothing
        Dim strPermission As String = Nothing
        Dim strFilesOrFolders As String = Nothing
        Dim strAction As String = Nothing
        Dim strAccounts As String = Nothing
        Dim strstatus As String = Nothing

        Try
            ' Uses the invariant culture's general pattern (month/day/year with 24-hour time), so
            ' the stored text does not depend on the user's locale. String.Format gets no
            ' arguments, and the text has no braces, so it comes back unchanged.
            strDate = String.Format(Date.Now.ToString("G", System.Globalization.CultureInfo.InvariantCulture))

            ' strPermission starts as Nothing, which VB compares equal to "", so the separator is
            ' added only from the second item on. For example, Read and Write give "Read, Write",
            ' and an empty list leaves it Nothing.
            For Each item As String In permissions
                If strPermission <> "" Then
                    strPermission = strPermission & ", "
                End If
                strPermission = strPermission & item
            Next

            ' Each option is made to end in a period, and options are joined by a single space.
            ' For example, "Replace existing" and "Apply to children." give "Replace existing.
            ' Apply to children.".
            For Each item1 As String In selectedoptions
                ' An empty option string makes Substring throw, which sends the method to the
                ' Catch before any database work.
                Dim LastChar As Char = item1.Substring(item1.Length() - 1, 1)
                If LastChar = "." Then
                Else
                    item1 = item1 & "."
                End If
                If strAction <> "" Then
                    strAction = strAction & " "
                End If
                strAction = strAction & item1
            Next

            For Each item2 As String In pathlst
                If strFilesOrFolders <> "" Then
                    strFilesOrFolders = strFilesOrFolders & ", "
                End If
                strFilesOrFolders = strFilesOrFolders & item2
            Next

            For Each item3 As String In selectedAccountlist
                If strAccounts <> "" Then
                    strAccounts = strAccounts & ", "
                End If
                strAccounts = strAccounts & item3
            Next

            ' On success, the extra messages follow "Task Completed Successfully. " with no
            ' separator. On failure the text is "Task completed with the following errors.", a
            ' line break, "Errors: ", and then each message back to back, e.g. "Errors: A failed.B
            ' failed.". ErrorDescription must not be Nothing on the failure path.
            If IsErrorFreeStatus = True Then
                strstatus = "Task Completed Successfully. "
                If ErrorDescription.Count <> 0 Then
                    For Each item5 As String In ErrorDescription
                        strstatus = strstatus & item5
                    Next
                End If
            Else
                strstatus = "Task completed with the following errors." & vbCrLf
                strstatus = strstatus & "Errors: "
                For Each item4 As String In ErrorDescription
                    strstatus = strstatus & item4
                Next
            End If

            ' The report table is processed with a TaskName filter before the connection below is
            ' opened, and only then is the new row written. The SQL table name is the Access name
            ' prefixed with ViewReport.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call DeleteTableRows("tblViewReport", GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                con = CreateObject("ADODB.Connection")
                blnOpenCon = OpenConnection(con, GObj_DataHandler.DbName("ViewReport"))
            Else
                Call ZapSQLTable("[" & "ViewReporttblViewReport" & "]", GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =ViewReport")
                blnOpenCon = OpenDBConnectionEx(con, GObj_DataHandler.SingleSQLDbName("ViewReport"))
            End If

            If blnOpenCon = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rst = CreateObject("ADODB.Recordset")
                    ' The always-false condition returns an empty recordset that still has the
                    ' table's columns, used only as a target for AddNew.
                    blnOpenRecordset = OpenRecordSet(rst, "Select * from [tblViewReport] where 1=2", con, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnOpenRecordset = mGlob.OpenRecordsetEx(con, rst, "Select * from [ViewReporttblViewReport] where 1=2")
                End If

                If blnOpenRecordset = True Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' Field names must match the report table's columns exactly, spaces
                        ' included. AddCopyAccountReport fills the same nine columns.
                        rst.AddNew()
                        rst("TaskName") = Managertask
                        rst("Share Path") = strFilesOrFolders
                        rst("Account Name") = strAccounts
                        rst("Permissions") = strPermission
                        rst("AccessType") = ACEtype
                        rst("ApplyOnTo") = Applyontotype
                        rst("Action Performed") = strAction
                        ' Assigned as the text built at the start of the method, not as a Date
                        ' value.
                        rst("Date") = strDate
                        rst("Task Status") = strstatus
                        ' Update writes the pending row before the recordset is closed below.
                        rst.Update()
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then CloseRecordset(rst, True) Else CloseRecordsetEx(rst)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then CloseConnection(con) Else CloseDBConnectionEx(con)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "AddGrantReport")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as AddGrantReport, except that the Account Name column combines two lists:
    ''' selectedReplacelist as the source accounts and selectedAccountlist as the targets.
    ''' </summary>
    Public Sub AddCopyAccountReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedReplacelist As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, Applyontotype As String, Reportname As String, ByVal selectedoptions As List(Of String), IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))
        Dim con As Object = Nothing
        Dim rst As Object = Nothing
        Dim blnOpenCon As Boolean = False
        Dim blnOpenRecordset As Boolean = False
        Dim strDate As String = Nothing
        Dim strPermission As String = Nothing
        Dim strFilesOrFolders As String = Nothing
        Dim strAction As String = Nothing
        Dim strAccounts As String = Nothing
        Dim strstatus As String = Nothing
        Dim strReplacingPermissions As String = Nothing
        Dim strAccountName As String = Nothing

        Try
            ' CType of a Date to String follows the current culture, unlike the invariant format
            ' in AddGrantReport, so this report's date text varies with the user's regional
            ' settings.
            strDate = String.Format(CType(Date.Now, String))

            For Each item As String In permissions
                If strPermission <> "" Then
                    strPermission = strPermission & ", "
                End If
                strPermission = strPermission & item
            Next

            For Each item1 As String In selectedoptions
                Dim LastChar As Char = item1.Substring(item1.Length() - 1, 1)
                If LastChar = "." Then
                Else
                    item1 = item1 & "."
                End If
                If strAction <> "" Then
                    strAction = strAction & " "
                End If
                strAction = strAction & item1
            Next

            For Each item2 As String In pathlst
                If strFilesOrFolders <> "" Then
                    strFilesOrFolders = strFilesOrFolders & ", "
                End If
                strFilesOrFolders = strFilesOrFolders & item2
            Next

            ' The source accounts are joined with ", " in the same way as the other lists.
            For Each item6 As String In selectedReplacelist
                If strReplacingPermissions <> "" Then
                    strReplacingPermissions = strReplacingPermissions & ", "
                End If
                strReplacingPermissions = strReplacingPermissions & item6
            Next

            For Each item3 As String In selectedAccountlist
                If strAccounts <> "" Then
                    strAccounts = strAccounts & ", "
                End If
                strAccounts = strAccounts & item3
            Next

            ' With one source "A" and targets "B" and "C", this gives "Copy Permissions From: A ->
            ' Copy Permissions To: B, C".
            strAccountName = "Copy Permissions From: " & strReplacingPermissions & " -> Copy Permissions To: " & strAccounts

            ' The status text is built exactly as in AddGrantReport, including the back-to-back
            ' joining of messages.
            If IsErrorFreeStatus = True Then
                strstatus = "Task Completed Successfully. "
                If ErrorDescription.Count <> 0 Then
                    For Each item5 As String In ErrorDescription
                        strstatus = strstatus & item5
                    Next
                End If
            Else
                strstatus = "Task completed with the following errors." & vbCrLf
                strstatus = strstatus & "Errors: "
                For Each item4 As String In ErrorDescription
                    strstatus = strstatus & item4
                Next
            End If

            ' Uses the same report table, the same filter and the same helpers as AddGrantReport,
            ' in the same order: process the table first, then open and insert.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call DeleteTableRows("tblViewReport", GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                con = CreateObject("ADODB.Connection")
                blnOpenCon = OpenConnection(con, GObj_DataHandler.DbName("ViewReport"))
            Else
                Call ZapSQLTable("[" & "ViewReporttblViewReport" & "]", GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =ViewReport")
                blnOpenCon = OpenDBConnectionEx(con, GObj_DataHandler.SingleSQLDbName("ViewReport"))
            End If

            If blnOpenCon = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rst = CreateObject("ADODB.Recordset")
                    blnOpenRecordset = OpenRecordSet(rst, "Select * from [tblViewReport] where 1=2", con, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnOpenRecordset = mGlob.OpenRecordsetEx(con, rst, "Select * from [ViewReporttblViewReport] where 1=2")
                End If

                If blnOpenRecordset = True Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        rst.AddNew()
                        rst("TaskName") = Managertask
                        rst("Share Path") = strFilesOrFolders
                        ' This is the only column that differs from AddGrantReport: it holds the
                        ' combined from/to text instead of the plain account list.
                        rst("Account Name") = strAccountName
                        rst("Permissions") = strPermission
                        rst("AccessType") = ACEtype
                        rst("ApplyOnTo") = Applyontotype
                        rst("Action Performed") = strAction
                        rst("Date") = strDate
                        rst("Task Status") = strstatus
                        rst.Update()
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then CloseRecordset(rst, True) Else CloseRecordsetEx(rst)
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then CloseConnection(con) Else CloseDBConnectionEx(con)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "AddCopyAccountReport")
        End Try
    End Sub

End Module
End Namespace
