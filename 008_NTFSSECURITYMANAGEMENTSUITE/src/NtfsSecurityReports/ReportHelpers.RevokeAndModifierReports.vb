' Writes one-row summaries of permission tasks into the ViewReport table and reads stored CAP
' search report details back from the PermissionManager database. Every method branches on
' ADConnectionManager.BackEndDatabase: the Access branch creates late-bound ADODB objects and uses
' OpenConnection and OpenRecordSet, while the other branch uses OpenDBConnectionEx and
' OpenRecordsetEx against table names with the database name as a prefix. The two report writers
' first call DeleteTableRows or ZapSQLTable on the report table with a TaskName criterion. They
' then open a recordset that returns no rows, add a single row to it and close the recordset
' before the connection. Exceptions are not rethrown; each method logs them through
' mGlob.WriteToLog, so callers get no signal that a row was not written or a lookup failed.
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports Pelvera.NTFSManager.Analyser
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSManager.Collector
Imports System.Security.AccessControl
Imports System.DirectoryServices
Imports System.Activities


Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Help for Apply Permissions, Revoke Permissions and Modifier Permissions
    ''' </summary>
    ''' <param name="lstOfEntries">Holds ApplyOnto types and its Permissions which need to modify</param>
    Public Sub AddRevokeReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As List(Of String), ByVal Applyontotype As String, ByVal Reportname As String, ByVal selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String), ByVal OrphanedSIDs As List(Of String), ByVal strACEOption As String, ByVal lstOfEntries As Dictionary(Of List(Of String), List(Of String)))
        ' Flattens the task's lists into display strings, then writes them as one ViewReport row.
        ' The connection and recordset handles and their open flags are declared outside the Try
        ' so the Catch can pass them to CloseReportObjects.
        Dim cnConnection As Object = Nothing
        Dim blnOpenConnection As Boolean = False
        Dim rsRecordSet As Object = Nothing
        Dim blnOpenRecordSet As Boolean = False
        Try
            Dim lstApplyOnTo As New List(Of String)
            Dim dtReportName As Date = Date.Now
            ' The "G" format under the invariant culture gives a short date plus long time that
            ' does not depend on the user's locale. String.Format with no arguments returns that
            ' text unchanged, so the Date column receives a string rather than a Date value.
            Dim _ReportName As String = String.Format(dtReportName.ToString("G", System.Globalization.CultureInfo.InvariantCulture))
            Dim Permissionsession As String = Nothing
            ' Joins the new permissions with ", ". Permissionsession starts as Nothing, and VB
            ' compares Nothing as equal to "", so the first item gets no leading separator:
            ' {"Read","Write"} gives "Read, Write". An empty list leaves Nothing.
            For Each permission As String In permissions
                If Permissionsession <> "" Then Permissionsession += ", "
                Permissionsession += permission
            Next
            'Need to show old permissions available for each folder also
            Dim ModifiedPermissions As String = Nothing
            ' Each entry's value list holds the account at index 0 and the existing permission
            ' text at index 1, so every value must have at least two items or the Catch takes
            ' over. Duplicates are skipped through lstApplyOnTo, which here tracks permission
            ' strings: values ("A","Read"), ("B","Read"), ("C","Full") give "Read, Full".
            For Each item As KeyValuePair(Of List(Of String), List(Of String)) In lstOfEntries
                If Not lstApplyOnTo.Contains(item.Value(1).ToString) Then
                    If ModifiedPermissions <> "" Then ModifiedPermissions += ", "
                    ModifiedPermissions += item.Value(1).ToString
                    lstApplyOnTo.Add(item.Value(1).ToString)
                End If
            Next
            ' Produces, for example, "Old Permission(s): Read, Full --> New Permission(s):
            ' Modify". With no entries, the old part is empty.
            ModifiedPermissions = "Old Permission(s): " & ModifiedPermissions & " --> New Permission(s): " & Permissionsession
            'If ACE option selected, instead of ACE type of selected permissions, Replace its value with ACE option value
            Dim acestr As String = Nothing
            ' An explicit ACE option replaces the derived type. Otherwise "Both" takes priority
            ' over "Allow", which takes priority over "Deny". A list containing none of these
            ' leaves acestr as Nothing, and that is what gets written.
            If IsNothing(strACEOption) = True Then
                If ACEtype.Contains("Both") Then
                    acestr = "Allow & Deny"
                ElseIf ACEtype.Contains("Allow") Then
                    acestr = "Allow"
                ElseIf ACEtype.Contains("Deny") Then
                    acestr = "Deny"
                End If
            Else
                acestr = strACEOption
            End If
            Dim ActActionPath As String = Nothing
            For Each selectedoption As String In selectedoptions
                ' The last character is read with Substring, so an empty option string throws and
                ' sends control to the Catch before any row is written. Options are joined with a
                ' single space after a period is ensured: {"Replaced", "Inherited."} gives
                ' "Replaced. Inherited."
                Dim str As Char = selectedoption.Substring(selectedoption.Length - 1, 1)
                If str <> "." Then
                    selectedoption += "."
                End If
                If ActActionPath <> "" Then ActActionPath += " "
                ActActionPath += selectedoption
            Next
            Dim Act_Task_Path As String = Nothing
            ' Target paths are joined with ", " in the order they were given.
            For Each Patha As String In pathlst
                If Act_Task_Path <> "" Then Act_Task_Path += ", "
                Act_Task_Path += Patha
            Next

            Dim accounts As String = Nothing
            Dim lstAccNames As New List(Of String)
            ' With no explicitly selected accounts, names are taken from index 0 of each entry and
            ' de-duplicated. Selected accounts are joined as given, with no de-duplication.
            If selectedAccountlist.Count = 0 Then
                For Each item As KeyValuePair(Of List(Of String), List(Of String)) In lstOfEntries
                    If Not lstAccNames.Contains(item.Value.Item(0).ToString) Then
                        If accounts <> "" Then accounts += ", "
                        accounts += item.Value.Item(0).ToString
                        lstAccNames.Add(item.Value.Item(0).ToString)
                    End If

                Next
            Else
                For Each Actname As String In selectedAccountlist
                    If accounts <> "" Then accounts += ", "
                    accounts += Actname
                Next
            End If

            ' Orphaned SIDs are appended after whichever account list was built, so OrphanedSIDs
            ' must not be Nothing.
            If OrphanedSIDs.Count <> 0 Then
                For Each OrphasedAcc As String In OrphanedSIDs
                    If accounts <> "" Then accounts += ", "
                    accounts += OrphasedAcc
                Next
            End If

            ' Error descriptions are concatenated directly after "Errors: " with no separator
            ' between them, so any spacing has to come from the strings themselves.
            Dim status As String = Nothing
            If IsErrorFreeStatus = True Then
                status = "Task Completed Successfully"
            Else
                status = "Task completed with the following errors." & vbNewLine
                status += "Errors: "
                For Each strItem As String In ErrorDescription
                    status += strItem
                Next
            End If
            ' The report table is cleared through the backend-specific helper before the
            ' connection used for the insert is opened. The Access path and the other path use
            ' different database-name lookups: DbName and SingleSQLDbName.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DeleteTableRows("tblViewReport", StartupModule.GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                cnConnection = CreateObject("ADODB.Connection")
                blnOpenConnection = OpenConnection(cnConnection, StartupModule.GObj_DataHandler.DbName("ViewReport"))
            Else
                ZapSQLTable("[ViewReporttblViewReport]", StartupModule.GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =ViewReport")
                blnOpenConnection = OpenDBConnectionEx(cnConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("ViewReport"))
            End If
            If blnOpenConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsRecordSet = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 returns no rows. The recordset is opened only to obtain
                    ' the table's columns so that AddNew can append a row.
                    blnOpenRecordSet = OpenRecordSet(rsRecordSet, "Select * from [tblViewReport] where 1=2", cnConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnOpenRecordSet = mGlob.OpenRecordsetEx(cnConnection, rsRecordSet, "Select * from [ViewReporttblViewReport] where 1=2")
                End If
                If blnOpenRecordSet = True Then
                    Err.Clear()
                    If (Err.Number = 0) Then
                        ' Field names must match the table's columns exactly, including the
                        ' embedded spaces in "Share Path", "Account Name", "Action Performed" and
                        ' "Task Status". Update commits the single new row.
                        rsRecordSet.AddNew()
                        rsRecordSet("TaskName") = Managertask
                        rsRecordSet("Share Path") = Act_Task_Path
                        rsRecordSet("Account Name") = accounts
                        rsRecordSet("Permissions") = ModifiedPermissions
                        rsRecordSet("AccessType") = acestr
                        rsRecordSet("ApplyOnTo") = Applyontotype
                        rsRecordSet("Action Performed") = ActActionPath
                        rsRecordSet("Date") = _ReportName
                        rsRecordSet("Task Status") = status
                        rsRecordSet.Update()
                    End If
                    ' The recordset is closed before the connection it depends on, using the close
                    ' helper that matches the backend that opened it.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsRecordSet, True)
                    Else
                        CloseRecordsetEx(rsRecordSet)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnConnection)
                Else
                    CloseDBConnectionEx(cnConnection)
                End If
            End If

        Catch ex As Exception
            ' Inside a Catch, VB fills the Err object from the exception, so Err.Number and
            ' Err.Description describe the failure. The open flags tell CloseReportObjects which
            ' handles need releasing.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "AddRevokeReport")
            CloseReportObjects(cnConnection, rsRecordSet, blnOpenConnection, blnOpenRecordSet)
        End Try
    End Sub

    ''' <summary>
    ''' help for modification rights
    ''' </summary>
    Public Sub ModifierReport(ByVal permissionsession As String, ByVal path As String, ByVal Accountname As String, ByVal Permissions As String, ByVal IsBasicPermissions As Boolean, ByVal AceType As String, ByVal Status As String, Optional ByVal Applyonto As String = "This folder, subfolders and files")
        ' Writes one ViewReport row for a modify-permissions action, storing the caller's strings
        ' unchanged. TaskName is fixed to "<Modify permissions>", and the text passed as
        ' permissionsession goes into "Action Performed". When Applyonto is omitted, its default
        ' is written.
        Dim blnOpenConnection As Boolean = False
        Dim cnConnection As Object = Nothing
        Dim rsRecordSet As Object = Nothing
        Dim blnOpenRecordSet As Boolean = False
        Dim strDescription As String = Nothing
        Try
            Dim dtReportName As Date = Date.Now
            ' Uses the same invariant-culture "G" timestamp text as AddRevokeReport, so rows from
            ' both writers share one date format.
            strDescription = String.Format(dtReportName.ToString("G", System.Globalization.CultureInfo.InvariantCulture))
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DeleteTableRows("tblViewReport", StartupModule.GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                cnConnection = CreateObject("ADODB.Connection")
                blnOpenConnection = OpenConnection(cnConnection, StartupModule.GObj_DataHandler.DbName("ViewReport"))
            Else
                ZapSQLTable("[ViewReporttblViewReport]", StartupModule.GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =ViewReport")
                blnOpenConnection = OpenDBConnectionEx(cnConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("ViewReport"))
            End If
            If blnOpenConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsRecordSet = CreateObject("ADODB.Recordset")
                    blnOpenRecordSet = OpenRecordSet(rsRecordSet, "Select * from [tblViewReport] where 1=2", cnConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnOpenRecordSet = mGlob.OpenRecordsetEx(cnConnection, rsRecordSet, "Select * from [ViewReporttblViewReport] where 1=2")
                End If

                If blnOpenRecordSet = True Then
                    Err.Clear()
                    If (Err.Number = 0) Then
                        rsRecordSet.AddNew()
                        ' The column set matches AddRevokeReport, so rows from both writers can be
                        ' shown side by side in the same report view.
                        rsRecordSet("TaskName") = "<Modify permissions>"
                        rsRecordSet("Share Path") = path
                        rsRecordSet("Account Name") = Accountname
                        rsRecordSet("Permissions") = Permissions
                        rsRecordSet("ApplyOnTo") = Applyonto
                        rsRecordSet("AccessType") = AceType
                        rsRecordSet("Action Performed") = permissionsession
                        rsRecordSet("Date") = strDescription
                        rsRecordSet("Task Status") = Status
                        rsRecordSet.Update()
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsRecordSet, True)
                    Else
                        CloseRecordsetEx(rsRecordSet)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnConnection)
                Else
                    CloseDBConnectionEx(cnConnection)
                End If
            End If
        Catch ex As Exception
            ' Only logs here; the connection and recordset are not passed to CloseReportObjects in
            ' this Catch.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ModifierReport")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a saved Apply CAP search report by TaskName and returns its ShareProfile and
    ''' Description through the ByRef arguments. The report name is inserted into the SQL text
    ''' through Quotes rather than passed as a parameter.
    ''' </summary>
    Public Sub GetReportDetailsforApplyCAP(ByVal ReportName As String, ByRef ShareProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True)
        Dim cnCAPReports As Object = Nothing
        Dim rsCAPReports As Object = Nothing
        Dim blnOpenConnection As Boolean = False
        Dim blnOpenRecordSets As Boolean = False
        Dim strType As String = String.Empty
        Dim ChkSubFolders As String = String.Empty
        Dim Applyonto As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnCAPReports = CreateObject("ADODB.Connection")
                blnOpenConnection = OpenConnection(cnCAPReports, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnOpenConnection = OpenDBConnectionEx(cnCAPReports, StartupModule.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If blnOpenConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsCAPReports = CreateObject("ADODB.Recordset")
                    ' The Access table is named tblApplyCAPSearchReports, and the other backend
                    ' uses the same table with a PermissionManager prefix.
                    blnOpenRecordSets = OpenRecordSet(rsCAPReports, "Select * from [tblApplyCAPSearchReports] where [TaskName]=" & Quotes(ReportName), cnCAPReports, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnOpenRecordSets = mGlob.OpenRecordsetEx(cnCAPReports, rsCAPReports, "Select * from [PermissionManagertblApplyCAPSearchReports] where [TaskName]=" & Quotes(ReportName))
                End If

                If blnOpenRecordSets = True Then
                    Err.Clear()
                    If (Err.Number = 0) Then
                        ' Values come from the recordset's current position, the first row
                        ' returned. If no row matches, reading a field raises an ADODB error that
                        ' the Catch logs, and the ByRef arguments keep whatever they already held.
                        Description = rsCAPReports("Description").value.ToString
                        strType = rsCAPReports("Type").value.ToString
                        ShareProfileName = rsCAPReports("ShareProfile").value.ToString
                        ' ChkSubFolders is initialised to an empty string and never assigned, so
                        ' User becomes False whenever this line runs.
                        User = IIf(ChkSubFolders = "Y", True, False)
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsCAPReports, True)
                    Else
                        CloseRecordsetEx(rsCAPReports)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnCAPReports)
                Else
                    CloseDBConnectionEx(cnCAPReports)
                End If
            End If
        Catch ex As Exception
            ' Logs under this method's name and releases whichever of the connection and recordset
            ' the flags mark as open.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetReportDetailsforApplyCAP")
            CloseReportObjects(cnCAPReports, rsCAPReports, blnOpenConnection, blnOpenRecordSets)
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as GetReportDetailsforApplyCAP but reads the Revoke CAP search report table. It
    ''' fills Description and ShareProfileName from the first matching row.
    ''' </summary>
    Public Sub GetReportDetailsforRevokeCAP(ByVal ReportName As String, ByRef ShareProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True)
        Dim cnCAPReports As Object = Nothing
        Dim rsCAPReports As Object = Nothing
        Dim blnOpenConnection As Boolean = False
        Dim blnOpenRecordSets As Boolean = False
        Dim strType As String = String.Empty
        Dim ChkSubFolders As String = String.Empty
        Dim Applyonto As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnCAPReports = CreateObject("ADODB.Connection")
                blnOpenConnection = OpenConnection(cnCAPReports, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnOpenConnection = OpenDBConnectionEx(cnCAPReports, StartupModule.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If blnOpenConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsCAPReports = CreateObject("ADODB.Recordset")
                    ' The Access table is tblRevokeCAPSearchReports, and the other backend uses
                    ' the PermissionManager-prefixed name. Only the row whose TaskName matches the
                    ' quoted report name is selected.
                    blnOpenRecordSets = OpenRecordSet(rsCAPReports, "Select * from [tblRevokeCAPSearchReports] where [TaskName]=" & Quotes(ReportName), cnCAPReports, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnOpenRecordSets = mGlob.OpenRecordsetEx(cnCAPReports, rsCAPReports, "Select * from [PermissionManagertblRevokeCAPSearchReports] where [TaskName]=" & Quotes(ReportName))
                End If

                If blnOpenRecordSets = True Then
                    Err.Clear()
                    If (Err.Number = 0) Then
                        Description = rsCAPReports("Description").value.ToString
                        strType = rsCAPReports("Type").value.ToString
                        ShareProfileName = rsCAPReports("ShareProfile").value.ToString
                        ' As in the Apply lookup, ChkSubFolders stays empty here, so User is set
                        ' to False whenever a row has been read.
                        User = IIf(ChkSubFolders = "Y", True, False)
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsCAPReports, True)
                    Else
                        CloseRecordsetEx(rsCAPReports)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnCAPReports)
                Else
                    CloseDBConnectionEx(cnCAPReports)
                End If
            End If
        Catch ex As Exception
            ' Logs the failure and closes any opened handles through CloseReportObjects, as in the
            ' Apply lookup.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetReportDetailsforRevokeCAP")
            CloseReportObjects(cnCAPReports, rsCAPReports, blnOpenConnection, blnOpenRecordSets)
        End Try
    End Sub
End Module
End Namespace
