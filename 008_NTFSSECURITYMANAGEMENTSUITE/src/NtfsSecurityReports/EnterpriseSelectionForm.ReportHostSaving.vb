' Saves the hosts chosen on the enterprise selection form into the tblHostsListForObjectEnum
' table, and reads domain and computer lists from scan profiles. The back end (Access or SQL
' Server) comes from ADConnectionManager.BackEndDatabase, and each save method follows the same
' order. It opens a connection, deletes the existing rows for the report and object type, and
' opens an empty recordset used only for inserts. It then adds one row per host, closes the
' recordset before the connection, and in two methods records the host input option. The two
' profile functions wrap ScanProfile, log any error and return False in that case.
#Region "   Import NameSpace "
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports NTFSSuiteDomainScanner
#End Region
Namespace NtfsSecurityReports
Partial Friend Class EnterpriseSelectionForm
    Inherits Form

    ''' <summary>
    ''' For each node in tvwSrc, whose Name is the report name, replaces that report's rows for
    ''' strObjectType with one row per node in tvwTgt. For example, 2 source nodes and 3 target
    ''' nodes give 6 rows.
    ''' </summary>
    Private Sub SaveReportHostOptions(ByRef tvwSrc As Object, ByRef tvwTgt As Object, ByRef strObjectType As String)
        Dim blnOpen As Boolean
        Dim iCount As Short
        Dim intTgtNodeIndex As Short
        Dim cnHostsList As Object = Nothing
        Dim rsHostsList As Object = Nothing
        Dim blnCreate As Boolean
        Dim strHostName As String
        Dim strReportName As String = String.Empty
        Dim strTargetHost As String

        blnOpen = False
        blnCreate = False
        Dim strTableListPrefix As String = String.Empty
        ' Only Access and SQL Server open a connection; any other back end leaves blnOpen False
        ' and the method does nothing. strTableListPrefix is only filled for SQL Server and stays
        ' empty for Access.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cnHostsList = CreateObject("ADODB.Connection")
            blnOpen = ReportHelpers.OpenConnection(cnHostsList, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnOpen = ReportHelpers.OpenDBConnectionEx(cnHostsList, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableListPrefix = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If blnOpen = True Then
            ' With no source nodes the upper bound is -1 and the loop body is skipped. A count
            ' above the Short range makes CShort raise an overflow, and there is no error handler
            ' here.
            For iCount = 0 To CShort(tvwSrc.Nodes.Count - 1)
                With tvwSrc.Nodes(iCount)
                    strReportName = .Name

                    ' Deleting before inserting makes a repeated save replace the report's hosts
                    ' instead of duplicating them. Report name and object type are put into the
                    ' SQL through mGlob.Quotes.
                    cnHostsList.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTableListPrefix & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strObjectType), , adExecuteNoRecords)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        rsHostsList = CreateObject("ADODB.Recordset")
                        ' The condition 1=2 matches no rows, so this opens an empty,
                        ' optimistically locked recordset that exposes the table's columns for
                        ' AddNew. This Access query names the table without the GetSQLTablesName
                        ' and prefix parts that the delete uses.
                        blnCreate = ReportHelpers.OpenRecordSet(rsHostsList, "Select * from tblHostsListForObjectEnum where 1=2", cnHostsList, _
                                                                                ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)

                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        blnCreate = mGlob.OpenRecordsetEx(cnHostsList, rsHostsList, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTableListPrefix & "tblHostsListForObjectEnum] where 1=2")
                    End If

                End With
                ' If the recordset could not be opened, this report gets no rows, but its old rows
                ' have already been deleted.
                If blnCreate = True Then
                    For intTgtNodeIndex = 0 To CShort(tvwTgt.Nodes.Count - 1)
                        strTargetHost = Nothing
                        With tvwTgt.Nodes(intTgtNodeIndex)
                            strHostName = .Name
                            ' Takes the text after the first backslash, so "DOM\PC1" gives "PC1".
                            ' With no backslash, InStr returns 0 and the whole name is kept. The
                            ' row below stores the full strHostName.
                            strTargetHost = Mid(strHostName, InStr(strHostName, "\") + 1)
                            ' Each AddNew/Update pair writes one row: the full host name, the
                            ' current report name and the object type.
                            rsHostsList.AddNew()
                            rsHostsList("Host Name") = strHostName
                            rsHostsList("Report Name") = strReportName
                            rsHostsList("Enum Object Type") = strObjectType
                            rsHostsList.Update()
                        End With
                    Next
                    ' The recordset is closed with the helper that matches how it was opened. A
                    ' new one is opened for the next report.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(rsHostsList, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(rsHostsList)
                    End If
                End If
            Next

            ' The connection is closed only after every source node has been processed.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cnHostsList)
            Else
                ReportHelpers.CloseDBConnectionEx(cnHostsList)
            End If
            Dim stSaveQuery As String = Nothing
            ' Called once, after the loop, so the network host input option is recorded under the
            ' last source node's name. It is String.Empty if tvwSrc had no nodes.
            ReportHelpers.SaveReportHostInputOption(strReportName, stSaveQuery, True, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, 0)
        End If
    End Sub

    ''' <summary>
    ''' Same delete-then-insert scheme as SaveReportHostOptions, but the hosts come from lstHosts
    ''' and no host input option is saved. Each report in tvwSrc gets lstHosts.Count rows, and
    ''' duplicate entries in the list give duplicate rows.
    ''' </summary>
    Private Sub WriteReportHostList(ByRef tvwSrc As Object, ByRef strObjectType As String, ByRef lstHosts As System.Collections.Generic.List(Of String))
        Dim blnOpen As Boolean
        Dim iCount As Short
        Dim cnHostsList As Object = Nothing
        Dim rsHostsList As Object = Nothing
        blnOpen = False
        Dim blnCreate As Boolean = False
        Dim strHostName As String
        Dim strReportName As String
        Dim strTableListPrefix As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cnHostsList = CreateObject("ADODB.Connection")
            blnOpen = ReportHelpers.OpenConnection(cnHostsList, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnOpen = ReportHelpers.OpenDBConnectionEx(cnHostsList, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableListPrefix = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        Dim strTargetHost As String
        Dim strListItem As String
        If blnOpen = True Then
            With tvwSrc
                For iCount = 0 To CShort(.Nodes.Count - 1)
                    strReportName = .Nodes(iCount).Name

                    ' Old rows for this report and object type are removed before the new host
                    ' rows are added.
                    cnHostsList.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTableListPrefix & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strObjectType), , adExecuteNoRecords)

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        rsHostsList = CreateObject("ADODB.Recordset")
                        blnCreate = ReportHelpers.OpenRecordSet(rsHostsList, "Select * from tblHostsListForObjectEnum where 1=2", cnHostsList, _
                                                                                ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                        blnCreate = mGlob.OpenRecordsetEx(cnHostsList, rsHostsList, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTableListPrefix & "tblHostsListForObjectEnum] where 1=2")

                    End If
                    ' When the recordset failed to open, the report's rows stay deleted and the
                    ' loop moves to the next report.
                    If blnCreate = True Then

                        ' lstHosts must not be Nothing, since For Each over Nothing raises an
                        ' error that nothing here catches.
                        For Each strListItem In lstHosts
                            strTargetHost = Nothing
                            strHostName = strListItem
                            ' Yields the part after the first backslash, or the whole string when
                            ' there is none. The row below stores strListItem unchanged.
                            strTargetHost = Mid(strHostName, InStr(strHostName, "\") + 1)

                            rsHostsList.AddNew()
                            rsHostsList("Host Name") = strHostName
                            rsHostsList("Report Name") = strReportName
                            rsHostsList("Enum Object Type") = strObjectType
                            rsHostsList.Update()
                        Next

                        ' Closed inside the report loop, so each report opens and fills its own
                        ' empty recordset.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ReportHelpers.CloseRecordset(rsHostsList, True)
                        Else
                            ReportHelpers.CloseRecordsetEx(rsHostsList)
                        End If
                    End If
                Next

            End With
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cnHostsList)
            Else
                ReportHelpers.CloseDBConnectionEx(cnHostsList)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Fills varComputerList and varEntriesRead through ScanProfile.GetProfileComputerList for the
    ''' given profile and domain. Returns False when Initialize fails or any error occurs, and the
    ''' error is then written to the log.
    ''' </summary>
    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean
        On Error GoTo L1
        Dim blnResult As Boolean = False
        Dim objScanProfile As New ScanProfile

        With objScanProfile
            ' Initialize receives the current path and the full path of the error log file. The
            ' profile is only queried when it returns True.
            If .Initialize(mGlob.CurrentPath(Nothing, True), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), "") Then
                blnResult = objScanProfile.GetProfileComputerList(strProfileName, strDomainName, varComputerList, varEntriesRead)
            End If
        End With
' Shared exit for both the normal path and the error path, so the result is always taken from
' blnResult.
L0:
        objScanProfile = Nothing
        GetComputerListForScanProfile = blnResult
        Exit Function
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "GetComputerListForScanProfile")
        ' Resume clears the error and jumps to the common exit, which returns whatever blnResult
        ' held, normally False.
        Resume L0
    End Function

    ''' <summary>
    ''' Same pattern as GetComputerListForScanProfile, but returns the profile's domain list and
    ''' count through the ByRef arguments.
    ''' </summary>
    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
        On Error GoTo L1
        Dim blnResult As Boolean = False
        Dim objScanProfile As New ScanProfile

        With objScanProfile
            If .Initialize(mGlob.CurrentPath(Nothing, True), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), "") Then
                blnResult = objScanProfile.GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)
            End If
        End With
L0:
        objScanProfile = Nothing
        GetDomainListForScanProfile = blnResult
        Exit Function
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "GetDomainListForScanProfile")
        Resume L0
    End Function

    ''' <summary>
    ''' Replaces the hosts of a single report, strObjName, with one row per node in tvwSrc.
    ''' gobjReportInfo.IsSearchReport selects the "Reports" or "Power Search" database, and also
    ''' selects how old rows are matched and whether TaskName is filled.
    ''' </summary>
    Private Sub SavePermissionReportHosts(ByRef tvwSrc As Object, ByRef strObjectType As String, ByVal strObjName As String)
        Dim blnOpen As Boolean
        Dim iCount As Short
        Dim cnHostsList As Object = Nothing
        Dim rsHostsList As Object = Nothing
        Dim blnCreate As Boolean
        Dim strHostName As String
        Dim strReportName As String = String.Empty
        Dim strTargetHost As String

        blnOpen = False
        blnCreate = False
        Dim strTableListPrefix As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cnHostsList = CreateObject("ADODB.Connection")

            ' The Access branch opens the database file for the chosen report kind. The SQL Server
            ' branch below also picks the matching table prefix.
            If gobjReportInfo.IsSearchReport = False Then
                blnOpen = ReportHelpers.OpenConnection(cnHostsList, StartupModule.GObj_DataHandler.DbName("Reports"))
            Else
                blnOpen = ReportHelpers.OpenConnection(cnHostsList, StartupModule.GObj_DataHandler.DbName("Power Search"))
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If gobjReportInfo.IsSearchReport = False Then
                blnOpen = ReportHelpers.OpenDBConnectionEx(cnHostsList, StartupModule.GObj_DataHandler.SingleSQLDbName("Reports"))
                strTableListPrefix = StartupModule.GObj_DataHandler.GetTableResName("Reports")
            Else
                blnOpen = ReportHelpers.OpenDBConnectionEx(cnHostsList, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTableListPrefix = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
            End If

        End If

        ' The object name is used as the report name both for the stored rows and for the host
        ' input option saved at the end.
        If blnOpen = True Then
            strReportName = strObjName
            If gobjReportInfo.IsSearchReport = False Then

                cnHostsList.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTableListPrefix & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strObjectType), , adExecuteNoRecords)
            Else
                ' For search reports, old rows are matched on TaskName equal to TempReportName,
                ' not on Report Name. This removes every row of that task and object type,
                ' whatever report name it carries.
                cnHostsList.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTableListPrefix & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(gobjReportInfo.TempReportName) _
                                               & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strObjectType), , adExecuteNoRecords)
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rsHostsList = CreateObject("ADODB.Recordset")
                ' Unlike the other two methods, the Access recordset here uses the same prefixed
                ' table name as the delete. The 1=2 condition again gives an empty recordset for
                ' inserts only.
                blnCreate = ReportHelpers.OpenRecordSet(rsHostsList, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTableListPrefix & "tblHostsListForObjectEnum] where 1=2", cnHostsList, _
                                                            ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnCreate = mGlob.OpenRecordsetEx(cnHostsList, rsHostsList, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTableListPrefix & "tblHostsListForObjectEnum] where 1=2")

            End If

            ' When the recordset cannot be opened, no rows are written, but the connection is
            ' still closed and the host input option is still saved.
            If blnCreate = True Then
                With tvwSrc
                    For iCount = 0 To CShort(.Nodes.Count - 1)
                        strTargetHost = Nothing
                        With .Nodes(iCount)
                            strHostName = .Name
                            strTargetHost = Mid(strHostName, InStr(strHostName, "\") + 1)
                            rsHostsList.AddNew()
                            ' Only search reports set TaskName, which keeps the new rows matchable
                            ' by the TaskName delete on the next save.
                            If gobjReportInfo.IsSearchReport = True Then
                                rsHostsList("TaskName") = gobjReportInfo.TempReportName
                            End If
                            rsHostsList("Host Name") = strHostName
                            rsHostsList("Report Name") = strReportName
                            rsHostsList("Enum Object Type") = strObjectType
                            rsHostsList.Update()
                        End With
                    Next
                End With
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rsHostsList, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rsHostsList)
                End If
            End If

            ' The connection is closed before the option is saved, and on either outcome of the
            ' recordset open.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cnHostsList)
            Else
                ReportHelpers.CloseDBConnectionEx(cnHostsList)
            End If

            ' Records the network host input option for this report and passes the search flag and
            ' TempReportName, so search reports are tied to their task.
            ReportHelpers.SavePermissionReportHostInputOption(strReportName, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, 0, 0, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
        End If
    End Sub
End Class
End Namespace
