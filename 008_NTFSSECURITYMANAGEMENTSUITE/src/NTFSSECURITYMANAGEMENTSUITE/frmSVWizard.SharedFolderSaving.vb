' Saves the form's grid of chosen servers and shares into a report table, one row per grid entry
' found in the share collection. The table is in Access through ADODB or in SQL Server through the
' Ex helpers. Each save first deletes the report's earlier rows, so saving again replaces the list
' rather than adding to it. The save methods also rewrite "(All Shares)" cells in the grid itself,
' so later reads of the grid see the bare name. The other methods pass the selection and options
' to the selected report and close the form, read the host names stored for a report, check that
' every host has a status row, and collect domain credentials for each host before starting folder
' enumeration.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSAuditorManager
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSVWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs under On Error Resume Next, so a grid value that is not a key in shareList raises an
    ''' error that leaves Err.Number nonzero, and that row is skipped without being saved.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef DstGrid As DataGridView, ByRef stRptID As String, ByRef shareList As Collection, ByRef stDbName As String)
        On Error Resume Next
        Dim shareinfo As SharedFolderInfo
        Dim ll As Short
        Dim rs As Object = Nothing
        Dim IsEnumeratingAllShare As Boolean
        Dim Data() As String
        Dim strComputerName As String
        Dim DomainName As String
        Dim conn As Object = Nothing

        ' Clearing this report's rows first means a second save for the same ReportID overwrites
        ' the earlier list instead of duplicating it.
        Call ReportHelpers.DeleteTableRows("tblSharedFoldersList", stDbName, "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(stRptID))
        conn = CreateObject("ADODB.Connection")
        If ReportHelpers.OpenConnection(conn, stDbName) = True Then
            rs = CreateObject("ADODB.Recordset")
            ' The "where 1=2" filter returns no rows, so the recordset only supplies the table's
            ' columns for AddNew.
            If ReportHelpers.OpenRecordSet(rs, "Select * from [tblSharedFoldersList] where 1=2", conn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) = True Then
                For ll = 0 To DstGrid.Rows.Count - 1
                    ' Resetting the error for each row is needed under Resume Next, because
                    ' otherwise one failed lookup would make the Err.Number test fail for every
                    ' later row.
                    Call Err.Clear()

                    ' The placeholder prompt row is not real data and is never saved.
                    If DstGrid.Rows(ll).Cells(0).Value = "Click here to add server or shared folder" Then
                        Continue For
                    End If

                    ' For example, "\\srv (All Shares)" split on "(" gives "\\srv ", which is
                    ' trimmed to "\\srv". The cell itself is overwritten, so the collection lookup
                    ' and the saved path both use the bare name.
                    If DstGrid.Rows(ll).Cells(0).Value.Contains(" (All Shares)") Then
                        Data = DstGrid.Rows(ll).Cells(0).Value.Split("(")
                        DstGrid.Rows(ll).Cells(0).Value = Data(0).Trim()

                    End If
                    shareinfo = shareList(DstGrid.Rows(ll).Cells(0).Value)
                    If Err.Number = 0 Then
                        rs.AddNew()

                        ' If no computer name can be taken from the value, the value is treated as
                        ' a whole server, and the row is marked as enumerating all of its shares.
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(DstGrid.Rows(ll).Cells(0).Value, strComputerName) = False Then
                            strComputerName = DstGrid.Rows(ll).Cells(0).Value
                            IsEnumeratingAllShare = True

                        Else
                            ' This recomputes the name from the path text. For "\\srv\share",
                            ' InStr from position 3 finds the backslash at 6, so Mid(value, 3, 3)
                            ' gives "srv".
                            strComputerName = Mid(DstGrid.Rows(ll).Cells(0).Value, 3, InStr(3, DstGrid.Rows(ll).Cells(0).Value, "\",
                            CompareMethod.Binary) - 3)
                            IsEnumeratingAllShare = False
                        End If

                        ' The domain comes from the row's Tag, not from the cell text.
                        DomainName = DstGrid.Rows(ll).Tag

                        rs("ServerName") = strComputerName
                        rs("Folder Path") = DstGrid.Rows(ll).Cells(0).Value
                        rs("Include subFolders") = shareinfo.IncludeSubFolders
                        rs("Folder Level") = shareinfo.SubFolderLevel
                        rs("ReportID") = stRptID
                        rs("DomainName") = DomainName
                        rs("IsEnumerateShare").Value = IsEnumeratingAllShare
                        rs.Update()
                    End If
                Next
                Call ReportHelpers.CloseRecordset(rs, True)
            End If

            Call ReportHelpers.CloseConnection(conn)
        End If
    End Sub
    ''' <summary>
    ''' Does the same work as SaveSharedFolders, with the same skip rules and row layout, but writes
    ''' to the SQL Server table whose name starts with the configured table prefix.
    ''' </summary>
    Private Sub SaveSharedFoldersSql(ByRef DstGrid As DataGridView, ByRef stRptID As String, ByRef shareList As Collection, ByRef stDbName As String)
        On Error Resume Next
        Dim shareinfo As SharedFolderInfo
        Dim ll As Short
        Dim rs As Object = Nothing
        Dim IsEnumeratingAllShare As Boolean
        Dim Data() As String
        Dim strComputerName As String = String.Empty
        Dim DomainName As String = String.Empty
        Dim Dr As Object = Nothing

        ' Deletes this report's earlier rows in the SQL table, so the save replaces them.
        Call ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "SVtblSharedFoldersList]", stDbName, "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(stRptID))
        If ReportHelpers.OpenDBConnectionEx(Dr, stDbName) = True Then
            If mGlob.OpenRecordsetEx(Dr, rs, "Select * from [" & ADConnectionManager.GetSQLTablesName & "SVtblSharedFoldersList] where 1=2") = True Then
                For ll = 0 To DstGrid.Rows.Count - 1
                    Call Err.Clear()

                    If DstGrid.Rows(ll).Cells(0).Value = "Click here to add server or shared folder" Then
                        Continue For
                    End If

                    If DstGrid.Rows(ll).Cells(0).Value.Contains(" (All Shares)") Then
                        Data = DstGrid.Rows(ll).Cells(0).Value.Split("(")
                        DstGrid.Rows(ll).Cells(0).Value = Data(0).Trim()

                    End If
                    shareinfo = shareList(DstGrid.Rows(ll).Cells(0).Value)
                    If Err.Number = 0 Then
                        rs.AddNew()

                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(DstGrid.Rows(ll).Cells(0).Value, strComputerName) = False Then
                            strComputerName = DstGrid.Rows(ll).Cells(0).Value
                            IsEnumeratingAllShare = True

                        Else
                            strComputerName = Mid(DstGrid.Rows(ll).Cells(0).Value, 3, InStr(3, DstGrid.Rows(ll).Cells(0).Value, "\",
                            CompareMethod.Binary) - 3)
                            IsEnumeratingAllShare = False
                        End If

                        DomainName = DstGrid.Rows(ll).Tag

                        rs("ServerName") = strComputerName
                        rs("Folder Path") = DstGrid.Rows(ll).Cells(0).Value
                        rs("Include subFolders") = shareinfo.IncludeSubFolders
                        rs("Folder Level") = shareinfo.SubFolderLevel
                        rs("ReportID") = stRptID
                        rs("DomainName") = DomainName
                        rs("IsEnumerateShare") = IsEnumeratingAllShare
                        rs.Update()
                    End If
                Next
                Call ReportHelpers.CloseRecordsetEx(rs)
            End If

            Call ReportHelpers.CloseDBConnectionEx(Dr)
        End If
    End Sub
    ''' <summary>
    ''' Copies every non-placeholder path into an array and the option checkboxes into
    ''' _selectedReport. The form closes only if at least one path was found; otherwise a message is
    ''' shown and the form stays open.
    ''' </summary>
    Private Sub CollectSelectedFolders(ByRef stDbName As String, ByRef List As DataGridView)
        On Error GoTo PROC_ERR
        Dim ll As Short

        Call Me.Refresh()

        Cursor.Current = Cursors.WaitCursor

        Dim shareCount As Integer
        Dim sharearr() As Object = Nothing
        shareCount = 0
        For ll = 0 To List.Rows.Count - 1
            If List.Rows(ll).Cells(0).Value = "Click here to add server or shared folder" Then
                Continue For
            End If
            shareCount = shareCount + 1
            ' ReDim with an upper bound of shareCount keeps one more slot than there are entries.
            ' After two paths the array has three elements and the last is Nothing, so
            ' SharedFolderCounter holds the real count.
            ReDim Preserve sharearr(shareCount)
            sharearr(shareCount - 1) = List.Rows(ll).Cells(0).Value
        Next
        _selectedReport.IncludeMembership = IIf(chkIncludeMembership.Checked = True, True, False)
        _selectedReport.IncludeSID = IIf(chkIncludeSID.Checked = True, True, False)
        _selectedReport.ExcludeInheritance = IIf(IncludeDenyCheckBox.Checked = True, True, False)
        _selectedReport.IncludeMember = IIf(chkIncludeMember.Checked = True, True, False)

        If shareCount > 0 Then
            _selectedReport.SharedFolderCounter = shareCount
            _selectedReport.GroupsRequired = False
            _selectedReport.SharedFolderList = sharearr
            _selectedReport.IsDialogCancelled = False
            ' Any window-update lock is released before closing, so the parent window can repaint.
            Call ReportHelpers.LockWindowUpdate(0)
            Me.Close()
        Else
            MessageBox.Show("Select atleast one shared Folder", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


PROC_EXIT:
        ' Both the normal path and the error path reach this point, so the wait cursor and the
        ' window-update lock are always reset.
        If Not IsNothing(sharearr) Then
            sharearr = Nothing
        End If
        Cursor.Current = Cursors.Default
        Call ReportHelpers.LockWindowUpdate(0)
        Exit Sub
PROC_ERR:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "frmBRWizardForPermission", "PrepareFolderPermissionsReport")
        Resume PROC_EXIT
    End Sub

    ''' <summary>
    ''' Appends to the caller's list the distinct non-empty host names stored for the given report
    ''' name, and keeps entries that are already there. The back end decides whether an Access table
    ''' or a prefixed SQL Server table is read. If the connection or the recordset fails to open,
    ''' nothing is added.
    ''' </summary>
    Private Sub LoadHostNames(ByVal stReportName As String, ByRef hosts As List(Of String))
        Dim lobj_Db As Object = Nothing
        Dim lobj_Rs As Object = Nothing
        Dim llng_Recs As Boolean = False
        Dim bo_DbOpen As Boolean = False
        Dim stHostName As String = String.Empty
        Dim stTableRes As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            lobj_Db = CreateObject("ADODB.Connection")
            bo_DbOpen = ReportHelpers.OpenConnection(lobj_Db, StartupModule.GObj_DataHandler.DbName("Vulnerabilities"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' For SQL Server, the resource-specific table part is added between the global prefix
            ' and the table name in the query below.
            bo_DbOpen = ReportHelpers.OpenDBConnectionEx(lobj_Db, StartupModule.GObj_DataHandler.SingleSQLDbName("Vulnerabilities"))
            stTableRes = StartupModule.GObj_DataHandler.GetTableResName("Vulnerabilities")
        End If


        If bo_DbOpen Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lobj_Rs = CreateObject("ADODB.Recordset")
                llng_Recs = ReportHelpers.OpenRecordSet(lobj_Rs, _
                    "Select * from tblHostsListForObjectEnum where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(stReportName), lobj_Db, _
                  ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                llng_Recs = mGlob.OpenRecordsetEx(lobj_Db, lobj_Rs, "Select * from [" & ADConnectionManager.GetSQLTablesName & stTableRes & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(stReportName))
            End If

            If llng_Recs Then
                ' The recordset is read forward only, one row at a time, until EOF.
                While Not lobj_Rs.eof
                    stHostName = String.Empty
                    stHostName = lobj_Rs("Host Name").value
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(stHostName) Then
                        ' List.Contains compares names case-sensitively, so "SRV" and "srv" would
                        ' both be added.
                        If Not hosts.Contains(stHostName) Then
                            hosts.Add(stHostName)
                        End If
                    End If
                    lobj_Rs.MoveNext()
                End While
                ' Each back end uses its matching close helper, for the recordset here and for the
                ' connection below.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(lobj_Rs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(lobj_Rs)
                End If

            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(lobj_Db)
            Else
                ReportHelpers.CloseDBConnectionEx(lobj_Db)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as one host has no status row for the report, and stops checking there.
    ''' An empty host list returns False.
    ''' </summary>
    Private Function AnyStatusMissing(ByRef hosts As List(Of String), ByRef stReportName As String, ByRef stDbName As String) As Boolean
        Dim str As String = String.Empty
        Dim Status As Boolean = False
        Dim Qry As String = String.Empty
        ' The report name used for the status query is the text after the first "-". For example,
        ' "BR-Weekly" gives "Weekly". With no "-", InStr returns 0, Mid starts at 1, and the whole
        ' name is used.
        Dim stTablePrefix As String = Mid(stReportName, InStr(stReportName, "-", CompareMethod.Binary) + 1)

        If hosts.Count > 0 Then
            For Each stHostName As String In hosts
                ' "DOM\srv" gives "srv". Without a backslash the whole name is used, so
                ' the lookup is always by "\\" plus the name.
                If InStr(stHostName, "\", CompareMethod.Binary) Then
                    str = Mid(stHostName, InStr(stHostName, "\", CompareMethod.Binary) + 1)
                Else
                    str = stHostName
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Qry = "Select * from [" & "tblStatus" & "] where [" & "Src" & "] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & str) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(stTablePrefix)
                Else
                    Qry = "Select * from [" & ADConnectionManager.GetSQLTablesName & "BRtblStatus" & "] where [" & "Src" & "] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & str) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(stTablePrefix)
                End If


                ' HasData runs the query against stDbName. One missing host is enough to decide
                ' the result.
                If ReportHelpers.HasData(Qry, stDbName) = False Then
                    Status = True
                    Exit For
                End If
            Next
        End If

        Return Status
    End Function

    ''' <summary>
    ''' Points the shared data handler at the enumeration resource and tab, builds one credential
    ''' entry per host, makes sure the enumerator's database or tables exist, and then runs folder
    ''' enumeration with the collected credentials.
    ''' </summary>
    Private Sub CollectDomainCredentials(ByVal Computers As List(Of String))
        Dim folderEnumerator As NTFSChangeAuditorAnalyser.Enumerator = Nothing
        Dim Lst_UserDomain As New List(Of DomainUserNameandPasswordInfo)
        Dim FolderList() As String = Nothing

        StartupModule.GObj_DataHandler.GStr_Resource = "Vulnerabilities"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        folderEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
        folderEnumerator.GObj_DataHandler = StartupModule.GObj_DataHandler

        If Not IsNothing(Computers) Then

            If Computers.Count > 0 Then
                ' With an empty list the array stays Nothing, and the loop below does not run.
                ReDim FolderList(Computers.Count - 1)
            End If

            For index As Integer = 0 To Computers.Count - 1
                Dim data As String = String.Empty

                data = Computers(index).ToString()
                Dim objDomainUser As New DomainUserNameandPasswordInfo
                Dim tempDomainName As String = String.Empty
                tempDomainName = data

                ' For "DOM\srv", data becomes "srv" and the domain becomes "DOM". Without a
                ' backslash, the host name is used as it is and the domain stays empty.
                If InStr(data, "\", CompareMethod.Binary) Then
                    data = Mid(data, InStr(data, "\", CompareMethod.Binary) + 1)
                End If
                FolderList(index) = data

                Dim strFileDomainName As String = String.Empty
                If InStr(tempDomainName, "\", CompareMethod.Binary) Then
                    strFileDomainName = Mid(tempDomainName, 1, InStr(tempDomainName, "\", CompareMethod.Binary) - 1)
                End If

                ' Credentials are looked up by bare host name and domain. The form's window handle
                ' is passed along with them.
                objDomainUser = ReportHelpers.GetComputerDomainNameUserNamePasswordList(data, Me.Handle.ToInt32, strFileDomainName)
                Lst_UserDomain.Add(objDomainUser)
            Next

            ' The enumerator's storage is checked for the active back end before
            ' CollectFolderWithDictionary writes to it.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            folderEnumerator.CollectFolderWithDictionary(Lst_UserDomain, False)
        End If
        folderEnumerator = Nothing
        FolderList = Nothing
    End Sub

End Class
End Namespace
