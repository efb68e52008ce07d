' Builds and reads the domain data that the report export form needs. It fills domain and server
' tables through the late-bound ARKInfo COM component, copies a task's host list for one domain
' into a report database, and reads back the scan option saved for a report. Each method opens its
' own late-bound ADO objects. When DataAccessHelper.BackEndDatabase is MSAccess, these are Jet
' connections to local files; otherwise the mGlob SQL helpers are used. RecordExists is the shared
' probe, so ARKInfo fills a table only when the checked table or domain has no rows. Database
' names come from _dataHandler, and task filtering uses the form's _taskName.
#Region "Imports"
Imports NTFSSecurityManagementSuiteCommon
#End Region

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

#Region "SQLSERVER"
    ''' <summary>
    ''' With blnRemoveRecords True, the domain and server tables in the Reports database are emptied
    ''' first, so the check below finds no rows and ARKInfo reloads the domain list; otherwise
    ''' existing rows are kept.
    ''' </summary>
    Private Sub InitializeDomainData(Optional ByRef blnRemoveRecords As Boolean = False)
        ' Resume Next makes any failing step be skipped and the following line run, so the sub
        ' never raises to its caller.
        On Error GoTo errHandler
        Dim ConRemove As Object
        ' The deletes always go through a Jet connection to the Reports file, whichever backend is
        ' selected.
        If blnRemoveRecords = True Then
            ConRemove = CreateObject("ADODB.Connection")
            ConRemove.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
            ConRemove.Execute("Delete from tblDomains")
            ConRemove.Execute("Delete from tblServers")
            ConRemove.Close()
            ConRemove = Nothing
        End If
        ' The existence check uses the Access path or the SQL database name according to the
        ' backend, but GetDomainList is always handed the Access path.
        If Not RecordExists("Select * from tblDomains", IIf(DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports"))) Then
            Dim objarkinfo As Object
            objarkinfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            objarkinfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objarkinfo.GetDomainList((_dataHandler.DbName("Reports")))
            objarkinfo = Nothing
        End If
        Exit Sub
errHandler:
        Resume Next
    End Sub
    ''' <summary>
    ''' Has no error handler, so a failure to create ARKInfo or to load the domain's computers
    ''' reaches the caller.
    ''' </summary>
    Private Sub LoadComputersInDomain(ByRef MStr_DomainName As String)
        Dim objarkinfo As Object
        objarkinfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
        objarkinfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
        objarkinfo.GetComputersInDomain(MStr_DomainName, (_dataHandler.DbName("Reports")))
        objarkinfo = Nothing
    End Sub
    ''' <summary>
    ''' Returns True when p_Query yields at least one row; any error leaves the initial False.
    ''' </summary>
    Private Function RecordExists(ByRef p_Query As String, ByRef MstrDbName As String) As Boolean
        On Error GoTo errHandler
        Dim ConRecordset As Object
        Dim ConProgrammersGroups As Object
        ConRecordset = Nothing
        ConProgrammersGroups = Nothing
        RecordExists = False
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ConProgrammersGroups = CreateObject("ADODB.Connection")
            ConRecordset = CreateObject("ADODB.Recordset")
            ConProgrammersGroups.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MstrDbName)
            ' Cursor type 0 and lock type 1 are ADO's forward-only and read-only options, enough
            ' for a single EOF test.
            ConRecordset.Open(p_Query, ConProgrammersGroups, 0, 1)
        Else
            If mGlob.OpenDBConnectionEx(ConProgrammersGroups, MstrDbName) Then
                mGlob.OpenRecordsetEx(ConProgrammersGroups, ConRecordset, p_Query)
            End If
        End If
        ' If the SQL connection or recordset did not open, ConRecordset is still Nothing; reading
        ' EOF then raises, and control jumps to errHandler with the result left False.
        RecordExists = Not ConRecordset.EOF
' The success path falls through this label, so the same cleanup runs whether or not an error
' occurred.
errHandler:
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            mGlob.CloseRecordset(ConRecordset, True)
        Else
            mGlob.CloseRecordsetEx(ConRecordset)
        End If
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            mGlob.CloseConnection(ConProgrammersGroups)
        Else
            mGlob.CloseDBConnectionEx(ConProgrammersGroups)
        End If
    End Function
#End Region

