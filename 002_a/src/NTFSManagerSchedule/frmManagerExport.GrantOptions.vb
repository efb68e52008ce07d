' Loads a scheduled grant task's stored settings for the export form from the back-end database:
' account names, permission strings, the ACE type, the apply-onto name and mode, and the
' apply-rule flags. Each reader opens its own connection, runs one read-only query filtered by
' task name, copies the rows into ByRef outputs and closes everything. When BackEndDatabase is
' MSAccess that connection is a late-bound ADO one through the Jet OLE DB provider; otherwise it
' comes from OpenDBConnectionEx. The readers share no state apart from that setting, so they can
' be called in any order. Failures are logged and swallowed rather than raised, so callers get
' whatever was filled in before the error.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits Form

    ''' <summary>
    ''' Appends the Account Name of every row matching both reportId and taskName to accountsList,
    ''' in recordset order. The list is not cleared first, so entries already in it stay and
    ''' duplicate names are kept. With no matching rows the list is returned as passed in.
    ''' </summary>
    Private Sub PrepareAccountsList(ByVal reportId As String, ByVal taskName As String, ByVal databasePath As String, ByRef accountsList As List(Of String), ByVal tablePrefix As String)
        Dim found As Boolean
        Dim rowIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing

        Try
            ' The Access branch builds its own ADO connection to the file at databasePath; any
            ' other back end gets its connection from OpenDBConnectionEx with the same path.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connection = CreateObject("ADODB.Connection")
                connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databasePath)
            Else
                OpenDBConnectionEx(connection, databasePath)
            End If

            found = False
            ' State is converted to Boolean, so any nonzero ADO state counts as open. If the
            ' connection did not open, the method returns without reading anything and without
            ' logging.
            If connection.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    recordset = CreateObject("ADODB.Recordset")
                    ' 3 is the ADO client-side cursor location, matching adUseClient in the other
                    ' branch; in Open, 0 and 1 ask for a forward-only, read-only cursor.
                    recordset.CursorLocation = 3
                    recordset.Open("Select [Account Name] from [tblManagerAccountsList] where [ReportID] = " & Quotes(reportId) & " And [TaskName] = " & Quotes(taskName), connection, 0, 1)
                Else
                    ' The table name is GetSQLTablesName() followed by tablePrefix inside one pair
                    ' of brackets: if those give "A" and "B", the query reads
                    ' [ABtblManagerAccountsList].
                    OpenRecordsetEx_WithLocation(connection, recordset, "Select [Account Name] from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblManagerAccountsList] where [ReportID] = " & Quotes(reportId) & " And [TaskName] = " & Quotes(taskName), CursorLocationEnum.adUseClient)
                End If
                If recordset.State Then
                    rowIndex = -1
                    Do While Not recordset.EOF
                        rowIndex += 1
                        ' A null column value becomes an empty string through DBNull's ToString,
                        ' so a null name is still added as "".
                        accountsList.Add(recordset("Account Name").Value.ToString)
                        recordset.MoveNext()
                    Loop

                    ' The recordset is closed before its connection. Both explicit closes leave
                    ' State at 0, so the CloseIfOpen calls in Finally do nothing on the normal
                    ' path.
                    recordset.Close()
                End If

                connection.Close()
            End If
            ' Finally still runs after this Return.
            Return
        Catch ex As Exception
            ' The exception is logged with Err.Number and Err.Description and then swallowed, so
            ' the caller is not told, and accountsList keeps any names added before the failure.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareAccountsList")
        Finally
            ' On the error path these close whatever was left open, recordset first and then
            ' connection.
            CloseIfOpen(recordset)
            CloseIfOpen(connection)
            recordset = Nothing
            connection = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as PrepareAccountsList, but it reads tblManagerPermissions and appends each
    ''' Permissions value to permissionsList without clearing it first.
    ''' </summary>
    Private Sub PreparePermissionsList(ByVal reportId As String, ByVal taskName As String, ByVal databasePath As String, ByRef permissionsList As List(Of String), ByVal tablePrefix As String)
        Dim found As Boolean
        Dim rowIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing

        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connection = CreateObject("ADODB.Connection")
                connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databasePath)
            Else
                OpenDBConnectionEx(connection, databasePath)
            End If

            found = False
            If connection.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    recordset = CreateObject("ADODB.Recordset")
                    recordset.CursorLocation = 3
                    ' Unlike the accounts query, this one filters on taskName alone, so every
                    ' permission row for the task is returned whatever reportId is.
                    recordset.Open("Select [Permissions] from [tblManagerPermissions] where [TaskName] = " & Quotes(taskName), connection, 0, 1)
                Else
                    OpenRecordsetEx_WithLocation(connection, recordset, "Select [Permissions] from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblManagerPermissions] where [TaskName] = " & Quotes(taskName), CursorLocationEnum.adUseClient)
                End If
                If recordset.State Then
                    rowIndex = -1
                    Do While Not recordset.EOF
                        rowIndex += 1
                        permissionsList.Add(recordset("Permissions").Value.ToString)
                        recordset.MoveNext()
                    Loop

                    recordset.Close()
                End If

                connection.Close()
            End If
            Return
        Catch ex As Exception
            ' Logged and swallowed; permissionsList may hold only part of the task's permissions.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PreparePermissionsList")
        Finally
            CloseIfOpen(recordset)
            CloseIfOpen(connection)
            recordset = Nothing
            connection = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Reads the Name column for the task into aceType. Only one value comes back: each row
    ''' overwrites the previous one, so with several rows the last one read wins. With no rows,
    ''' aceType keeps the value the caller passed in.
    ''' </summary>
    Private Sub PrepareAceType(ByVal reportId As String, ByVal taskName As String, ByVal databasePath As String, ByRef aceType As String, ByVal tablePrefix As String)
        Dim found As Boolean
        Dim rowIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing

        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connection = CreateObject("ADODB.Connection")
                connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databasePath)
            Else
                OpenDBConnectionEx(connection, databasePath)
            End If

            found = False
            If connection.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    recordset = CreateObject("ADODB.Recordset")
                    recordset.CursorLocation = 3
                    recordset.Open("Select [Name] from [tblManagerAceTypes] where [TaskName] = " & Quotes(taskName), connection, 0, 1)
                Else
                    OpenRecordsetEx_WithLocation(connection, recordset, "Select [Name] from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblManagerAceTypes] where [TaskName] = " & Quotes(taskName), CursorLocationEnum.adUseClient)
                End If
                If recordset.State Then
                    rowIndex = -1
                    Do While Not recordset.EOF
                        rowIndex += 1
                        ' Example: rows "X" then "Y" leave aceType = "Y".
                        aceType = recordset("Name").Value.ToString
                        recordset.MoveNext()
                    Loop

                    recordset.Close()
                End If

                connection.Close()
            End If
            Return
        Catch ex As Exception
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareAceType")
        Finally
            CloseIfOpen(recordset)
            CloseIfOpen(connection)
            recordset = Nothing
            connection = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Fills applyOntoName and applyOntoMode from tblManagerApplyontoOption for the task. Both come
    ''' from the same row, so they stay paired, and the last row read sets both.
    ''' </summary>
    Private Sub PrepareApplyonto(ByVal reportId As String, ByVal taskName As String, ByVal databasePath As String, ByRef applyOntoName As String, ByRef applyOntoMode As String, ByVal tablePrefix As String)
        Dim found As Boolean
        Dim rowIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing

        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connection = CreateObject("ADODB.Connection")
                connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databasePath)
            Else
                OpenDBConnectionEx(connection, databasePath)
            End If

            found = False
            If connection.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    recordset = CreateObject("ADODB.Recordset")
                    recordset.CursorLocation = 3
                    recordset.Open("Select [Name],[Mode] from [tblManagerApplyontoOption] where [TaskName] = " & Quotes(taskName), connection, 0, 1)
                Else
                    OpenRecordsetEx_WithLocation(connection, recordset, "Select [Name],[Mode] from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblManagerApplyontoOption] where [TaskName] = " & Quotes(taskName), CursorLocationEnum.adUseClient)
                End If
                If recordset.State Then
                    rowIndex = -1
                    Do While Not recordset.EOF
                        rowIndex += 1
                        ' A null Name or Mode becomes "" here. That differs from the no-row case,
                        ' where both outputs keep the caller's values.
                        applyOntoName = recordset("Name").Value.ToString
                        applyOntoMode = recordset("Mode").Value.ToString
                        recordset.MoveNext()
                    Loop

                    recordset.Close()
                End If

                connection.Close()
            End If
            Return
        Catch ex As Exception
            ' If reading Mode fails after Name was set, applyOntoName holds the newer row while
            ' applyOntoMode keeps its earlier value.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareApplyonto")
        Finally
            CloseIfOpen(recordset)
            CloseIfOpen(connection)
            recordset = Nothing
            connection = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Reads eight columns of tblManagerSelectedApplyRules for the task into the eight ByRef string
    ''' outputs, each column going to the parameter of the matching name. Values arrive as strings,
    ''' with "" for nulls, and converting them is left to the caller.
    ''' </summary>
    Private Sub PrepareApplyRules(ByVal reportId As String, ByVal taskName As String, ByVal databasePath As String, ByRef resetAllAccountMode As String, ByRef resetExistAccountMode As String, ByRef modifyExistAccountMode As String, ByRef removeExplicitAccount As String, ByRef includeDescendants As String, ByRef allowInheritance As String, ByRef copyInheritance As String, ByRef removeInheritance As String, ByVal tablePrefix As String)
        Dim found As Boolean
        Dim rowIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing

        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connection = CreateObject("ADODB.Connection")
                connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & databasePath)
            Else
                OpenDBConnectionEx(connection, databasePath)
            End If

            found = False
            If connection.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    recordset = CreateObject("ADODB.Recordset")
                    recordset.CursorLocation = 3
                    recordset.Open("Select [ResetAllAccountMode],[ResetExistAccountMode],[ModifyExistAccountMode],[RemoveExplicitAccount],[IncludeDescendants],[AllowInheritance],[CopyInheritance],[RemoveInheritance] from [tblManagerSelectedApplyRules] where [TaskName] = " & Quotes(taskName), connection, 0, 1)
                Else
                    ' Same column list as the Access query; only the table-name prefixing differs.
                    OpenRecordsetEx_WithLocation(connection, recordset, "Select [ResetAllAccountMode],[ResetExistAccountMode],[ModifyExistAccountMode],[RemoveExplicitAccount],[IncludeDescendants],[AllowInheritance],[CopyInheritance],[RemoveInheritance] from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblManagerSelectedApplyRules] where [TaskName] = " & Quotes(taskName), CursorLocationEnum.adUseClient)
                End If
                If recordset.State Then
                    rowIndex = -1
                    Do While Not recordset.EOF
                        rowIndex += 1
                        ' All eight outputs are assigned per row in this order, so the last row
                        ' supplies every value. If an error occurs midway, the earlier outputs
                        ' hold the new row and the later ones keep their previous values.
                        resetAllAccountMode = recordset("ResetAllAccountMode").Value.ToString
                        resetExistAccountMode = recordset("ResetExistAccountMode").Value.ToString
                        modifyExistAccountMode = recordset("ModifyExistAccountMode").Value.ToString
                        removeExplicitAccount = recordset("RemoveExplicitAccount").Value.ToString
                        includeDescendants = recordset("IncludeDescendants").Value.ToString
                        allowInheritance = recordset("AllowInheritance").Value.ToString
                        copyInheritance = recordset("CopyInheritance").Value.ToString
                        removeInheritance = recordset("RemoveInheritance").Value.ToString
                        recordset.MoveNext()
                    Loop

                    recordset.Close()
                End If

                connection.Close()
            End If
            Return
        Catch ex As Exception
            ' Logged and swallowed like the other readers, leaving any partly assigned outputs as
            ' they are.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareApplyRules")
        Finally
            CloseIfOpen(recordset)
            CloseIfOpen(connection)
            recordset = Nothing
            connection = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Closes an ADO connection or recordset only when it exists and its State is not 0, meaning
    ''' closed. Any error from State or Close is discarded, so a failure on the recordset still lets
    ''' the caller's Finally go on to close the connection. Because the parameter is ByVal, it does
    ''' not clear the caller's variable; the callers set theirs to Nothing separately.
    ''' </summary>
    Private Shared Sub CloseIfOpen(ByVal adoObject As Object)
        Try
            If adoObject IsNot Nothing AndAlso adoObject.State <> 0 Then adoObject.Close()
        Catch
        End Try
    End Sub

End Class
End Namespace
