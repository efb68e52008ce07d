' Reads report status rows and per-report display options from either an Access database through
' late-bound ADODB objects or a SQL Server database through the Ex helper functions, choosing the
' path from ADConnectionManager.BackEndDatabase inside each method. Each lookup builds a SELECT
' with the caller's values passed through Quotes, opens a connection, reads only the first
' returned row, and hands results back through ByRef parameters, which are cleared before the
' query in most paths so that no match leaves empty or False values. SQL Server table names are
' composed from GetSQLTablesName, an optional strResName and a fixed suffix. Errors go to
' WriteToLog or are swallowed rather than raised. CollectionCancelled exposes the module-level
' isReportCancelled flag.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers
#Region "TaskManagement Variables"

    ''' <summary>
    ''' Reads and writes isReportCancelled directly, with no validation or side effects.
    ''' </summary>
    Public Property CollectionCancelled As Boolean
        Get
            Return isReportCancelled
        End Get
        Set(value As Boolean)
            isReportCancelled = value
        End Set
    End Property

#End Region
#Region "GetBuiltinReportStatus"
    ''' <summary>
    ''' Looks up the status text and date of one report in one folder by matching ReportName and
    ''' Folder Path; strReportDBName is the database handed to the open helper, and strResName is
    ''' used only on the SQL Server branch.
    ''' </summary>
    Public Sub GetBuiltinReportStatus(ByRef strFolderPath As String, ByRef strReportID As String, ByRef strReportDBName As String, ByRef strStatus As String, ByVal strResName As String, ByRef ReportDate As String)
        Dim cn = Nothing
        Dim rs = Nothing
        Dim strSQL As String
        Dim Retval As Boolean

        Try
            ' Cleared first so a failed open, an empty result or an early exception leaves empty
            ' strings instead of the caller's previous values.
            strStatus = String.Empty
            ReportDate = String.Empty

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The Access table has no prefix, so strResName plays no part here; strReportID
                ' and strFolderPath each go through Quotes before being joined into the WHERE
                ' clause.
                strSQL = "Select [ReportStatus],[ReportDate] from tblStatus where [ReportName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)

                ' Created late-bound as plain objects so the Finally block can test them for
                ' Nothing whichever branch ran.
                cn = CreateObject("ADODB.Connection")
                rs = CreateObject("ADODB.Recordset")

                If (OpenConnection(cn, strReportDBName) = True) Then
                    ' A forward-only cursor is enough because at most the first row is read.
                    If OpenRecordSet(rs, strSQL, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockBatchOptimistic) = True Then
                        If Not rs.Eof Then
                            strStatus = rs("ReportStatus").value
                            ReportDate = rs("ReportDate").value
                        End If
                    End If
                    Retval = True
                    CloseRecordset(rs, Retval)
                End If

                ' Finally still runs after this normal close, so the close helpers receive these
                ' same objects a second time.
                CloseConnection(cn)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The whole table name is bracketed as one identifier; for example a
                ' GetSQLTablesName result of "P_" and strResName "X" give [P_XtblStatus].
                strSQL = "Select [ReportStatus],[ReportDate] from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblStatus] where [ReportName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)

                ' No ADODB objects are created on this branch; cn and rs are handled entirely by
                ' the Ex helpers.
                If (OpenDBConnectionEx(cn, strReportDBName) = True) Then
                    If (OpenRecordsetEx(cn, rs, strSQL)) Then
                        If Not rs.Eof Then
                            strStatus = rs("ReportStatus").value
                            ReportDate = rs("ReportDate").value
                        End If
                    End If
                    CloseRecordsetEx(rs)
                End If
                CloseDBConnectionEx(cn)

            End If
        Catch ex As Exception
            ' Inside a Catch, Err still reflects the caught exception, so its number and
            ' description reach the log; nothing is rethrown, and the caller keeps whatever
            ' outputs were set before the failure.
            WriteToLog(Err.Number, Err.Description, "modglob", "GetBuiltinReportStatus")
        Finally
            ' The backend is checked again to pick matching close helpers; any backend other than
            ' Access takes the Ex helpers, even when cn and rs were never assigned.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If Not cn Is Nothing Then
                    CloseConnection(cn)
                End If
                If Not rs Is Nothing Then
                    Retval = True
                    CloseRecordset(rs, Retval)
                End If
            Else
                If Not cn Is Nothing Then
                    CloseDBConnectionEx(cn)
                End If
                If Not rs Is Nothing Then
                    CloseRecordsetEx(rs)
                End If

            End If
        End Try
    End Sub

