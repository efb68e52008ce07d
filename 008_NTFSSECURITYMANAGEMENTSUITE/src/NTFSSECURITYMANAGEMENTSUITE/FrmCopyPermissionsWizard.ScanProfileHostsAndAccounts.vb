' Writes the host and account lists that the copy-permissions wizard saves for a scan profile into
' the Permission Manager database, on either a Microsoft Access or a SQL Server back end chosen by
' ADConnectionManager.BackEndDatabase. Each writer first deletes the rows already stored under its
' task name, then opens a recordset filtered by where 1=2 to get the table's columns without any
' rows, appends rows with AddNew and Update, and closes the recordset before the connection. The
' three Add routines use Try/Catch, log failures through WriteToLog and hand cleanup to
' CloseHostsForObjectEnum. The three Save routines use On Error Resume Next and so carry on past
' any failing statement. Access and SQL Server use separately named tables, the SQL Server ones
' prefixed with PermissionManager, each with its own open and close helpers from ReportHelpers.
Imports Microsoft.VisualBasic.ControlChars
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6
Imports Microsoft.VisualBasic.PowerPacks
Imports Microsoft.VisualBasic.Devices
Imports System.ServiceProcess.ServiceController
Imports Microsoft.Win32.Registry
Imports System.Linq
Imports Pelvera.NTFSManager.Collector
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    '==========================================================================
    'Routine Name  : AddHostsForPermissionsReportsInDBInteractiveScanProfile
    'Arguments     : strReportAccessType,objListOfServers,strReportID,intReportHostOption,strProfileName
    '===========================================================================
    Private Sub AddHostsForPermissionsReportsInDBInteractiveScanProfile(ByRef strReportAccessType As String, ByRef objListOfServers As List(Of String), ByVal strReportID As String, ByVal intReportHostOption As Integer, ByVal strProfileName As String)
        ' bolIsDBOpen and bolOpenRecordsetAddNewSuccess tell the Catch handler what to release:
        ' the connection only once it has opened, and the recordset only once it has opened too.
        Dim bolIsDBOpen As Boolean
        Dim recHostsForObjectEnum, conHostsForObjectEnum As Object
        Dim bolOpenRecordsetAddNewSuccess As Boolean
        Dim objServer As String
        Dim strHostName As String
        Dim strRepName As String
        Dim strServerName As String

        ' Both objects start at Nothing and both flags at False, so an exception before any open
        ' leaves CloseHostsForObjectEnum uncalled, because the handler checks bolIsDBOpen first.
        recHostsForObjectEnum = Nothing
        conHostsForObjectEnum = Nothing
        bolIsDBOpen = False
        bolOpenRecordsetAddNewSuccess = False

        Try
            ' On Access an ADODB.Connection is created here and opened on the file named by
            ' DbName, while on SQL Server OpenDBConnectionEx is handed the SingleSQLDbName value
            ' with no prior CreateObject. With any other back end neither branch runs, bolIsDBOpen
            ' stays False and the routine writes nothing.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conHostsForObjectEnum = CreateObject("ADODB.Connection")
                bolIsDBOpen = ReportHelpers.OpenConnection(conHostsForObjectEnum, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bolIsDBOpen = ReportHelpers.OpenDBConnectionEx(conHostsForObjectEnum, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            If (bolIsDBOpen = True) Then
                ' The report ID is also written to the Report Name column, so TaskName and Report
                ' Name hold the same value in these rows.
                strRepName = strReportID

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Deleting the earlier rows for this task and object type first makes a
                    ' repeated save replace the host list rather than add to it, while rows of
                    ' other object types under the same task are kept. Both values pass through
                    ' mGlob.Quotes before being joined into the SQL text.
                    conHostsForObjectEnum.Execute("Delete from [tblCopyHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportAccessType), , mGlob.adExecuteNoRecords)
                    recHostsForObjectEnum = CreateObject("ADODB.Recordset")
                    ' The filter where 1=2 is never true, so the recordset opens empty but carries
                    ' the table's columns, which AddNew needs. Forward-only with optimistic
                    ' locking is enough because rows are only appended.
                    bolOpenRecordsetAddNewSuccess = ReportHelpers.OpenRecordSet(recHostsForObjectEnum, "Select * from tblCopyHostsListForObjectEnum where 1=2", conHostsForObjectEnum, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    conHostsForObjectEnum.Execute("Delete from [PermissionManagertblCopyHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportAccessType), , mGlob.adExecuteNoRecords)

                    ' On SQL Server the empty recordset comes from mGlob.OpenRecordsetEx, which
                    ' takes the connection first and the recordset second, the reverse order of
                    ' ReportHelpers.OpenRecordSet.
                    bolOpenRecordsetAddNewSuccess = mGlob.OpenRecordsetEx(conHostsForObjectEnum, recHostsForObjectEnum, "Select * from [PermissionManagertblCopyHostsListForObjectEnum] where 1=2")
                End If

                ' If the recordset did not open, no rows are written, yet the delete above has
                ' already run and the connection is still closed below.
                If (bolOpenRecordsetAddNewSuccess = True) Then
                    ' One row is added per entry of objListOfServers, so an empty list leaves no
                    ' rows for this task and object type.
                    For Each objServer In objListOfServers
                        strServerName = Nothing
                        strHostName = objServer
                        strServerName = Mid(strHostName, InStr(strHostName, "\") + 1)

                        recHostsForObjectEnum.AddNew()
                        recHostsForObjectEnum("TaskName") = strReportID
                        ' Host Name stores the entry exactly as given, including any prefix before
                        ' a backslash.
                        recHostsForObjectEnum("Host Name") = strHostName
                        recHostsForObjectEnum("Report Name") = strRepName
                        recHostsForObjectEnum("Enum Object Type") = strReportAccessType
                        ' HostOption and ProfileName are copied unchanged into each row, so every
                        ' host saved in one call shares the same option and profile.
                        recHostsForObjectEnum("HostOption") = intReportHostOption
                        recHostsForObjectEnum("ProfileName") = strProfileName
                        recHostsForObjectEnum.Update()
                    Next
                    ' The close helper must match the back end that opened the recordset, and the
                    ' Access helper is passed True as its extra argument.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(recHostsForObjectEnum, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(recHostsForObjectEnum)
                    End If

                End If
                ' On the normal path the connection is closed here, while an exception anywhere
                ' above skips this and goes to the Catch handler.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(conHostsForObjectEnum)
                Else
                    ReportHelpers.CloseDBConnectionEx(conHostsForObjectEnum)
                End If
            End If
        Catch ex As Exception
            ' Inside a Catch block Err reflects the caught exception, so its number and
            ' description are logged with the form and routine names as the source.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddHostsForPermissionsReportsInDBInteractiveScanProfile")
            ' Cleanup runs only when the connection opened, and the recordset flag prevents a
            ' close call on a recordset that never opened.
            If bolIsDBOpen Then CloseHostsForObjectEnum(recHostsForObjectEnum, conHostsForObjectEnum, bolOpenRecordsetAddNewSuccess)
        End Try
    End Sub
    '==========================================================================
    'Routine Name  : AddAccountProfileToDBUserEnumeration
    'Arguments     : strTaskName,strAccountReportAccessType,strAccountProfileName
    '===========================================================================
    Private Sub AddAccountProfileToDBUserEnumeration(ByVal strTaskName As String, ByRef strAccountReportAccessType As String, ByVal strAccountProfileName As String)
        Dim bolIsDBOpen As Boolean
        Dim recHostsForObjectEnum, conHostsForObjectEnum As Object
        Dim bolOpenRecordsetAddNewSuccess As Boolean
        Dim strHostName, strScanProfile As String
        strHostName = String.Empty
        strScanProfile = String.Empty
        recHostsForObjectEnum = Nothing
        conHostsForObjectEnum = Nothing
        bolIsDBOpen = False
        bolOpenRecordsetAddNewSuccess = False

        Try
            ' Unlike the two host routines, any back end other than Access takes the SQL Server
            ' branch here.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conHostsForObjectEnum = CreateObject("ADODB.Connection")
                bolIsDBOpen = ReportHelpers.OpenConnection(conHostsForObjectEnum, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            Else
                bolIsDBOpen = ReportHelpers.OpenDBConnectionEx(conHostsForObjectEnum, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If


            If (bolIsDBOpen = True) Then
                ' The task name keys both the delete and the new row.
                strScanProfile = strTaskName

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Clearing the Grant host-list rows for this task and object type before
                    ' inserting means that a successful call leaves exactly one row for that pair.
                    conHostsForObjectEnum.Execute("Delete from [tblGrantHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strScanProfile) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strAccountReportAccessType), , mGlob.adExecuteNoRecords)
                    recHostsForObjectEnum = CreateObject("ADODB.Recordset")
                    ' The where 1=2 filter again yields an empty, writable recordset with the
                    ' column layout AddNew needs.
                    bolOpenRecordsetAddNewSuccess = ReportHelpers.OpenRecordSet(recHostsForObjectEnum, "Select * from tblGrantHostsListForObjectEnum where 1=2", conHostsForObjectEnum, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)

                Else
                    conHostsForObjectEnum.Execute("Delete from [PermissionManagertblGrantHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strScanProfile) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strAccountReportAccessType), , mGlob.adExecuteNoRecords)

                    bolOpenRecordsetAddNewSuccess = mGlob.OpenRecordsetEx(conHostsForObjectEnum, recHostsForObjectEnum, "Select * from [PermissionManagertblGrantHostsListForObjectEnum] where 1=2")
                End If

                If (bolOpenRecordsetAddNewSuccess = True) Then
                    ' Only one row is written: Host Name is empty and HostOption is fixed at 2, so
                    ' the row records the task, object type and account profile name without
                    ' naming any host.
                    recHostsForObjectEnum.AddNew()
                    recHostsForObjectEnum("Host Name") = String.Empty
                    recHostsForObjectEnum("TaskName") = strScanProfile
                    recHostsForObjectEnum("Enum Object Type") = strAccountReportAccessType
                    recHostsForObjectEnum("HostOption") = 2
                    recHostsForObjectEnum("ProfileName") = strAccountProfileName
                    recHostsForObjectEnum.Update()
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(recHostsForObjectEnum, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(recHostsForObjectEnum)
                    End If
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(conHostsForObjectEnum)
                Else
                    ReportHelpers.CloseDBConnectionEx(conHostsForObjectEnum)
                End If
            End If
        Catch ex As Exception
            ' Failures are logged under this routine's name, and the same cleanup helper releases
            ' whatever was opened.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddAccountProfileToDBUserEnumeration")
            If bolIsDBOpen Then CloseHostsForObjectEnum(recHostsForObjectEnum, conHostsForObjectEnum, bolOpenRecordsetAddNewSuccess)
        End Try
    End Sub

    ''' <summary>
    ''' Saves every item of a ListView as an account row in tblCopyAccountsList of the Access
    ''' database named by strDBName, replacing the rows already stored for strTaskName.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileCopy(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        ' On Error Resume Next skips any failing statement and continues with the next one, so a
        ' failed open, AddNew or field assignment neither stops the loop nor reaches the caller.
        On Error Resume Next
        Dim intListCount As Short
        Dim conUserHostsList As Object
        Dim recUserHostsList As Object
        Dim strDomainName As String

        ' The delete runs through ReportHelpers.DeleteTableRows before this routine opens its own
        ' connection, so the old rows are removed even when the insert below cannot start.
        ReportHelpers.DeleteTableRows("tblCopyAccountsList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

        conUserHostsList = CreateObject("ADODB.Connection")
        If ReportHelpers.OpenConnection(conUserHostsList, strDBName) Then
            recUserHostsList = CreateObject("ADODB.Recordset")
            ' The where 1=2 filter gives an empty recordset to append to.
            If ReportHelpers.OpenRecordSet(recUserHostsList, "Select * from [tblCopyAccountsList] " & "where 1=2", conUserHostsList, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then
                ' The counter runs from 0 to Count - 1, so an empty ListView writes no rows but
                ' the earlier rows stay deleted.
                For intListCount = 0 To objListView.Items.Count - 1 Step 1
                    'Add to List
                    recUserHostsList.AddNew()
                    ' TaskName is assigned only when mGlob.ISEmpty reports the trimmed task name
                    ' as not empty; otherwise that field is left unassigned in the new row.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then recUserHostsList("TaskName").Value = strTaskName
                    strDomainName = String.Empty
                    ' The server or domain value comes from the Tag of the item's second column,
                    ' converted with CStr, rather than from that column's text.
                    strDomainName = CStr(objListView.Items(intListCount).SubItems(1).Tag)

                    ' A leading double backslash is removed, so \\SRV01 is stored as SRV01, while
                    ' values without one are stored unchanged.
                    If Not String.IsNullOrEmpty(strDomainName) Then
                        If strDomainName.StartsWith("\\") = True Then
                            strDomainName = strDomainName.Remove(0, 2)
                        End If
                    End If
                    recUserHostsList("ServerName").Value = strDomainName
                    ' Account Name is the item's main text.
                    recUserHostsList("Account Name").Value = objListView.Items(intListCount).Text
                    recUserHostsList("ReportID").Value = strReportID
                    recUserHostsList.Update()

                Next
                ' The recordset is closed before the connection, the same order the host routines
                ' use.
                ReportHelpers.CloseRecordset(recUserHostsList, True)
            End If
            ReportHelpers.CloseConnection(conUserHostsList)
        End If
    End Sub

    ''' <summary>
    ''' Performs the same save as the ListView overload, but over the checked items collection.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileCopy(ByRef objListView As ListView.CheckedListViewItemCollection, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        On Error Resume Next
        Dim intListCount As Short
        Dim conUserHostsList As Object
        Dim recUserHostsList As Object
        Dim strDomainName As String

        ReportHelpers.DeleteTableRows("tblCopyAccountsList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

        conUserHostsList = CreateObject("ADODB.Connection")
        If ReportHelpers.OpenConnection(conUserHostsList, strDBName) Then
            recUserHostsList = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenRecordSet(recUserHostsList, "Select * from [tblCopyAccountsList] " & "where 1=2", conUserHostsList, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then
                ' Count and Item cover only the checked items, so unchecked items are not saved.
                For intListCount = 0 To objListView.Count - 1 Step 1
                    'Add to List
                    recUserHostsList.AddNew()
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then recUserHostsList("TaskName").Value = strTaskName
                    strDomainName = String.Empty
                    ' The server value here is the checked item's own text, the same text later
                    ' stored as Account Name; for an item \\SRV01, ServerName gets SRV01 while
                    ' Account Name keeps \\SRV01.
                    strDomainName = CStr(objListView.Item(intListCount).Text)

                    If Not String.IsNullOrEmpty(strDomainName) Then
                        If strDomainName.StartsWith("\\") = True Then
                            strDomainName = strDomainName.Remove(0, 2)
                        End If
                    End If
                    recUserHostsList("ServerName").Value = strDomainName
                    recUserHostsList("Account Name").Value = objListView.Item(intListCount).Text
                    recUserHostsList("ReportID").Value = strReportID
                    recUserHostsList.Update()
                Next
                ReportHelpers.CloseRecordset(recUserHostsList, True)
            End If
            ReportHelpers.CloseConnection(conUserHostsList)
        End If
    End Sub

    ''' <summary>
    ''' Performs the SQL Server form of the checked-items save, writing to
    ''' PermissionManagertblCopyAccountsList through the Ex helpers.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQLCopy(ByRef objListView As ListView.CheckedListViewItemCollection, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        On Error Resume Next
        Dim intListCount As Short
        Dim conUserHostsList As Object
        Dim recUserHostsList As Object
        Dim strDomainName As String

        ' ZapSQLTable removes this task's rows before any connection is opened here, as
        ' DeleteTableRows does in the Access overloads.
        ReportHelpers.ZapSQLTable("[PermissionManagertblCopyAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

        ' As in the other SQL Server branches, no CreateObject comes before this call, and
        ' OpenDBConnectionEx receives the unassigned connection variable.
        If ReportHelpers.OpenDBConnectionEx(conUserHostsList, strDBName) Then
            If mGlob.OpenRecordsetEx(conUserHostsList, recUserHostsList, "Select * from [PermissionManagertblCopyAccountsList] " & "where 1=2") Then
                For intListCount = 0 To objListView.Count - 1 Step 1
                    'Add to List
                    recUserHostsList.AddNew()
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then recUserHostsList("TaskName").Value = strTaskName
                    strDomainName = String.Empty
                    ' As in the Access checked-items overload, ServerName is the item text with
                    ' any leading double backslash removed, and Account Name is the full text.
                    strDomainName = CStr(objListView.Item(intListCount).Text)

                    If Not String.IsNullOrEmpty(strDomainName) Then
                        If strDomainName.StartsWith("\\") = True Then
                            strDomainName = strDomainName.Remove(0, 2)
                        End If
                    End If
                    recUserHostsList("ServerName").Value = strDomainName
                    recUserHostsList("Account Name").Value = objListView.Item(intListCount).Text
                    recUserHostsList("ReportID").Value = strReportID
                    recUserHostsList.Update()
                Next
                ReportHelpers.CloseRecordsetEx(recUserHostsList)
            End If
            ReportHelpers.CloseDBConnectionEx(conUserHostsList)
        End If
        ' Only the recordset variable is cleared at the end, and the connection variable is left
        ' as CloseDBConnectionEx left it.
        recUserHostsList = Nothing
    End Sub

    '==========================================================================
    'Routine Name  : AddServersForPermissionsReportsInDBInteractive
    'Arguments     : objListOfServers,strReportAccessType,strReportID,intReportHostOption,strProfileName
    '===========================================================================
    Private Sub AddServersForPermissionsReportsInDBInteractive(ByRef objListOfServers As String, ByRef strReportAccessType As String, ByVal strReportID As String, ByVal intReportHostOption As Integer, ByVal strProfileName As String)
        Dim bolIsDBOpen As Boolean
        Dim recHostsForObjectEnum, conHostsForObjectEnum As Object
        Dim bolOpenRecordsetAddNewSuccess As Boolean
        Dim strHostName As String
        Dim strScanProfile As String
        strHostName = String.Empty
        strScanProfile = String.Empty
        recHostsForObjectEnum = Nothing
        conHostsForObjectEnum = Nothing
        bolIsDBOpen = False
        bolOpenRecordsetAddNewSuccess = False

        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conHostsForObjectEnum = CreateObject("ADODB.Connection")
                bolIsDBOpen = ReportHelpers.OpenConnection(conHostsForObjectEnum, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bolIsDBOpen = ReportHelpers.OpenDBConnectionEx(conHostsForObjectEnum, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If (bolIsDBOpen = True) Then
                ' strScanProfile is a copy of the report ID, used for Report Name and as the
                ' profile key passed to SavePermissionReportHostInputOption.
                strScanProfile = strReportID
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ' Uses the same replace-then-insert pattern, on the same Copy host tables, as
                    ' the list-based routine above.
                    conHostsForObjectEnum.Execute("Delete from [tblCopyHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportAccessType), , mGlob.adExecuteNoRecords)

                    recHostsForObjectEnum = CreateObject("ADODB.Recordset")
                    bolOpenRecordsetAddNewSuccess = ReportHelpers.OpenRecordSet(recHostsForObjectEnum, "Select * from tblCopyHostsListForObjectEnum where 1=2", conHostsForObjectEnum, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    conHostsForObjectEnum.Execute("Delete from [PermissionManagertblCopyHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportAccessType), , mGlob.adExecuteNoRecords)
                    bolOpenRecordsetAddNewSuccess = mGlob.OpenRecordsetEx(conHostsForObjectEnum, recHostsForObjectEnum, "Select * from [PermissionManagertblCopyHostsListForObjectEnum] where 1=2")
                End If

                If (bolOpenRecordsetAddNewSuccess = True) Then
                    ' The whole string goes into Host Name unchanged and is not split.
                    strHostName = objListOfServers

                    recHostsForObjectEnum.AddNew()
                    recHostsForObjectEnum("TaskName") = strReportID
                    recHostsForObjectEnum("Host Name") = strHostName
                    recHostsForObjectEnum("Report Name") = strScanProfile
                    recHostsForObjectEnum("Enum Object Type") = strReportAccessType
                    recHostsForObjectEnum("HostOption") = intReportHostOption
                    recHostsForObjectEnum("ProfileName") = strProfileName
                    recHostsForObjectEnum.Update()
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(recHostsForObjectEnum, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(recHostsForObjectEnum)
                    End If
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(conHostsForObjectEnum)
                Else
                    ReportHelpers.CloseDBConnectionEx(conHostsForObjectEnum)
                End If
                ' After the connection closes, the host input option for this scan profile is
                ' saved as HostInputOptionFromNetwork, with the report ID as the last argument.
                ' This runs whenever the connection opened, even if the recordset did not, and is
                ' skipped when an exception occurred earlier in the block.
                Call ReportHelpers.SavePermissionReportHostInputOption(strScanProfile, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, vbNullString, 0, True, strReportID)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddServersForPermissionsReportsInDBInteractive")
            If bolIsDBOpen Then CloseHostsForObjectEnum(recHostsForObjectEnum, conHostsForObjectEnum, bolOpenRecordsetAddNewSuccess)
        End Try
    End Sub

    ''' <summary>
    ''' Serves as the shared cleanup for the Catch handlers of the three Add routines: it closes the
    ''' recordset only when bolRecordsetOpen is True, then the connection, using the helpers that
    ''' match the back end.
    ''' </summary>
    Private Sub CloseHostsForObjectEnum(ByRef recHostsForObjectEnum As Object, ByRef conHostsForObjectEnum As Object, ByVal bolRecordsetOpen As Boolean)
        ' Any exception during cleanup is swallowed, so a handler that calls this does not throw
        ' again, including when the normal path had already closed an object before the failure.
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If bolRecordsetOpen Then ReportHelpers.CloseRecordset(recHostsForObjectEnum, True)
                ReportHelpers.CloseConnection(conHostsForObjectEnum)
            Else
                If bolRecordsetOpen Then ReportHelpers.CloseRecordsetEx(recHostsForObjectEnum)
                ReportHelpers.CloseDBConnectionEx(conHostsForObjectEnum)
            End If
        Catch
        End Try
    End Sub
End Class
End Namespace
