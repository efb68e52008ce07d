' Stores the hosts chosen for permission reports and scan profiles in the
' tblHostsListForObjectEnum table, and reads computer and domain lists from a scan profile. Each
' writer connects to either an Access or a SQL Server back end. For each report it deletes the
' stored rows that match the report and the enumeration object type, then adds one row per host
' through an empty recordset, so each call replaces the stored host list. Connection and recordset
' flags are cleared as soon as each is closed, so the catch handler closes only what is still
' open. The two profile readers build a new scan profile object, initialise it, and return False
' if anything fails.
Imports Pelvera.NTFSSuite.DomainScanner.Collector
Imports VB = Microsoft.VisualBasic
Imports NtfsSecurityReports
Imports NtfsSecurityReports.StartupModule
Imports Pelvera.NTFSManager.Collector
Imports System.Security.Principal
Imports Pelvera.ReportServices.PDFReportWriter
Imports Pelvera.ReportServices.CustomReportWriter
Imports Pelvera.ReportServices.XMLReportWriter
Imports NTFSSecurityManagementSuiteCommon
Imports PDFReportWriter = Pelvera.ReportServices.PDFReportWriter
Imports Pelvera.NTFSManager.Analyser
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports NTFSSuiteDomainScanner
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes every host node of objHostTree against every report node of objReportTree in the
    ''' TempScheduleInfo database, then marks each report as taking its hosts from the network. Both
    ''' trees are late-bound, so they only need a Nodes collection whose items expose Name.
    ''' </summary>
    Private Sub AddHostsForPermissionsReportsInDB(ByRef objReportTree As Object, ByRef objHostTree As Object, ByRef strEnumObjectType As String)
        Dim blnConnected As Boolean
        Dim intReport, intHost As Short
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnRsOpened As Boolean
        Dim strHostName As String
        Dim strReportName As String = String.Empty
        blnConnected = False
        blnRsOpened = False
        Dim strTableRes As String = String.Empty
        Dim strServerName As String
        Try
            ' The back end decides how the connection is opened. Any other back-end value leaves
            ' blnConnected False, and the method then does nothing.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                blnConnected = ReportHelpers.OpenConnection(objConn, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Only the SQL Server path fills strTableRes. For Access it stays empty, so the
                ' bracketed table names below hold only the GetSQLTablesName prefix and the table
                ' name.
                blnConnected = ReportHelpers.OpenDBConnectionEx(objConn, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                strTableRes = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If
            If blnConnected Then
                ' An empty report tree gives a loop from 0 to -1, which runs zero times. No rows
                ' are deleted or written, and no input options are saved.
                For intReport = 0 To objReportTree.Nodes.Count - 1
                    strReportName = objReportTree.Nodes(intReport).name
                    ' Clears this report's earlier hosts for this object type before the inserts,
                    ' so saving again replaces the list instead of adding to it. Rows stored for
                    ' other object types of the same report are kept.
                    objConn.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTableRes & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        objRs = CreateObject("ADODB.Recordset")
                        ' The condition 1=2 matches no rows, so the recordset opens empty. It
                        ' gives an updatable set of columns for AddNew without reading existing
                        ' data.
                        blnRsOpened = ReportHelpers.OpenRecordSet(objRs, "Select * from tblHostsListForObjectEnum where 1=2", objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        blnRsOpened = mGlob.OpenRecordsetEx(objConn, objRs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTableRes & "tblHostsListForObjectEnum] where 1=2")
                    End If
                    If blnRsOpened Then
                        ' Host names are written exactly as the node names appear. Duplicate nodes
                        ' produce duplicate rows, because nothing here removes them.
                        For intHost = 0 To objHostTree.Nodes.Count - 1
                            strServerName = Nothing
                            strHostName = objHostTree.Nodes(intHost).Name
                            strServerName = Mid(strHostName, InStr(strHostName, "\") + 1)
                            ' Each host is committed by its own AddNew/Update pair. With 2 report
                            ' nodes and 3 host nodes, the table ends with 6 new rows: 3 per
                            ' report, each tagged with strEnumObjectType.
                            objRs.AddNew()
                            objRs("Host Name") = strHostName
                            objRs("Report Name") = strReportName
                            objRs("Enum Object Type") = strEnumObjectType
                            objRs.Update()
                        Next
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ReportHelpers.CloseRecordset(objRs, True)
                        Else
                            ReportHelpers.CloseRecordsetEx(objRs)
                        End If
                        ' Clearing the flag after closing keeps the catch block from closing this
                        ' recordset a second time if a later report or the save step fails.
                        blnRsOpened = False
                    End If
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConn)
                End If
                ' The connection is closed before the input options are saved. Clearing the flag
                ' means an error in that save step does not lead to a second close in the handler.
                blnConnected = False
                ' The input option is saved for every report node in the tree.
                For intReport = 0 To objReportTree.Nodes.Count - 1
                    ' Each call records the network as the host source, with empty strings for the
                    ' other option values.
                    ReportHelpers.SaveReportHostInputOption(objReportTree.Nodes(intReport).name, vbNullString, True, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, vbNullString, vbNullString)
                Next
            End If
        Catch ex As Exception
            ' The error is logged first. Then only the resources whose flags are still True are
            ' released, using the close routine that matches the back end that opened them.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddHostsForPermissionsReportsInDB")
            If blnRsOpened Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRs)
                End If
            End If
            If blnConnected Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConn)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same delete-then-insert flow as the tree-based writer, but the hosts come from lstHosts.
    ''' This method does not save a host input option afterwards.
    ''' </summary>
    Private Sub AddHostsForScanProfileInDB(ByRef objReportTree As Object, ByRef strEnumObjectType As String, ByRef lstHosts As List(Of String))
        Dim blnConnected As Boolean
        Dim intReport As Short
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        blnConnected = False
        Dim blnRsOpened As Boolean = False
        Dim strHostName, strReportName As String
        Dim strTableRes As String = String.Empty
        Dim strServerName, strHostItem As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                blnConnected = ReportHelpers.OpenConnection(objConn, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnConnected = ReportHelpers.OpenDBConnectionEx(objConn, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                strTableRes = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If
            If blnConnected Then
                ' A zero node count again skips every delete and insert, and the connection is
                ' simply closed.
                For intReport = 0 To objReportTree.Nodes.Count - 1
                    strReportName = objReportTree.Nodes(intReport).name
                    objConn.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTableRes & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        objRs = CreateObject("ADODB.Recordset")
                        blnRsOpened = ReportHelpers.OpenRecordSet(objRs, "Select * from tblHostsListForObjectEnum where 1=2", objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        blnRsOpened = mGlob.OpenRecordsetEx(objConn, objRs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTableRes & "tblHostsListForObjectEnum] where 1=2")
                    End If
                    If blnRsOpened Then
                        ' Every report receives the whole list. With 2 report nodes and lstHosts
                        ' holding 3 names, 6 rows are added. An empty list still deletes each
                        ' report's old rows and leaves none in their place.
                        For Each strHostItem In lstHosts
                            strServerName = Nothing
                            strHostName = strHostItem
                            strServerName = Mid(strHostName, InStr(strHostName, "\") + 1)
                            objRs.AddNew()
                            objRs("Host Name") = strHostName
                            objRs("Report Name") = strReportName
                            objRs("Enum Object Type") = strEnumObjectType
                            objRs.Update()
                        Next
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ReportHelpers.CloseRecordset(objRs, True)
                        Else
                            ReportHelpers.CloseRecordsetEx(objRs)
                        End If
                        ' Resetting the flag here means the handler only closes a recordset that
                        ' was left open by an exception inside the insert loop.
                        blnRsOpened = False
                    End If
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConn)
                End If
                ' Cleared after the normal close so that the catch path cannot close the same
                ' connection twice.
                blnConnected = False
            End If
        Catch ex As Exception
            ' Logs under its own routine label, then closes whatever the flags still show as open.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddHostsForPermissionsReportsInDB_ScanProfile")
            If blnRsOpened Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRs)
                End If
            End If
            If blnConnected Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConn)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scan profile initialises and reports success in reading its
    ''' computer list for the given profile and domain. varComputerList and varEntriesRead are
    ''' filled by GetProfileComputerList and are passed back to the caller by reference.
    ''' </summary>
    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean
        On Error GoTo L1
        Dim blnResult As Boolean = False
        Dim objScanProfile As New NTFSSuiteDomainScanner.ScanProfile
        With objScanProfile
            ' Initialize receives the current path, the error log path and an empty string. If it
            ' returns False, no list is read and blnResult stays False.
            If .Initialize(mGlob.CurrentPath(Nothing, True), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), "") Then
                blnResult = objScanProfile.GetProfileComputerList(strProfileName, strDomainName, varComputerList, varEntriesRead)
            End If
        End With