#End Region

#Region "GetSearchReportStatus"
    ''' <summary>
    ''' Same flow as GetBuiltinReportStatus, but the status row is matched by TaskName instead of
    ''' ReportName.
    ''' </summary>
    Public Sub GetSearchReportStatus(ByRef strFolderPath As String, ByRef strReportID As String, ByRef strReportDBName As String, ByRef strStatus As String, ByVal strResName As String, ByRef ReportDate As String)
        Dim cn = Nothing
        Dim rs = Nothing
        Dim strSQL As String
        Dim Retval As Boolean = False
        Try
            strStatus = String.Empty
            ReportDate = String.Empty

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' [TaskName] replaces [ReportName] as the key column; everything else matches the
                ' built-in report query.
                strSQL = "Select [ReportStatus],[ReportDate] from tblStatus where [TaskName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)

                cn = CreateObject("ADODB.Connection")
                rs = CreateObject("ADODB.Recordset")

                If (OpenConnection(cn, strReportDBName) = True) Then
                    If OpenRecordSet(rs, strSQL, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockBatchOptimistic) = True Then
                        If Not rs.Eof Then
                            strStatus = rs("ReportStatus").value
                            ReportDate = rs("ReportDate").value
                        End If
                    End If
                    Retval = True
                    CloseRecordset(rs, Retval)
                End If

                CloseConnection(cn)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Uses the same prefix, strResName and tblStatus composition as the built-in
                ' report lookup.
                strSQL = "Select [ReportStatus],[ReportDate] from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblStatus] where [TaskName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)

                If (OpenDBConnectionEx(cn, strReportDBName) = True) Then
                    If (OpenRecordsetEx(cn, rs, strSQL)) Then
                        If Not rs.Eof Then
                            strStatus = rs("ReportStatus").value
                            ReportDate = rs("ReportDate").value
                        End If
                    End If
                    CloseRecordsetEx(rs)
                End If
                CloseDBConnectionEx(cn)

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "modglob", "GetSearchReportStatus")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If Not cn Is Nothing Then
                    CloseConnection(cn)
                End If
                If Not rs Is Nothing Then
                    Retval = True
                    CloseRecordset(rs, Retval)
                End If
            Else
                If Not cn Is Nothing Then
                    CloseDBConnectionEx(cn)
                End If
                If Not rs Is Nothing Then
                    CloseRecordsetEx(rs)
                End If

            End If
        End Try
    End Sub

#End Region

#Region "GetBuiltinReportStatus"
    ''' <summary>
    ''' Access-only lookup that returns just the status text, with no date output and no strResName,
    ''' using On Error instead of Try.
    ''' </summary>
    Public Sub GetBuiltinReportStatus_ORG(ByRef strFolderPath As String, ByRef strReportID As String, ByRef strReportDBName As String, ByRef strStatus As String)
        ' Any error jumps to L1, which logs and then resumes at L0 for cleanup; the normal path
        ' leaves at Exit Sub before reaching either label.
        On Error GoTo L1

        Dim cn = Nothing
        Dim rs = Nothing
        Dim strSQL As String
        Dim Retval As Boolean

        strStatus = ""

        strSQL = "Select [ReportStatus] from tblStatus where [ReportName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)

        cn = CreateObject("ADODB.Connection")
        rs = CreateObject("ADODB.Recordset")

        If (OpenConnection(cn, strReportDBName) = True) Then
            If OpenRecordSet(rs, strSQL, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockBatchOptimistic) = True Then
                If Not rs.Eof Then
                    strStatus = rs.fields("ReportStatus").value
                End If
            End If
            Retval = True
            CloseRecordset(rs, Retval)
        End If

        CloseConnection(cn)
        Exit Sub

