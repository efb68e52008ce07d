' Reads stored settings for the computer browser form from a report or schedule database, using
' either an Access file through late-bound ADODB objects or a SQL back end through the Ex helper
' routines. Each function picks its path and table from ADConnectionManager.BackEndDatabase,
' builds a quoted WHERE clause, opens a connection and a recordset, and reads only the first
' matching row. The same backend test then decides which close helpers run. On any runtime error
' the failure is logged and control resumes at Line1, so the function still returns its current
' value and still closes its objects.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.mVariables

Namespace ComputerBrowser
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

#Region "Class Variables"

#End Region

    ''' <summary>
    ''' Returns the Host Input Option of the named report, or 0 when no row matches, the connection
    ''' fails or an error occurs. The profile name and profile type of that row are passed back
    ''' through the ByRef arguments.
    ''' </summary>
    Public Function GetPermissionReportHostInputOption(ByVal strReportName As String, ByRef strProfileName As String, _
                                              ByRef ProfileType As ScanProfileTypeEnum) As Int16
        On Error GoTo errhandler

        Dim intHostInputOption As Int16
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim blnOK As Boolean = False
        Dim blnRecordSet As Boolean = False
        ' The out arguments are cleared first, so a caller gets Nothing and the enum's zero value
        ' whenever no row is read.
        strProfileName = Nothing
        ProfileType = Nothing

        Dim FPath As String

        Dim resname As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            FPath = _dataHandler.DbName("Reports")
        Else
            FPath = _dataHandler.SingleSQLDbName("Reports")
            resname = _dataHandler.GetTableResName("Reports")
        End If

        ' With a tables prefix P and resource name R this yields "[" & P & R &
        ' "tblReportHostInputSettings]"; on Access R stays empty, so only P precedes the table
        ' name.
        Dim sourcetable As String = "[" & ADConnectionManager.GetSQLTablesName + resname & "tblReportHostInputSettings]"
        Dim whereClause As String
        whereClause = " WHERE [Report Name] = " & mGlob.Quotes(strReportName)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cn = CreateObject("ADODB.Connection")
            blnOK = OpenConnection(cn, FPath)
        Else
            ' Unlike the Access branch, cn is not created here; it is passed as Nothing by
            ' reference for the helper to fill.
            blnOK = OpenDBConnectionEx(cn, FPath)
        End If

        intHostInputOption = 0

        If blnOK = True Then
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                rs = CreateObject("ADODB.Recordset")
                blnRecordSet = OpenRecordSet(rs, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " _
                                        & sourcetable & whereClause, cn, CursorTypeEnum.adOpenForwardOnly _
                                        , LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            Else
                blnRecordSet = OpenRecordsetEx(cn, rs, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " _
                                        & sourcetable & whereClause)
            End If

            If blnRecordSet = True Then
                If Not rs.EOF Then
                    ' If the query matches several rows, only the first row returned is used.
                    intHostInputOption = CShort(rs("Host Input Option").Value)
                    strProfileName = CStr(rs("Profile Name").Value)
                    ProfileType = CInt(rs("Profile Type").Value)

                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseRecordset(rs, True)
                Else
                    CloseRecordsetEx(rs)
                End If

            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                CloseConnection(cn)
            Else
                CloseDBConnectionEx(cn)
            End If

        End If
' Both the normal path and the error handler arrive here, so the result is assigned and cleanup
' runs whichever way the function ends.
Line1:
        GetPermissionReportHostInputOption = intHostInputOption

        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseRecordset(rs, True)
        Else
            CloseRecordsetEx(rs)
        End If


        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseConnection(cn)
        Else
            CloseDBConnectionEx(cn)
        End If


        Exit Function
errhandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetPermissionReportHostInputOption")
        ' After an error, the returned value is whatever intHostInputOption held when it failed,
        ' and the out arguments may already be partly set.
        Resume Line1

    End Function
    ''' <summary>
    ''' Returns the Scan Option stored for a domain, or 0 when nothing matches or an error occurs.
    ''' The blnFromSchedule flag chooses the TempScheduleInfo database over Schedule; both hold a
    ''' table named tblDomainScanOption.
    ''' </summary>
    Public Function GetDomainScanOption(ByRef strDomainName As String, _
                             Optional ByRef strReport As String = "", Optional ByVal strTaskName As String = "", _
                             Optional ByVal blnFromSchedule As Boolean = False) As Int16
        On Error GoTo errhandler

        Dim intScanOption As Int16
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim blnOK As Boolean = False
        Dim blnRecordSet As Boolean = False

        Dim FPath As String

        Dim resname As String = String.Empty
        Dim sourcetable As String
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            ' On Access only the database file differs between the two cases; the table name is
            ' the same in both.
            If blnFromSchedule Then
                sourcetable = "tblDomainScanOption"
                FPath = _dataHandler.DbName("TempScheduleInfo")
            Else
                sourcetable = "tblDomainScanOption"
                FPath = _dataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule Then
                resname = _dataHandler.GetTableResName("TempScheduleInfo")
                sourcetable = "[" & ADConnectionManager.GetSQLTablesName + resname & "tblDomainScanOption]"
                FPath = _dataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                resname = _dataHandler.GetTableResName("Schedule")
                sourcetable = "[" & ADConnectionManager.GetSQLTablesName + resname & "tblDomainScanOption]"
                FPath = _dataHandler.SingleSQLDbName("Schedule")
            End If
        End If

        Dim whereClause As String
        ' The optional filters are added only when they are not empty. For example, domain "CORP"
        ' with task "T1" and no report gives a Domain Name test plus an And TaskName test, each
        ' value wrapped by mGlob.Quotes.
        whereClause = " where [Domain Name] = " & mGlob.Quotes(strDomainName)
        If Not mGlob.ISEmpty(strTaskName) Then
            whereClause = whereClause & " And [TaskName] = " & mGlob.Quotes(strTaskName)
        End If
        If Not mGlob.ISEmpty(strReport) Then
            whereClause = whereClause & " And [Report Name] = " & mGlob.Quotes(strReport)
        End If

        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            cn = CreateObject("ADODB.Connection")
            blnOK = OpenConnection(cn, FPath)
            ' Here the recordset is opened only after the connection succeeds, so blnRecordSet
            ' stays False when it fails.
            If blnOK = True Then
                rs = CreateObject("ADODB.Recordset")
                blnRecordSet = OpenRecordSet(rs, "Select * from " & sourcetable & whereClause, cn, CursorTypeEnum.adOpenForwardOnly _
                                        , LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            End If
        Else
            blnOK = OpenDBConnectionEx(cn, FPath)
            If blnOK = True Then
                blnRecordSet = OpenRecordsetEx(cn, rs, "Select * from " & sourcetable & whereClause)
            End If
        End If

        ' The default 0 is what callers receive when the connection fails, the recordset fails or
        ' no row matches.
        intScanOption = 0

        If blnOK = True Then
            If blnRecordSet = True Then
                If Not rs.EOF Then
                    ' Only the Scan Option column is read, even though the query selects every
                    ' column.
                    intScanOption = CShort(rs("Scan Option").Value)
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseRecordset(rs, True)
                Else
                    CloseRecordsetEx(rs)
                End If

            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                CloseConnection(cn)
            Else
                CloseDBConnectionEx(cn)
            End If

        End If
Line1:
        GetDomainScanOption = intScanOption

        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseRecordset(rs, True)
        Else
            CloseRecordsetEx(rs)
        End If


        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseConnection(cn)
        Else
            CloseDBConnectionEx(cn)
        End If


        Exit Function
errhandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainScanOption")
        ' The log entry names the module as "mGlob", not this form; Resume Line1 makes the
        ' function return intScanOption, which is 0 unless the read had already finished.
        Resume Line1

    End Function


End Class
End Namespace
