' Reads per-report folder-level options from the report database into ByRef arguments. Each of the
' three methods checks ADConnectionManager.BackEnddatabase, then opens either an MS Access or a
' SQL Server connection and builds a SELECT for one options table. It copies the first matching
' row into its outputs and closes the recordset and connection. No method has an Exit Sub, so
' control always falls into the PropertiesError label, which serves as the cleanup step on success
' and as the error handler on failure. Option Strict Off is what allows the late-bound calls on
' the Object-typed Conn and RS and the implicit conversions of column values.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon
Partial Public Class Reports

    ''' <summary>
    ''' Sets includeFiles and includeMember from the "Include Files" and "Include Member" columns of
    ''' the row for reportId. These outputs are never reset here, so when there is no connection, no
    ''' recordset or no row, the caller's incoming values are kept.
    ''' </summary>
    Private Sub GetFolderPermReportOptions(ByVal dbPath As String, ByVal reportId As String, ByRef includeFiles As Boolean, ByRef includeMember As Boolean)
        ' Any runtime error jumps straight to cleanup. Outputs assigned before the failing
        ' statement keep what was written to them.
        On Error GoTo PropertiesError
        Dim Conn As Object = Nothing
        Dim RS As Object = Nothing
        Dim strSQL As String = String.Empty

        If ADConnectionManager.BackEnddatabase = backendDatabase.MSAccess Then
            'Open A Connection With Database

            If mGlob.OpenConnection(Conn, dbPath) Then
                ' The Access table name is fixed. The SQL Server branch below builds a prefixed
                ' name for the same table instead.
                strSQL = "SELECT * FROM [tblFolderPermReportLevelOptions]" & " " & _
                "WHERE [ReportID] = " & mGlob.Quotes(reportId)

                If mGlob.OpenRecordSet(RS, strSQL, Conn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer) Then
                    ' Only the first row is read. An empty result leaves both outputs as the
                    ' caller passed them.
                    If Not RS.EOF Then
                        ' Only the exact text "Y" gives True. For example, "Y" gives True, while
                        ' "N", "y" or any other text gives False.
                        includeFiles = IIf(RS("Include Files").Value = "Y", True, False)
                        includeMember = IIf(RS("Include Member").Value = "Y", True, False)
                    End If
                    mGlob.CloseRecordset(RS, True)
                End If

                'Close The Connection Object
                mGlob.CloseConnection(Conn)
            End If
        ElseIf ADConnectionManager.BackEnddatabase = backendDatabase.SQLServer Then
            'Open A Connection With Database
            If mGlob.OpenDBConnectionEx(Conn, dbPath) Then
                ' On SQL Server the table name is the concatenation of GetSQLTablesName, the data
                ' handler's task name and timestamp, and the base name. These must match the names
                ' the tables were created with, or the query fails and control jumps to cleanup.
                strSQL = "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions]" & " " & _
                    " WHERE [ReportID] = " & mGlob.Quotes(reportId)


                If mGlob.OpenRecordsetEx(Conn, RS, strSQL) Then
                    If Not RS.EOF Then
                        includeFiles = IIf(RS("Include Files").Value = "Y", True, False)
                        includeMember = IIf(RS("Include Member").Value = "Y", True, False)
                    End If
                    mGlob.CloseRecordsetEx(RS)
                End If
                mGlob.CloseDBConnectionEx(Conn)
            End If
        End If

' This label is reached on normal completion as well as on error, so the cleanup has to work
' whether the objects are open, already closed or were never created.
PropertiesError:
        If ADConnectionManager.BackEnddatabase = backendDatabase.MSAccess Then
            If Not (RS Is Nothing) Then
                ' A nonzero State is treated as True, so only an object that is still open is
                ' closed here.
                If RS.State Then RS.Close()
            End If
            If Not (Conn Is Nothing) Then
                If Conn.state Then Conn.Close()
            End If
            Conn = Nothing
            RS = Nothing
        ElseIf ADConnectionManager.BackEnddatabase = backendDatabase.SQLServer Then
            ' On the normal path these routines are called a second time, after the calls inside
            ' the branch above.
            mGlob.CloseRecordsetEx(RS)
            mGlob.CloseDBConnectionEx(Conn)
        End If

    End Sub

    ''' <summary>
    ''' Looks up the row in tblVulnerabilitiesFolderLevels matching both folderPath and reportId,
    ''' and copies its level flags, sub-folder depth and suffix into the outputs.
    ''' </summary>
    Private Sub GetVulnerabilitiesFolderLevels(ByVal dbPath As String, ByVal reportId As String, ByRef includeUpto As Boolean, ByRef includeOnlyOn As Boolean, ByRef includeAfter As Boolean, ByRef includeLeafNodes As Boolean, ByRef subFolderLevels As Short, ByRef suffixValue As String, ByRef folderPath As Object)
        On Error GoTo PropertiesError

        Dim Conn As Object = Nothing
        Dim RS As Object = Nothing
        Dim strSQL As String = String.Empty

        ' The outputs are reset first. A missing row or a failed connection therefore yields all
        ' flags False, zero levels and an empty suffix, rather than the caller's old values.
        includeUpto = False
        includeAfter = False
        includeOnlyOn = False
        includeLeafNodes = False
        subFolderLevels = 0
        suffixValue = String.Empty

        If ADConnectionManager.BackEnddatabase = backendDatabase.MSAccess Then
            'Open A Connection With Database

            If mGlob.OpenConnection(Conn, dbPath) Then
                strSQL = "SELECT * FROM [tblVulnerabilitiesFolderLevels]" & " " & _
                "WHERE [Folder Path] = " & mGlob.Quotes(folderPath) & " AND [ReportID] = " & mGlob.Quotes(reportId)

                If mGlob.OpenRecordSet(RS, strSQL, Conn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer) Then
                    If Not RS.EOF Then
                        ' Column values are assigned without conversion calls, relying on Option
                        ' Strict Off to coerce them to Boolean, Short and String.
                        includeUpto = RS("Include Upto").Value
                        includeOnlyOn = RS("Include OnlyOn").Value
                        includeAfter = RS("Include After").Value
                        includeLeafNodes = RS("Include LeafNodes").Value
                        ' A stored value outside the Short range raises an overflow and jumps to
                        ' cleanup. The three flags and the leaf-node flag read just before stay
                        ' set, while subFolderLevels keeps 0 and suffixValue stays empty.
                        subFolderLevels = RS("Sub-Folder Levels").Value
                        suffixValue = RS("Suffix Value").Value
                    End If
                    mGlob.CloseRecordset(RS, True)
                End If

                'Close The Connection Object
                mGlob.CloseConnection(Conn)
            End If
        ElseIf ADConnectionManager.BackEnddatabase = backendDatabase.SQLServer Then
            'Open A Connection With Database
            If mGlob.OpenDBConnectionEx(Conn, dbPath) Then
                strSQL = "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblVulnerabilitiesFolderLevels]" & " " & _
                " WHERE [Folder Path] = " & mGlob.Quotes(folderPath) & " AND [ReportID] = " & mGlob.Quotes(reportId)

                If mGlob.OpenRecordsetEx(Conn, RS, strSQL) Then
                    If Not RS.EOF Then
                        includeUpto = RS("Include Upto").Value
                        includeOnlyOn = RS("Include OnlyOn").Value
                        includeAfter = RS("Include After").Value
                        includeLeafNodes = RS("Include LeafNodes").Value
                        subFolderLevels = RS("Sub-Folder Levels").Value
                        suffixValue = RS("Suffix Value").Value
                    End If
                    mGlob.CloseRecordsetEx(RS)
                End If
                mGlob.CloseDBConnectionEx(Conn)
            End If
        End If

' This label serves as shared cleanup for success and failure, just as in
' GetFolderPermReportOptions.
PropertiesError:
        If ADConnectionManager.BackEnddatabase = backendDatabase.MSAccess Then
            If Not (RS Is Nothing) Then
                If RS.state Then RS.Close()
            End If

            If Not (Conn Is Nothing) Then
                If Conn.state Then Conn.Close()
            End If

            Conn = Nothing
            RS = Nothing
        ElseIf ADConnectionManager.BackEnddatabase = backendDatabase.SQLServer Then
            mGlob.CloseRecordsetEx(RS)
            mGlob.CloseDBConnectionEx(Conn)
        End If

    End Sub

    ''' <summary>
    ''' Same lookup and outputs as GetVulnerabilitiesFolderLevels, but against tblFolderLevelsBR,
    ''' and the column that reportId is matched against depends on the class-level IsSearchReport
    ''' flag.
    ''' </summary>
    Private Sub GetFolderLevelsBR(ByVal dbPath As String, ByVal reportId As String, ByRef includeUpto As Boolean, ByRef includeOnlyOn As Boolean, ByRef includeAfter As Boolean, ByRef includeLeafNodes As Boolean, ByRef subFolderLevels As Short, ByRef suffixValue As String, ByRef folderPath As Object)
        On Error GoTo PropertiesError

        Dim Conn As Object = Nothing
        Dim RS As Object = Nothing
        Dim strSQL As String = String.Empty

        ' The reset gives a row-not-found result the same defaults as in the vulnerabilities
        ' lookup.
        includeUpto = False
        includeAfter = False
        includeOnlyOn = False
        includeLeafNodes = False
        subFolderLevels = 0
        suffixValue = String.Empty

        If ADConnectionManager.BackEnddatabase = backendDatabase.MSAccess Then
            'Open A Connection With Database

            If mGlob.OpenConnection(Conn, dbPath) Then
                ' When IsSearchReport is True, reportId is compared with the TaskName column
                ' instead of ReportID. The flag must therefore be set before the call, or the
                ' wrong column is searched and defaults are returned.
                If IsSearchReport = True Then
                    strSQL = "SELECT * FROM [tblFolderLevelsBR]" & " " & _
                    "WHERE [Folder Path] = " & mGlob.Quotes(folderPath) & " AND [TaskName] = " & mGlob.Quotes(reportId)
                Else
                    strSQL = "SELECT * FROM [tblFolderLevelsBR]" & " " & _
                    "WHERE [Folder Path] = " & mGlob.Quotes(folderPath) & " AND [ReportID] = " & mGlob.Quotes(reportId)
                End If

                If mGlob.OpenRecordSet(RS, strSQL, Conn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer) Then
                    If Not RS.EOF Then
                        includeUpto = RS("Include Upto").Value
                        includeOnlyOn = RS("Include OnlyOn").Value
                        includeAfter = RS("Include After").Value
                        includeLeafNodes = RS("Include LeafNodes").Value
                        subFolderLevels = RS("Sub-Folder Levels").Value
                        suffixValue = RS("Suffix Value").Value
                    End If
                    mGlob.CloseRecordset(RS, True)
                End If

                'Close The Connection Object
                mGlob.CloseConnection(Conn)
            End If
        ElseIf ADConnectionManager.BackEnddatabase = backendDatabase.SQLServer Then

            'Open A Connection With Database
            If mGlob.OpenDBConnectionEx(Conn, dbPath) Then
                ' The SQL Server branch makes the same TaskName versus ReportID choice as the
                ' Access branch above.
                If IsSearchReport = True Then
                    strSQL = "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolderLevelsBR]" & " " & _
                            " WHERE [Folder Path] = " & mGlob.Quotes(folderPath) & " AND [TaskName] = " & mGlob.Quotes(reportId)
                Else
                    strSQL = "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolderLevelsBR]" & " " & _
                            " WHERE [Folder Path] = " & mGlob.Quotes(folderPath) & " AND [ReportID] = " & mGlob.Quotes(reportId)
                End If

                ' OpenRecordsetEx takes the connection first and the recordset second, the reverse
                ' of OpenRecordSet in the Access branch.
                If mGlob.OpenRecordsetEx(Conn, RS, strSQL) Then
                    If Not RS.EOF Then
                        includeUpto = RS("Include Upto").Value
                        includeOnlyOn = RS("Include OnlyOn").Value
                        includeAfter = RS("Include After").Value
                        includeLeafNodes = RS("Include LeafNodes").Value
                        subFolderLevels = RS("Sub-Folder Levels").Value
                        suffixValue = RS("Suffix Value").Value
                    End If
                    mGlob.CloseRecordsetEx(RS)
                End If
                mGlob.CloseDBConnectionEx(Conn)
            End If
        End If

' This cleanup is reached on both paths, as in the two methods above.
PropertiesError:
        If ADConnectionManager.BackEnddatabase = backendDatabase.MSAccess Then
            If Not (RS Is Nothing) Then
                If RS.state Then RS.Close()
            End If

            If Not (Conn Is Nothing) Then
                If Conn.state Then Conn.Close()
            End If

            Conn = Nothing
            RS = Nothing
        ElseIf ADConnectionManager.BackEnddatabase = backendDatabase.SQLServer Then
            ' On SQL Server, closing is left entirely to these routines, with no State check here.
            mGlob.CloseRecordsetEx(RS)
            mGlob.CloseDBConnectionEx(Conn)
        End If

    End Sub

End Class
