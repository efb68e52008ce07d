' Reads the saved settings of a scheduled revoke task out of a database and passes them back to
' the caller through ByRef lists and values. Each method takes the same path: open an ADO
' connection of the kind named by the shared BackEndDatabase setting, run one SELECT filtered by
' task name, copy each row into the caller's output, then close. On the SQL back end the table
' name is prefixed with ADConnectionManager.GetSQLTablesName and ReportTempTable; on Access the
' bare table name is used. Errors are written to the log file and not rethrown, so a caller keeps
' whatever was read before the failure.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSManagerSchedule
Partial Class frmManagerExport
    Inherits Form

#Region " Private Methods "

    ''' <summary>
    ''' Appends the Name of each tblRevokeManagerAceTypes row whose TaskName matches to AceTypeList.
    ''' The list is not cleared first, so calling twice with the same list holds every name twice.
    ''' If AceTypeList is Nothing, the first Add throws; the exception is caught and logged like any
    ''' other.
    ''' </summary>
    Private Sub PrepareAceTypeforRevoke(ReportID As String, TaskName As String, SearchDBPath As String, ByRef AceTypeList As List(Of String), ReportTempTable As String)

        Dim lngRow As Short, objConn As Object = Nothing, objRs As Object = Nothing

        Try

            ' Access files are opened directly through the Jet 4.0 OLE DB provider with
            ' SearchDBPath as the data source; for the other back end, OpenDBConnectionEx receives
            ' the same path and fills objConn by reference.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SearchDBPath)
            Else
                OpenDBConnectionEx(objConn, SearchDBPath)
            End If

            Dim TableExist As Boolean = False
            ' State is nonzero only for an open connection; when it is zero no query runs and the
            ' list is left as it was passed in.
            If objConn.State Then    'DB Connection is open
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRs = CreateObject("ADODB.Recordset")
                    ' 3 is ADO's adUseClient, the same cursor location the SQL branch asks for by
                    ' name; the 0 and 1 given to Open request a forward-only, read-only cursor,
                    ' which is all the single pass to EOF below needs.
                    objRs.CursorLocation = 3
                    objRs.Open("Select [Name] from [tblRevokeManagerAceTypes] where [TaskName] = " & Quotes(TaskName), objConn, 0, 1)
                Else
                    ' The whole prefixed name goes inside one pair of brackets: with a prefix "P"
                    ' and ReportTempTable "R_", the query reads from
                    ' [PR_tblRevokeManagerAceTypes].
                    OpenRecordsetEx_WithLocation(objConn, objRs, "Select [Name] from [" & ADConnectionManager.GetSQLTablesName & ReportTempTable & "tblRevokeManagerAceTypes] where [TaskName] = " & Quotes(TaskName), CursorLocationEnum.adUseClient)
                End If

                If objRs.State Then 'DB RS is open
                    lngRow = -1
                    While Not objRs.EOF()
                        'increase the row index
                        lngRow = lngRow + 1
                        AceTypeList.Add(objRs("Name").Value.ToString)
                        objRs.MoveNext()
                    End While
                    ' Closing here on success means the State checks in Finally find nothing open
                    ' and skip their Close calls.
                    objRs.Close()
                End If
                objConn.Close()
            End If

        Catch ex As Exception
            ' In VB.NET a caught exception also sets Err, so Err.Number and Err.Description
            ' describe ex; the caller sees no difference between a failed read and an empty one.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareAceTypeforRevoke", Nothing)
        Finally
            ' What is still open after a failure is closed here, then the references are released.
            If objRs IsNot Nothing AndAlso objRs.State Then objRs.Close()
            If objConn IsNot Nothing AndAlso objConn.State Then objConn.Close()
            objRs = Nothing
            objConn = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as PrepareAceTypeforRevoke, but appends the SID column of matching
    ''' tblRevokeManagerOrphanedSIDs rows to OrphanedSIDList, again without clearing it.
    ''' </summary>
    Private Sub PrepareOrphanedSIDsforRevoke(ReportID As String, TaskName As String, SearchDBPath As String, ByRef OrphanedSIDList As List(Of String), ReportTempTable As String)

        Dim lngRow As Short, objConn As Object = Nothing, objRs As Object = Nothing

        Try

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SearchDBPath)
            Else
                OpenDBConnectionEx(objConn, SearchDBPath)
            End If

            Dim TableExist As Boolean = False
            If objConn.State Then    'DB Connection is open
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRs = CreateObject("ADODB.Recordset")
                    objRs.CursorLocation = 3
                    objRs.Open("Select [SID] from [tblRevokeManagerOrphanedSIDs] where [TaskName] = " & Quotes(TaskName), objConn, 0, 1)

                Else
                    OpenRecordsetEx_WithLocation(objConn, objRs, "Select [SID] from [" & ADConnectionManager.GetSQLTablesName & ReportTempTable & "tblRevokeManagerOrphanedSIDs] where [TaskName] = " & Quotes(TaskName), CursorLocationEnum.adUseClient)

                End If


                If objRs.State Then 'DB RS is open
                    lngRow = -1
                    While Not objRs.EOF()
                        'increase the row index
                        lngRow = lngRow + 1
                        OrphanedSIDList.Add(objRs("SID").Value.ToString)
                        objRs.MoveNext()
                    End While
                    objRs.Close()
                End If

                objConn.Close()
            End If
        Catch ex As Exception
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareOrphanedSIDsforRevoke", Nothing)
        Finally
            ' Runs on both success and failure; after an exception in the middle of reading, the
            ' recordset or connection may still be open and is closed here before the references
            ' are dropped.
            If objRs IsNot Nothing AndAlso objRs.State Then objRs.Close()
            If objConn IsNot Nothing AndAlso objConn.State Then objConn.Close()
            objRs = Nothing
            objConn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills two lists in step from tblRevokeManagerFolderSearch: each row adds its
    ''' SearchStartString to StartingFolderList and its SearchEndString to EndFolderList. Callers
    ''' that pair the two by index depend on both lists being equally long when passed in.
    ''' </summary>
    Private Sub PrepareFolderSearchforRevoke(ReportID As String, TaskName As String, SearchDBPath As String, ByRef StartingFolderList As List(Of String), ByRef EndFolderList As List(Of String), ReportTempTable As String)

        Dim lngRow As Short, objConn As Object = Nothing, objRs As Object = Nothing

        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SearchDBPath)
            Else
                OpenDBConnectionEx(objConn, SearchDBPath)
            End If

            Dim TableExist As Boolean = False
            If objConn.State Then    'DB Connection is open
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRs = CreateObject("ADODB.Recordset")
                    objRs.CursorLocation = 3
                    objRs.Open("Select [SearchStartString],[SearchEndString] from [tblRevokeManagerFolderSearch] where [TaskName] = " & Quotes(TaskName), objConn, 0, 1)

                Else
                    OpenRecordsetEx_WithLocation(objConn, objRs, "Select [SearchStartString],[SearchEndString] from [" & ADConnectionManager.GetSQLTablesName & ReportTempTable & "tblRevokeManagerFolderSearch] where [TaskName] = " & Quotes(TaskName), CursorLocationEnum.adUseClient)
                End If


                If objRs.State Then 'DB RS is open
                    lngRow = -1
                    While Not objRs.EOF()
                        'increase the row index
                        lngRow = lngRow + 1
                        StartingFolderList.Add(objRs("SearchStartString").Value.ToString)
                        ' Both Adds run for every row, so index i of each list comes from the same
                        ' row; if the second Add throws, StartingFolderList ends one entry longer
                        ' than EndFolderList.
                        EndFolderList.Add(objRs("SearchEndString").Value.ToString)
                        objRs.MoveNext()
                    End While
                    objRs.Close()
                End If

                objConn.Close()
            End If
        Catch ex As Exception
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareFolderSearchforRevoke", Nothing)
        Finally
            If objRs IsNot Nothing AndAlso objRs.State Then objRs.Close()
            If objConn IsNot Nothing AndAlso objConn.State Then objConn.Close()
            objRs = Nothing
            objConn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads one task's folder-level options from tblRevokeManagerFolderLevels into six ByRef
    ''' variables instead of lists. With no matching row, every variable keeps the value the caller
    ''' passed in.
    ''' </summary>
    Private Sub PrepareFolderLevelsforRevoke(ReportID As String, TaskName As String, SearchDBPath As String, ByRef ApplyUptoLevel As String, ByRef ApplyOnLevel As String, ByRef ApplyAfterLevel As String, ByRef ApplyToLeafNodes As String, ByRef SubFolderLevel As Integer, ByRef RevokeSuffix As String, ReportTempTable As String)

        Dim lngRow As Short, objConn As Object = Nothing, objRs As Object = Nothing

        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SearchDBPath)
            Else
                OpenDBConnectionEx(objConn, SearchDBPath)
            End If

            Dim TableExist As Boolean = False
            If objConn.State Then    'DB Connection is open
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRs = CreateObject("ADODB.Recordset")
                    objRs.CursorLocation = 3
                    ' Column order in the SELECT does not matter to the loop, which reads each
                    ' field by name.
                    objRs.Open("Select [ApplyUptoNlevel],[ApplyonNlevel],[ApplyafterNlevel],[ApplyLeafNodes],[Subfolderlevel],[RevokeSuffix] from [tblRevokeManagerFolderLevels] where [TaskName] = " & Quotes(TaskName), objConn, 0, 1)

                Else
                    OpenRecordsetEx_WithLocation(objConn, objRs, "Select [ApplyUptoNlevel],[ApplyonNlevel],[ApplyafterNlevel],[ApplyLeafNodes],[Subfolderlevel],[RevokeSuffix] from [" & ADConnectionManager.GetSQLTablesName & ReportTempTable & "tblRevokeManagerFolderLevels] where [TaskName] = " & Quotes(TaskName), CursorLocationEnum.adUseClient)
                End If


                If objRs.State Then 'DB RS is open
                    lngRow = -1
                    ' Each row overwrites all six outputs, so with several matching rows the
                    ' values from the last row read are the ones returned.
                    While Not objRs.EOF()
                        'increase the row index
                        lngRow = lngRow + 1
                        ApplyUptoLevel = objRs("ApplyUptoNlevel").Value.ToString
                        ApplyOnLevel = objRs("ApplyonNlevel").Value.ToString
                        ApplyAfterLevel = objRs("ApplyafterNlevel").Value.ToString
                        ApplyToLeafNodes = objRs("ApplyLeafNodes").Value.ToString
                        ' CInt on the text form of Subfolderlevel throws for text that is not a
                        ' whole number; the Catch logs it, and RevokeSuffix keeps its earlier
                        ' value because its assignment comes after this line.
                        SubFolderLevel = CInt(objRs("Subfolderlevel").Value.ToString)
                        RevokeSuffix = objRs("RevokeSuffix").Value.ToString
                        objRs.MoveNext()
                    End While
                    objRs.Close()
                End If

                objConn.Close()
            End If
        Catch ex As Exception
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareFolderLevelsforRevoke", Nothing)
        Finally
            If objRs IsNot Nothing AndAlso objRs.State Then objRs.Close()
            If objConn IsNot Nothing AndAlso objConn.State Then objConn.Close()
            objRs = Nothing
            objConn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends each Folder Path from tblManagerSharedFoldersList to SharedFoldersList. Unlike the
    ''' other methods here, rows must match both ReportID and TaskName, so the same task saved under
    ''' another report contributes nothing.
    ''' </summary>
    Private Sub PrepareSharedFolders(ReportID As String, TaskName As String, SearchDBPath As String, ByRef SharedFoldersList As List(Of String), ReportTempTable As String)

        Dim lngRow As Short, objConn As Object = Nothing, objRs As Object = Nothing

        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SearchDBPath)
            Else
                OpenDBConnectionEx(objConn, SearchDBPath)
            End If

            Dim TableExist As Boolean = False
            If objConn.State Then    'DB Connection is open
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRs = CreateObject("ADODB.Recordset")
                    objRs.CursorLocation = 3
                    ' Both values pass through Quotes before being joined into the SQL text, just
                    ' as TaskName does in the other queries.
                    objRs.Open("Select [Folder Path] from [tblManagerSharedFoldersList] where [ReportID] = " & Quotes(ReportID) & " And [TaskName] = " & Quotes(TaskName), objConn, 0, 1)

                Else
                    OpenRecordsetEx_WithLocation(objConn, objRs, "Select [Folder Path] from [" & ADConnectionManager.GetSQLTablesName & ReportTempTable & "tblManagerSharedFoldersList] where [ReportID] = " & Quotes(ReportID) & " And [TaskName] = " & Quotes(TaskName), CursorLocationEnum.adUseClient)
                End If

                If objRs.State Then 'DB RS is open
                    lngRow = -1
                    While Not objRs.EOF()
                        'increase the row index
                        lngRow = lngRow + 1
                        ' The column name contains a space, which is why it is bracketed in the
                        ' SELECT; the same text with the space is the key used to read the field
                        ' here.
                        SharedFoldersList.Add(objRs("Folder Path").Value.ToString)
                        objRs.MoveNext()
                    End While
                    objRs.Close()
                End If
                objConn.Close()
            End If
        Catch ex As Exception
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareSharedFolders", Nothing)
        Finally
            If objRs IsNot Nothing AndAlso objRs.State Then objRs.Close()
            If objConn IsNot Nothing AndAlso objConn.State Then objConn.Close()
            objRs = Nothing
            objConn = Nothing
        End Try
    End Sub

#End Region

End Class
End Namespace
