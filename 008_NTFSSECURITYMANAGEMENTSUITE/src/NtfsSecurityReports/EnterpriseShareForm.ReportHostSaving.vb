' Writes report host lists and scan-profile assignments into database tables, and reads a scan
' profile's computer or domain list. Each write routine opens an ADODB connection for MS Access or
' a SQL Server connection, depending on ADConnectionManager.BackEndDatabase. For SQL Server, table
' names get the GetSQLTablesName prefix plus a per-database resource name. Each routine deletes a
' report's existing rows, then inserts fresh ones through an empty "where 1=2" recordset. Host
' rows go to tblHostsListForObjectEnum, keyed by report name (or by TaskName when
' gobjReportInfo.IsSearchReport is set) and object type; schedule rows go to tblSchedules, keyed
' by STab. The two lookup functions wrap NTFSSuiteDomainScanner.ScanProfile, which must be
' initialized before its list calls.
Imports System.ComponentModel
Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form


    '---------------------------------------------------------------------------
    ''Input:Treeview instance.
    ''Taskinfo:Save the host list for each report node of the tree in tblHostsListForObjectEnum
    '---------------------------------------------------------------------------
    Private Sub RefreshTreeHostEntries(ByRef trvTree As Object, ByRef strEnumObjectType As String, ByRef arrtrvNodes As List(Of String))
        Dim intCount As Int16, strNodeName As String
        Dim conNew As Object = Nothing
        Dim rstNew As Object = Nothing
        Dim bConOpend As Boolean = False
        Dim bRstOpend As Boolean = False
        Dim strTempReportName As String = String.Empty

        ' Both backends use the TempScheduleInfo database, but only the SQL Server branch sets
        ' strTempReportName. If the backend is neither value, no connection opens and nothing is
        ' written.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            conNew = CreateObject("ADODB.Connection")
            bConOpend = OpenConnection(conNew, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bConOpend = OpenDBConnectionEx(conNew, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTempReportName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If bConOpend = True Then
            Dim strHostName As String, strReportName As String
            ' Each top-level node is one report, and every report receives the same full host
            ' list. With reports A and B and hosts H1 and H2, four rows are written: (H1,A),
            ' (H2,A), (H1,B), (H2,B). The counter is Int16, so the tree can hold at most 32,767
            ' nodes.
            For intCount = 0 To trvTree.Nodes.Count - 1

                strReportName = trvTree.Nodes(intCount).name
                ' Clearing this report's rows for the object type first makes the save a
                ' replacement rather than an append. The delete runs before the recordset opens,
                ' so if that open fails the report is left with no hosts for this type.
                conNew.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTempReportName + "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , adExecuteNoRecords)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rstNew = CreateObject("ADODB.Recordset")
                    ' The 1=2 condition returns no rows, giving an empty updatable recordset whose
                    ' columns accept AddNew without loading existing data. Here the Access branch
                    ' names the table without the SQL Server prefix.
                    bRstOpend = OpenRecordSet(rstNew, "Select * from tblHostsListForObjectEnum where 1=2", conNew, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bRstOpend = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(conNew, rstNew, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTempReportName + "tblHostsListForObjectEnum] where 1=2")
                End If

                If bRstOpend = True Then
                    For Each item As String In arrtrvNodes
                        strNodeName = Nothing
                        strHostName = item

                        strNodeName = Mid(strHostName, InStr(strHostName, "\") + 1)
                        ' Each AddNew/Update pair writes one row at once, and the whole host
                        ' string, including any text before a backslash, is stored as Host Name.
                        rstNew.AddNew()
                        rstNew("Host Name") = strHostName
                        rstNew("Report Name") = strReportName
                        rstNew("Enum Object Type") = strEnumObjectType
                        rstNew.Update()
                    Next

                    ' The recordset is closed inside the node loop because a new one is opened for
                    ' each report, and the closing helper must match the backend that opened it.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rstNew, True)
                    Else
                        CloseRecordsetEx(rstNew)
                    End If
                End If
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(conNew)
            Else
                CloseDBConnectionEx(conNew)
            End If
        End If
    End Sub
    
    ''' <summary>
    ''' Fills varComputerList and varEntriesRead through the ByRef arguments and returns the result
    ''' of the profile's list call. It returns False when Initialize does not return True or when an
    ''' error is raised; the error is logged before the cleanup at l0.
    ''' </summary>
    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean
        On Error GoTo l1
        Dim blnErrStatus As Boolean = False
        Dim clsProfileRef As New NTFSSuiteDomainScanner.ScanProfile
        With clsProfileRef
            ' Initialize receives the application path and the error-log file path built from it,
            ' and the list is requested only after it returns True.
            If .Initialize(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(), NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), "") = True Then
                blnErrStatus = clsProfileRef.GetProfileComputerList(strProfileName, strDomainName, varComputerList, varEntriesRead)
            End If
        End With
' Reached both on success and through Resume after an error, so the profile reference is released
' and the status returned on every path.
l0:
        clsProfileRef = Nothing
        GetComputerListForScanProfile = blnErrStatus
        Exit Function
l1:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "GetComputerListForScanProfile")
        Resume l0
    End Function

    ''' <summary>
    ''' Same pattern as the computer lookup, but it needs no domain name and fills the profile's
    ''' domain list and entry count.
    ''' </summary>
    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
        On Error GoTo l1
        Dim blnErrStatus As Boolean = False
        Dim clsProfileRef As New NTFSSuiteDomainScanner.ScanProfile
        With clsProfileRef
            If .Initialize(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(), NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), "") = True Then
                blnErrStatus = clsProfileRef.GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)
            End If
        End With
l0:
        clsProfileRef = Nothing
        GetDomainListForScanProfile = blnErrStatus
        Exit Function
l1:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "GetDomainListForScanProfile")
        Resume l0
    End Function

    ''' <summary>
    ''' Replaces one report's host rows with the names of the tree's top-level nodes, then records
    ''' network as the report's host input option. Search reports use the Power Search database and
    ''' are cleared by TaskName, taken from gobjReportInfo.TempReportName.
    ''' </summary>
    Private Sub SaveTreeHostsToReport(ByRef trvTree As Object, ByRef strEnumObjectType As String, ByVal strReport As String)
        Dim bConOpend As Boolean
        Dim intCount As Int16
        Dim conNew As Object = Nothing
        Dim rstNew As Object = Nothing
        Dim bRstOpend As Boolean
        Dim strHostName As String
        Dim strReportName As String = String.Empty
        bConOpend = False
        bRstOpend = False
        Dim strTempReportName As String = String.Empty
        Dim strNodeName As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conNew = CreateObject("ADODB.Connection")
                ' The database follows the report kind: ordinary reports go to Reports and search
                ' reports to Power Search, and for SQL Server the matching table resource name is
                ' taken as well.
                If Not gobjReportInfo.IsSearchReport Then
                    bConOpend = OpenConnection(conNew, GObj_DataHandler.DbName("Reports"))
                Else
                    bConOpend = OpenConnection(conNew, GObj_DataHandler.DbName("Power Search"))
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If Not gobjReportInfo.IsSearchReport Then
                    bConOpend = OpenDBConnectionEx(conNew, GObj_DataHandler.SingleSQLDbName("Reports"))
                    strTempReportName = GObj_DataHandler.GetTableResName("Reports")
                Else
                    bConOpend = OpenDBConnectionEx(conNew, GObj_DataHandler.SingleSQLDbName("Power Search"))
                    strTempReportName = GObj_DataHandler.GetTableResName("Power Search")
                End If
            End If
            If bConOpend = True Then
                strReportName = strReport
                If Not gobjReportInfo.IsSearchReport Then
                    conNew.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTempReportName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , adExecuteNoRecords)
                Else
                    ' For search reports the delete matches TaskName, so every row of the
                    ' temporary search task with this object type is removed whatever its Report
                    ' Name.
                    conNew.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTempReportName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , adExecuteNoRecords)
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rstNew = CreateObject("ADODB.Recordset")
                    bRstOpend = OpenRecordSet(rstNew, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTempReportName & "tblHostsListForObjectEnum] where 1=2", conNew, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bRstOpend = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(conNew, rstNew, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTempReportName & "tblHostsListForObjectEnum] where 1=2")
                End If

                If bRstOpend = True Then
                    ' Host names come from the node Name property, one row per top-level node. An
                    ' empty tree still clears the report and then writes no rows.
                    For intCount = 0 To trvTree.Nodes.Count - 1
                        strNodeName = Nothing
                        strHostName = trvTree.Nodes(intCount).Name
                        strNodeName = Mid(strHostName, InStr(strHostName, "\") + 1)
                        rstNew.AddNew()
                        ' TaskName is filled only for search reports, which lets the
                        ' TaskName-based delete find these rows on the next save.
                        If gobjReportInfo.IsSearchReport Then
                            rstNew("TaskName") = gobjReportInfo.TempReportName
                        End If
                        rstNew("Host Name") = strHostName
                        rstNew("Report Name") = strReportName
                        rstNew("Enum Object Type") = strEnumObjectType
                        rstNew.Update()
                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rstNew, True)
                    Else
                        CloseRecordsetEx(rstNew)
                    End If
                    ' Clearing the flag after each close keeps the Catch block from closing the
                    ' same object twice if a later step throws.
                    bRstOpend = False
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(conNew)
                Else
                    CloseDBConnectionEx(conNew)
                End If
                bConOpend = False
                ' Runs whenever the connection opened, even if the recordset did not. It stores
                ' HostInputOptionFromNetwork for the report and passes along the search flag and
                ' temporary task name.
                SavePermissionReportHostInputOption(strReportName, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, vbNullString, vbNullString, 0, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
            End If
        Catch ex As Exception
            ' Err is filled from the caught exception here, so its number and description reach
            ' the log. Afterward, only the objects whose flags are still set are closed.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddServerForPermissreportindb_interactive")
            If bRstOpend Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rstNew, True)
                Else
                    CloseRecordsetEx(rstNew)
                End If
            End If
            If bConOpend Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(conNew)
                Else
                    CloseDBConnectionEx(conNew)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same replacement as SaveTreeHostsToReport, but takes host names from a list and
    ''' writes no host input option. It has no error handler, so exceptions reach the caller.
    ''' </summary>
    Private Sub SaveHostListToReport(ByRef strEnumObjectType As String, ByRef arrHostNames As List(Of String), ByVal strReport As String)
        Dim bConOpend As Boolean
        Dim conNew As Object = Nothing
        Dim rstNew As Object = Nothing
        bConOpend = False
        Dim bRstOpend As Boolean = False
        Dim strHostName As String, strReportName As String
        Dim strTempReportName As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            conNew = CreateObject("ADODB.Connection")
            If Not gobjReportInfo.IsSearchReport Then
                bConOpend = OpenConnection(conNew, GObj_DataHandler.DbName("Reports"))
            Else
                bConOpend = OpenConnection(conNew, GObj_DataHandler.DbName("Power Search"))
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If Not gobjReportInfo.IsSearchReport Then
                bConOpend = OpenDBConnectionEx(conNew, GObj_DataHandler.SingleSQLDbName("Reports"))
                strTempReportName = GObj_DataHandler.GetTableResName("Reports")
            Else
                bConOpend = OpenDBConnectionEx(conNew, GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTempReportName = GObj_DataHandler.GetTableResName("Power Search")
            End If
        End If
        Dim strNodeName As String
        If bConOpend = True Then
            strReportName = strReport
            If Not gobjReportInfo.IsSearchReport Then
                conNew.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTempReportName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , adExecuteNoRecords)
            Else
                conNew.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTempReportName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & Quotes(strEnumObjectType), , adExecuteNoRecords)
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rstNew = CreateObject("ADODB.Recordset")
                bRstOpend = OpenRecordSet(rstNew, "Select * from tblHostsListForObjectEnum where 1=2", conNew, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bRstOpend = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(conNew, rstNew, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTempReportName & "tblHostsListForObjectEnum] where 1=2")
            End If

            If bRstOpend = True Then
                ' An empty list still clears the report's rows, leaving it with no hosts for this
                ' object type. For search reports each row also carries the temporary task name.
                For Each item As String In arrHostNames
                    strNodeName = Nothing
                    strHostName = item
                    strNodeName = Mid(strHostName, InStr(strHostName, "\") + 1)
                    rstNew.AddNew()
                    If gobjReportInfo.IsSearchReport Then
                        rstNew("TaskName") = gobjReportInfo.TempReportName
                    End If
                    rstNew("Host Name") = strHostName
                    rstNew("Report Name") = strReportName
                    rstNew("Enum Object Type") = strEnumObjectType
                    rstNew.Update()
                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rstNew, True)
                Else
                    CloseRecordsetEx(rstNew)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(conNew)
            Else
                CloseDBConnectionEx(conNew)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assigns a scan profile to every report node in the tree: for each node it replaces the
    ''' report's tblSchedules row and sets its host input option. Only the SQL Server connection and
    ''' recordset helpers are used here, whatever the backend.
    ''' </summary>
    Private Sub ApplyScanProfileToSelectedReports2(ByRef trvTree As Object, ByRef enmHostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, ByRef strProfileName As String, ByRef enmComputerListType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum)
        On Error GoTo L1
        Dim intCount As Int16
        Dim conNew As Object = Nothing
        Dim rstNew As Object = Nothing
        Dim strReportName As String
        Dim strTempReportName As String = String.Empty
        If OpenDBConnectionEx(conNew, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")) Then
            strTempReportName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            Dim strLevel As String
            For intCount = 0 To trvTree.Nodes.Count - 1
                strReportName = trvTree.Nodes(intCount).Name
                ' Deleting by STab before inserting leaves one schedule row per report from this
                ' routine.
                conNew.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & strTempReportName & "tblSchedules] where [STab] = " & Quotes(strReportName), , adExecuteNoRecords)
                ' The host input option and profile are also passed through
                ' SetReportHostInputOption before the schedule row is written, with the row
                ' repeating the option in its Host Input Option column.
                SetReportHostInputOption(strReportName, Nothing, True, enmHostInputOption, strProfileName, enmComputerListType)
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(conNew, rstNew, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & strTempReportName & "tblSchedules] WHERE 1=2") Then
                    rstNew.AddNew()
                    rstNew("Src Name") = strProfileName
                    ' RLevel is the text before the first hyphen. For "Level2-Shares", InStr gives
                    ' 7, so Mid takes 6 characters, "Level2". A name without a hyphen is used
                    ' whole, and one starting with a hyphen gives an empty string.
                    If strReportName.Contains("-") Then
                        strLevel = Mid(strReportName, 1, InStr(strReportName, "-") - 1)
                    Else
                        strLevel = strReportName
                    End If
                    rstNew("RLevel") = strLevel
                    rstNew("STab") = strReportName
                    rstNew("Host Input Option") = enmHostInputOption
                    rstNew.Update()
                    ' Closed on each pass because OpenRecordsetEx opens rstNew again for the next
                    ' report.
                    rstNew.Close()
                End If
            Next
        End If
' Reached after the loop or through Resume after a logged error. An error on one node therefore
' skips the remaining nodes but still reaches the closing calls.
L0:
        CloseDBConnectionEx(rstNew)
        CloseDBConnectionEx(conNew)
        Exit Sub
L1:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "ApplyScanProfileToSelectedReportsSQL")
        Resume L0
    End Sub

End Class
End Namespace