L0:
        If Not cn Is Nothing Then
            CloseConnection(cn)
        End If

        If Not rs Is Nothing Then
            Retval = True
            CloseRecordset(rs, Retval)
        End If

        Exit Sub
' Logs under the name GetBuiltinReportStatus, so entries from this method and the Try-based one
' look the same in the log.
L1:     WriteToLog(Err.Number, Err.Description, "modglob", "GetBuiltinReportStatus")

        ' Resume clears the pending error and continues at the cleanup block.
        Resume L0
    End Sub
#End Region

#Region "Get permission report level options"
    ''' <summary>
    ''' Access-only option reader that opens the file through a Jet 4.0 connection string built from
    ''' strDBFullPath instead of going through OpenConnection.
    ''' </summary>
    Public Sub GetFolderPermReportLevelOptions_ORG(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean)
        ' Errors jump straight to cleanup with no logging, so a failure just leaves
        ' blnHideIdenticalPermissions False.
        On Error GoTo L0

        ''' To show (or)hide identical permissions in report
        Dim cn = Nothing
        Dim rs = Nothing

        blnHideIdenticalPermissions = False

        ''' Create a connection to the database.
        cn = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFullPath)

        ' State is an integer converted to Boolean, so any nonzero (open) state counts as True.
        If cn.State Then
            ''' Create a recordset
            rs = CreateObject("ADODB.Recordset")
            With rs
                .open("SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [ReportID] = " & Quotes(strReportID), cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                If .state Then
                    If Not .EOF Then ''' Only one record is expected to be fetched.
                        ' Only the exact value "Y" gives True; any other value, including "y",
                        ' gives False.
                        blnHideIdenticalPermissions = IIf(.Fields("Hide Identical Permissions").Value = "Y", True, False)
                    End If
                    .close()
                End If
            End With
            cn.Close()
        End If
        Exit Sub

L0:
        ' Each object is closed only if it exists and reports an open state, so an error part-way
        ' through opening doesn't cause a second failing Close.
        If Not rs Is Nothing Then
            If rs.state Then
                rs.Close()
            End If
        End If

        If Not cn Is Nothing Then
            If cn.State Then
                cn.Close()
            End If
        End If

        ' Drops both references once the objects are closed.
        cn = Nothing
        rs = Nothing

    End Sub
#End Region