' Normal completion and the error path both come through here, so the profile object is always
' released before the result is returned.
L0:
        objScanProfile = Nothing
        GetComputerListForScanProfile = blnResult
        Exit Function
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "GetComputerListForScanProfile")
        ' Resume L0 clears the error and continues at the shared exit. Unless
        ' GetProfileComputerList had already returned True, the function returns False.
        Resume L0
    End Function

    ''' <summary>
    ''' Works like the computer-list reader but asks the profile for its domain list. It returns
    ''' False when initialisation fails or any error is raised.
    ''' </summary>
    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
        On Error GoTo L1
        Dim blnResult As Boolean = False
        Dim objScanProfile As New NTFSSuiteDomainScanner.ScanProfile
        With objScanProfile
            ' Same initialisation as above, so a profile that cannot be initialised gives False
            ' without any list being read.
            If .Initialize(mGlob.CurrentPath(Nothing, True), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), "") Then
                blnResult = objScanProfile.GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)
            End If
        End With
L0:
        objScanProfile = Nothing
        GetDomainListForScanProfile = blnResult
        Exit Function
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "GetDomainListForScanProfile")
        ' After logging, execution returns to the cleanup label with whatever value blnResult
        ' held.
        Resume L0
    End Function

    ''' <summary>
    ''' Stores the host tree for the single report named strReport, writing to the Reports database
    ''' or, for a search report, to the Power Search database. Afterwards it saves the report's host
    ''' input option.
    ''' </summary>
    Private Sub AddServerForPermissionsReportInDBInteractive(ByRef objHostTree As Object, ByRef strEnumObjectType As String, ByVal strReport As String)
        Dim blnConnected As Boolean
        Dim intHost As Short
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnRsOpened As Boolean
        Dim strHostName As String
        Dim strReportName As String = String.Empty
        blnConnected = False
        blnRsOpened = False
        Dim strTableRes As String = String.Empty
        Dim strServerName As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                ' gobjReportInfo.IsSearchReport picks the database on both back ends. Its
                ' TempReportName is used below as the key for search tasks.
                If Not gobjReportInfo.IsSearchReport Then
                    blnConnected = ReportHelpers.OpenConnection(objConn, StartupModule.GObj_DataHandler.DbName("Reports"))
                Else
                    blnConnected = ReportHelpers.OpenConnection(objConn, StartupModule.GObj_DataHandler.DbName("Power Search"))
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If Not gobjReportInfo.IsSearchReport Then
                    blnConnected = ReportHelpers.OpenDBConnectionEx(objConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Reports"))
                    strTableRes = StartupModule.GObj_DataHandler.GetTableResName("Reports")
                Else
                    blnConnected = ReportHelpers.OpenDBConnectionEx(objConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                    strTableRes = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
                End If
            End If
            If blnConnected Then
                strReportName = strReport
                ' Normal reports are cleared by Report Name. Search reports are cleared by
                ' TaskName equal to TempReportName, so other search tasks that share the report
                ' name keep their rows.
                If Not gobjReportInfo.IsSearchReport Then
                    objConn.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTableRes & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)
                Else
                    objConn.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTableRes & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRs = CreateObject("ADODB.Recordset")
                    ' Unlike the two writers above, the Access path here also uses the bracketed,
                    ' prefixed table name.
                    blnRsOpened = ReportHelpers.OpenRecordSet(objRs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTableRes & "tblHostsListForObjectEnum] where 1=2", objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnRsOpened = mGlob.OpenRecordsetEx(objConn, objRs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTableRes & "tblHostsListForObjectEnum] where 1=2")
                End If
                If blnRsOpened Then
                    For intHost = 0 To objHostTree.Nodes.Count - 1
                        strServerName = Nothing
                        strHostName = objHostTree.Nodes(intHost).Name
                        strServerName = Mid(strHostName, InStr(strHostName, "\") + 1)
                        objRs.AddNew()
                        ' Only search reports fill TaskName, which keeps the inserted rows under
                        ' the same key that the delete above used.
                        If gobjReportInfo.IsSearchReport Then
                            objRs("TaskName") = gobjReportInfo.TempReportName
                        End If
                        objRs("Host Name") = strHostName
                        objRs("Report Name") = strReportName
                        objRs("Enum Object Type") = strEnumObjectType
                        objRs.Update()
                    Next
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRs, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRs)
                    End If
                    blnRsOpened = False
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConn)
                End If
                blnConnected = False
                ' Called only after a successful connection. It passes the search flag and
                ' temporary name, so the option is saved against the same report or task as the
                ' host rows.
                ReportHelpers.SavePermissionReportHostInputOption(strReportName, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, vbNullString, vbNullString, 0, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
            End If
        Catch ex As Exception
            ' Logs the failure, then releases any recordset or connection whose flag shows it is
            ' still open.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddServerForPermissreportindb_interactive")
            If blnRsOpened Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRs)
                End If
            End If
            If blnConnected Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConn)
                End If
            End If
        End Try
    End Sub

    End Class
End Namespace