#Region "Common Finctions"
    ''' <summary>
    ''' Counts matches of StrNew in StrOld, including overlapping ones, because each search restarts
    ''' one character after the previous hit; for "abab" and "ab" the hits are 1, 3, then 0, giving
    ''' 2.
    ''' </summary>
    Private Function CountOccurrences(ByVal StrOld As String, ByVal StrNew As String) As Short
        Dim CntOccurance As Short
        Dim InstrReturn As Short
        InstrReturn = 0
        CntOccurance = 0
        Do
            InstrReturn = InStr(InstrReturn + 1, StrOld, StrNew, CompareMethod.Binary)
            CntOccurance = CntOccurance + 1
        Loop While InstrReturn
        ' The final pass, which finds nothing, still increments the counter, hence the minus one.
        CountOccurrences = CntOccurance - 1
    End Function
    ''' <summary>
    ''' Returns the host name of a server typed 'DC' for the domain, or an empty string when there
    ''' is none; with no error handler, open failures reach the caller.
    ''' </summary>
    Private Function GetDomainControllerName(ByRef DomainName As String) As String
        Dim ConProgrammersGroups As Object
        Dim ConRecordset As Object
        GetDomainControllerName = ""
        ConProgrammersGroups = Nothing
        ConRecordset = Nothing

        ' Doubling apostrophes keeps a domain name like O'Neil inside the SQL string literal.
        If Not RecordExists("Select * from tblServers where [Domain Name]='" & Replace(DomainName, "'", "''") & "'", mGlob.CurrentPath("NTFSSAMain.lst", True)) Then
            Dim objarkinfo As Object
            objarkinfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            objarkinfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objarkinfo.GetComputersInDomain(DomainName, mGlob.CurrentPath("NTFSSAMain.lst", True))
            objarkinfo = Nothing
        End If

        ConProgrammersGroups = CreateObject("ADODB.Connection")
        ConRecordset = CreateObject("ADODB.Recordset")
        ConProgrammersGroups.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & My.Application.Info.DirectoryPath & "\NTFSSAMain.lst")
        ' A nonzero State means the object is open; if it is not, nothing is read and the result
        ' stays empty.
        If ConProgrammersGroups.State Then
            ConRecordset.Open("Select * from tblServers where [Domain Name]='" & Replace(DomainName, "'", "''") & "' and [Server Type] = 'DC'", ConProgrammersGroups, 0, 1)
            If ConRecordset.State Then
                If Not ConRecordset.EOF Then
                    ' Only the first DC row is read, and the query sets no order, so with several
                    ' controllers any one may be returned.
                    GetDomainControllerName = ConRecordset("Host Name").Value
                End If
                ConRecordset.Close()
                ConRecordset = Nothing
            End If
            ConProgrammersGroups.Close()
            ConProgrammersGroups = Nothing
        End If
    End Function
    ''' <summary>
    ''' Copies the host rows stored for the current task and domain StrDName from the source store
    ''' into tblDomainSummaryHostsList of the report database DBName.
    ''' </summary>
    Private Sub SaveDomainSummaryHosts(ByVal StrDName As String, ByVal DBName As String)
        On Error GoTo ErrHandler
        Dim ConHostLists As Object
        Dim ConNTFSSAInfo As Object
        Dim ConRecordHostLists As Object
        Dim StrTableName As String
        ConHostLists = Nothing
        ConNTFSSAInfo = Nothing
        ConRecordHostLists = Nothing
        StrTableName = String.Empty
        ' With either argument empty, nothing is opened and only the cleanup runs.
        If (Not mGlob.ISEmpty(StrDName)) And (Not mGlob.ISEmpty(DBName)) Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ConRecordHostLists = CreateObject("ADODB.Connection")
                ConNTFSSAInfo = CreateObject("ADODB.Connection")
                ConHostLists = CreateObject("ADODB.Recordset")
                ConRecordHostLists.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSSAInfo.src", True))
                ConNTFSSAInfo.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName((DBName)))
                StrTableName = "tblDomainSummaryHostsList"
            Else
                If mGlob.OpenDBConnectionEx(ConRecordHostLists, ADConnectionManager.GetSQLDBName()) Then
                    mGlob.OpenDBConnectionEx(ConNTFSSAInfo, _dataHandler.SingleSQLDbName((DBName)))
                    ' On SQL Server the target table name adds Gstr_TableTimeStamp to the table
                    ' prefix, while the source table uses the Info prefix.
                    StrTableName = "[" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblDomainSummaryHostsList]"
                End If
            End If
            ' If a SQL open failed, the connection is still Nothing, so this State read raises and
            ' the handler resumes at CleanUp.
            If ConRecordHostLists.State Then
                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Lower-casing both the columns and the values makes task and domain matching
                    ' case-insensitive.
                    ConHostLists.Open("Select * from tblDomainSummaryHostsList where lcase(TaskName) = " & LCase(mGlob.Quotes(_taskName)) & " and lcase([Domain Name]) = " & mGlob.Quotes(LCase(StrDName)), ConRecordHostLists, 0, 1)
                Else
                    mGlob.OpenRecordsetEx(ConRecordHostLists, ConHostLists, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "InfotblDomainSummaryHostsList] where LOWER(TaskName) = " & LCase(mGlob.Quotes(_taskName)) & " and LOWER([Domain Name]) = " & mGlob.Quotes(LCase(StrDName)))
                End If
                If ConHostLists.State Then
                    If ConNTFSSAInfo.State Then
                        ' Rows are inserted one at a time without a transaction, so rows copied
                        ' before a failure remain in the target.
                        Do While Not ConHostLists.EOF
                            ConNTFSSAInfo.Execute("Insert into " & StrTableName & "([Domain Name],[Host Name]) values (" & mGlob.Quotes(ConHostLists("Domain Name").Value) & "," & mGlob.Quotes(ConHostLists("Host Name").Value) & ")")
                            ConHostLists.MoveNext()
                        Loop
                    End If
                    ConHostLists.Close()
                End If
                ConRecordHostLists.Close()
            End If
        End If
' Checking for Nothing and for State before closing lets this block run safely after either the
' normal path or an error.
CleanUp:
        If Not ConHostLists Is Nothing Then
            If ConHostLists.State Then ConHostLists.Close()
        End If
        If Not ConRecordHostLists Is Nothing Then
            If ConRecordHostLists.State Then ConRecordHostLists.Close()
        End If
        If Not ConNTFSSAInfo Is Nothing Then
            If ConNTFSSAInfo.State Then ConNTFSSAInfo.Close()
        End If
        ConRecordHostLists = Nothing
        ConHostLists = Nothing
        ConNTFSSAInfo = Nothing
        Exit Sub
ErrHandler:
        Resume CleanUp
    End Sub
    ''' <summary>
    ''' Returns the stored Scan Option for the task, domain and report title; when no row matches,
    ''' the function's default of 0 is returned.
    ''' </summary>
    Private Function GetScanOption(ByRef StrDName As String, ByRef ReportTitle As String, ByVal DBName As String) As Short
        Dim ConRecordHostLists As Object = Nothing
        Dim ConHostListsRS As Object = Nothing
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ConRecordHostLists = CreateObject("ADODB.Connection")
            ConRecordHostLists.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSSAInfo.src", True))
        Else
            mGlob.OpenDBConnectionEx(ConRecordHostLists, ADConnectionManager.GetSQLDBName())
        End If
        If ConRecordHostLists.State Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ConHostListsRS = CreateObject("ADODB.Recordset")
                ' ReportTitle is compared as given against the lower-cased column, so only a
                ' lower-case title can match.
                ConHostListsRS.Open("Select * from tblDomainScanOption Where lcase(TaskName) = " & LCase(mGlob.Quotes(_taskName)) & " and lcase([Domain Name]) = " & mGlob.Quotes(LCase(StrDName)) & " and lcase([Report Name]) = " & mGlob.Quotes(ReportTitle), ConRecordHostLists, 0, 1)
            Else
                mGlob.OpenRecordsetEx(ConRecordHostLists, ConHostListsRS, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "InfotblDomainScanOption] " & "Where LOWER(TaskName) = " & LCase(mGlob.Quotes(_taskName)) & " and LOWER([Domain Name]) = " & mGlob.Quotes(LCase(StrDName)) & " and LOWER([Report Name]) = " & mGlob.Quotes(ReportTitle))
            End If
            If ConHostListsRS.State Then
                If Not ConHostListsRS.EOF Then
                    ' The field value is converted to Short on assignment.
                    GetScanOption = ConHostListsRS("Scan Option").Value
                End If
                ConHostListsRS.Close()
            End If
            ConRecordHostLists.Close()
        End If
        ConHostListsRS = Nothing
        ConRecordHostLists = Nothing
    End Function
#End Region

End Class