#Region "GetFolderPermReportLevelOptions"
    ''' <summary>
    ''' Backend-aware form of the option reader; strResName is inserted into the SQL Server table
    ''' name, and strDBFullPath is handed to whichever open helper the backend selects.
    ''' </summary>
    Public Sub GetFolderPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String)
        On Error GoTo L0

        ''' To show (or)hide identical permissions in report
        Dim cn = Nothing
        Dim rs = Nothing
        ' cnSQL and cmdSQL are used only in the SQL Server part of the L0 cleanup.
        Dim cnSQL As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim cmdSQL As SqlClient.SqlCommand

        blnHideIdenticalPermissions = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ''' Create a connection to the database.
            cn = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")

            If (OpenConnection(cn, strDBFullPath)) Then
                If (OpenRecordSet(rs, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [ReportID] = " & Quotes(strReportID), cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)) Then
                    If Not rs.EOF Then ''' Only one record is expected to be fetched.
                        ' As in the Access-only reader, only "Y" turns the option on.
                        blnHideIdenticalPermissions = IIf(rs.Fields("Hide Identical Permissions").Value = "Y", True, False)
                    End If
                    CloseRecordset(rs, True)
                End If
                CloseConnection(cn)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If (OpenDBConnectionEx(cn, strDBFullPath)) Then

                ' Table name is GetSQLTablesName, then strResName, then
                ' tblFolderPermReportLevelOptions, bracketed as one identifier.
                If (OpenRecordsetEx(cn, rs, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblFolderPermReportLevelOptions] WHERE [ReportID] = " & Quotes(strReportID))) Then

                    If Not rs.EOF Then ''' Only one record is expected to be fetched.
                        blnHideIdenticalPermissions = IIf(rs.Fields("Hide Identical Permissions").Value = "Y", True, False)
                    End If
                    CloseRecordsetEx(rs)
                End If

                CloseDBConnectionEx(cn)
            End If
        End If

        Exit Sub

L0:
        ' The Access cleanup checks object state directly instead of calling the module's close
        ' helpers.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            If Not rs Is Nothing Then
                If rs.state Then
                    rs.Close()
                End If
            End If

            If Not cn Is Nothing Then
                If cn.State Then
                    cn.Close()
                End If
            End If
            cn = Nothing
            rs = Nothing

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(cnSQL)
            cnSQL = Nothing
            cmdSQL = Nothing

        End If

    End Sub
#End Region

#Region "GetBuiltinReportDataCollectionStatus"
    ''' <summary>
    ''' Finds the status row by CurrentWindowHandle; the caller supplies no database: Access opens
    ''' mGlob.CurrentPath("NTFSSABR.ark", True), and SQL Server uses GetSQLDBName with the fixed
    ''' BRtblStatus suffix and no strResName.
    ''' </summary>
    Public Sub GetBuiltinReportDataCollectionStatus(ByRef windowhandle As String, ByRef strStatus As String)
        On Error GoTo L1
        Dim cn = Nothing
        Dim rs = Nothing
        Dim strSQL As String
        Dim Retval As Boolean

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' strStatus is cleared inside each branch, and on SQL Server only after the connection
            ' opens, so a failed open or another backend leaves the caller's value unchanged.
            strStatus = ""
            strSQL = "Select [ReportStatus] from tblStatus where [CurrentWindowHandle]=" & Quotes(windowhandle)

            cn = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")

            If (OpenConnection(cn, mGlob.CurrentPath("NTFSSABR.ark", True)) = True) Then
                If OpenRecordSet(rs, strSQL, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockBatchOptimistic) = True Then
                    If Not rs.Eof Then
                        strStatus = rs.fields("ReportStatus").value
                    End If
                End If

                Retval = True
                CloseRecordset(rs, Retval)
            End If
            CloseConnection(cn)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(cn, ADConnectionManager.GetSQLDBName()) Then
                strStatus = ""
                ' Unlike the other SQL Server queries, the table name has no strResName part, only
                ' the prefix and BRtblStatus.
                strSQL = "Select [ReportStatus] from [" & ADConnectionManager.GetSQLTablesName() & "BRtblStatus] where [CurrentWindowHandle]=" & Quotes(windowhandle)

                If OpenRecordsetEx(cn, rs, strSQL) = True Then
                    If Not rs.Eof Then
                        strStatus = rs.fields("ReportStatus").value
                    End If
                End If
                CloseRecordsetEx(rs)
            End If
            CloseDBConnectionEx(cn)
        End If

        Exit Sub

L0:
        ' L0 does cleanup only when the backend is Access.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If Not cn Is Nothing Then
                CloseConnection(cn)
            End If

            If Not rs Is Nothing Then
                Retval = True
                CloseRecordset(rs, Retval)
            End If
        End If

        Exit Sub

L1:
        ' Logs the error, then Resume jumps to L0 so the Access objects are closed before
        ' returning.
        WriteToLog(Err.Number, Err.Description, "modglob", "GetBuiltinReportDataCollectionStatus")

        Resume L0
    End Sub

#End Region

End Module
End Namespace
