' Stores single rows of folder-comparison results into a named results table: either basic folder
' properties or per-user permission entries. Each of the three Access-first routines checks
' whether the back end is Microsoft Access. If it is, the routine appends through a recordset
' opened on an empty query; otherwise it hands the same values to a matching InSQL routine that
' runs a parameterised INSERT on SQL Server. The SQL routines share AddInsertParameters, which
' binds values by position to @p0, @p1 and so on, so argument order must match each statement.
' Each store routine returns True once its insert is issued, and False when a connection fails to
' open or an exception is caught and logged.
Imports System.Data.SqlClient

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Writes one row of host, share, sub-folders value, folder path and owner. On Access, the
    ''' folder path is first resolved through GetLocationPath into strFolderPath. The database file
    ''' is also replaced through SwapDatabase when IsValidFileSize rejects the current one, so the
    ''' row may land in a different file than the one DatabaseName named on entry.
    ''' </summary>
    Private Function StoreBasicCompareFolderProperties(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal subFolders As String, ByVal folderPath As String, ByVal owner As String, ByVal trimPath As Boolean) As Boolean
        Dim RecordSet As Object = Nothing
        Dim Conn As Object = Nothing
        Dim strquery As String = String.Empty
        Dim strFolderPath As String = String.Empty
        Try

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                Call GetLocationPath(folderPath, strFolderPath, trimPath)
                ' The size check runs before the connection is opened, so a swapped DatabaseName
                ' is the file that CurrentPath resolves and OpenConnection uses below.
                If IsValidFileSize(CurrentPath(DatabaseName)) = False Then
                    DatabaseName = SwapDatabase(DatabaseName)

                End If

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Paths longer than 240 characters are shortened through CreateTrimmedPath
                    ' only when trimPath is set. For example, a 300-character path is trimmed when
                    ' trimPath is True and stored unchanged when it is False.
                    If trimPath Then If strFolderPath.Length > 240 Then If strFolderPath.Length > 240 Then strFolderPath = CreateTrimmedPath(strFolderPath)

                End If


                If NTFSSecurityManagementSuiteCommon.mGlob.OpenConnection(Conn, CurrentPath(DatabaseName)) Then
                    ' The condition 1=2 matches no rows, so the recordset carries only the table's
                    ' column layout and serves as a target for AddNew without reading any existing
                    ' data.
                    strquery = "SELECT * FROM " & tableName & " Where 1=2"

                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordSet(RecordSet, strquery, Conn, NTFSSecurityManagementSuiteCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSSecurityManagementSuiteCommon.mGlob.LockTypeEnum.adLockOptimistic, NTFSSecurityManagementSuiteCommon.mGlob.CursorLocationEnum.adUseClient) Then
                        RecordSet.AddNew()

                        ' Field names are the Access column captions with spaces and a hyphen, so
                        ' they must match the table's column names exactly or the assignment
                        ' fails.
                        RecordSet("Host Name") = hostName
                        RecordSet("Share Name") = shareName
                        RecordSet("Sub-Folders") = subFolders
                        RecordSet("Folder Path") = strFolderPath
                        RecordSet("Owner") = owner

                        If Err.Number <> 0 Then
                            RecordSet.CancelUpdate()
                            StoreBasicCompareFolderProperties = False
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicCompareFolderProperties-RecordSetStore")
                        End If
                        ' Update writes the pending row to the table; until then AddNew only
                        ' buffers it inside the recordset.
                        RecordSet.Update()

                        StoreBasicCompareFolderProperties = True
                    End If
                    ' The recordset is closed before the connection it was opened on, and the
                    ' connection is closed even when the recordset could not be opened.
                    NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(RecordSet, True)
                End If
                NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(Conn)
            Else
                ' For SQL Server the raw folderPath and trimPath are forwarded, path resolution
                ' happens inside the InSQL routine, and no database file size check or swap
                ' applies.
                StoreBasicCompareFolderProperties = StoreBasicCompareFolderPropertiesInSQL(tableName, hostName, shareName, subFolders, folderPath, owner, trimPath)
            End If
        Catch ex As Exception
            StoreBasicCompareFolderProperties = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderProperties")
            ' Cleanup here covers a failure after either object was created; on the normal path
            ' both are closed inside the Try.
            If RecordSet IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(RecordSet, True)
            If Conn IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(Conn)
        Finally
            Conn = Nothing
            RecordSet = Nothing
            strFolderPath = Nothing
        End Try
    End Function


    ''' <summary>
    ''' SQL Server counterpart of the basic-properties store. It resolves the path with
    ''' GetLocationPath, passing trimPath on, and opens a connection to the database named by
    ''' GetSQLDBName. It then inserts five values by position.
    ''' </summary>
    Private Function StoreBasicCompareFolderPropertiesInSQL(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal subFolders As String, ByVal folderPath As String, ByVal owner As String, ByVal trimPath As Boolean) As Boolean
        Dim objConnetion As New SqlConnection
        Dim ObjCommand As SqlCommand
        Dim strsql As String = String.Empty
        Dim strFolderPath As String = String.Empty

        Try
            Dim lsql As String
            Err.Number = 0
            Call GetLocationPath(folderPath, strFolderPath, trimPath)


            strsql = "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName & "].dbo." & tableName & " Where 1=2"
            If mFunctions.OpenSQLConnection(objConnetion, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName) Then


                ' The INSERT has no column list, so the table must accept exactly these five
                ' values in the order host name, share name, sub-folders, folder path, owner. A
                ' different layout is rejected by SQL Server or puts values in the wrong columns.
                lsql = "Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName & "].dbo." & tableName & " values (@p0,@p1,@p2,@p3,@p4)"

                ObjCommand = New SqlCommand(lsql, objConnetion)
                ' Argument order fixes the mapping: hostName becomes @p0 and owner becomes @p4, so
                ' reordering these arguments reorders the stored columns.
                AddInsertParameters(ObjCommand, hostName, shareName, subFolders, strFolderPath, owner)

                ObjCommand.ExecuteNonQuery()


                If Err.Number <> 0 Then
                    ObjCommand.Cancel()
                    StoreBasicCompareFolderPropertiesInSQL = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertfailureStoreBasicFolderPropertiesInSQL")
                End If
                StoreBasicCompareFolderPropertiesInSQL = True
            End If
            ' CloseSQLConnection runs whether or not OpenSQLConnection succeeded, as long as no
            ' exception was thrown first.
            mFunctions.CloseSQLConnection(objConnetion, True)


        Catch ex As Exception
            StoreBasicCompareFolderPropertiesInSQL = False
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreBasicCompareFolderPropertiesInSql")
            ' On failure only Close is called on the connection, rather than the
            ' CloseSQLConnection helper used on the normal path.
            If objConnetion IsNot Nothing Then objConnetion.Close()
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Writes one permission-comparison row with host, share, path, user, access details, change
    ''' and colour markers, and a serial number. Unlike the basic store, the Access branch neither
    ''' resolves the path through GetLocationPath nor checks the database file size. Folder Path is
    ''' written from folderPath exactly as received.
    ''' </summary>
    Private Function StoreComparisonFolderSecurity(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String,
                         ByVal subFolders As String, ByVal folderPath As String, ByVal userName As String, _
                         ByVal permissions As String, ByVal accessType As String, ByVal inherited As String,
                         ByVal applyTo As String, ByVal changeType As String, ByVal colorType As String, _
                         ByVal serialNo As Integer, ByVal trimPath As Boolean) As Boolean
        Dim bResult As Boolean = False
        Dim Conn As Object = Nothing
        Dim RecordSet As Object = Nothing
        Dim strquery As String = String.Empty
        Dim strFolderPath As String = String.Empty

        Try

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    If trimPath Then If strFolderPath.Length > 240 Then strFolderPath = CreateTrimmedPath(strFolderPath)

                End If
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenConnection(Conn, CurrentPath(DatabaseName)) Then

                    strquery = "SELECT * FROM " & tableName & " Where 1=2"
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordSet(RecordSet, strquery, Conn, NTFSSecurityManagementSuiteCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSSecurityManagementSuiteCommon.mGlob.LockTypeEnum.adLockOptimistic, NTFSSecurityManagementSuiteCommon.mGlob.CursorLocationEnum.adUseClient) Then

                        RecordSet.AddNew()

                        RecordSet("Host Name") = hostName
                        RecordSet("Folder Path") = folderPath
                        RecordSet("Share Name") = shareName
                        RecordSet("Sub-Folders") = subFolders
                        RecordSet("User Name") = userName
                        RecordSet("Permissions") = permissions
                        RecordSet("Access Type") = accessType
                        RecordSet("Inherited") = inherited
                        RecordSet("Apply To") = applyTo
                        RecordSet("Change Type") = changeType
                        RecordSet("Color Type") = colorType
                        ' S No receives serialNo, the only non-string value in the row.
                        RecordSet("S No") = serialNo

                        If Err.Number <> 0 Then
                            bResult = False
                            RecordSet.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity-Storedata")

                        End If

                        RecordSet.Update()
                        bResult = True
                    End If

                    NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(RecordSet, True)
                End If
                NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(Conn)


            Else
                ' On SQL Server the full argument list is forwarded in the same order as this
                ' function's own parameters.
                bResult = StoreComparisonFolderSecurityInSQL(tableName, hostName, shareName, subFolders, folderPath, userName, permissions, accessType, inherited, applyTo, changeType, colorType, serialNo, trimPath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreComparisonFolderSecurity")
            If RecordSet IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(RecordSet, True)
            If Conn IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(Conn)
        End Try
        ' bResult stays False when the connection or recordset fails to open or an exception is
        ' caught, because it is set True only after Update.
        Return bResult
    End Function


    ''' <summary>
    ''' Inserts a permission-comparison row on SQL Server using an explicit twelve-column list.
    ''' folderPath is bound as received, without the GetLocationPath step used by the basic store.
    ''' </summary>
    Private Function StoreComparisonFolderSecurityInSQL(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, _
                         ByVal subFolders As String, ByVal folderPath As String, ByVal userName As String, _
                         ByVal permissions As String, ByVal accessType As String, ByVal inherited As String, _
                         ByVal applyTo As String, ByVal changeType As String, ByVal colorType As String, _
                         ByVal serialNo As Integer, ByVal trimPath As Boolean) As Boolean
        Dim bResult As Boolean = False
        Dim objConnetion As New SqlConnection
        Dim ObjCommand As SqlCommand
        Dim strsql As String = String.Empty
        Dim strFolderPath As String = String.Empty
        Dim lsql As String = String.Empty

        Try
            strsql = "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName & "].dbo." & tableName & " Where 1=2"
            If mFunctions.OpenSQLConnection(objConnetion, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName) Then


                ' The explicit column list decouples the statement from the table's physical
                ' column order. Each @pN is tied to the Nth listed column, counting from zero; for
                ' example, @p1 goes to Folder Path and @p11 to S No.
                lsql = "Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName & "].dbo." & tableName & "([Host Name],[Folder Path],[Share Name],[Sub-Folders],[User Name],[Permissions],[Access Type],[Inherited],[Apply To],[Change Type],[Color Type],[S No]) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11)"
                ObjCommand = New SqlCommand(lsql, objConnetion)
                ' Arguments follow the column list exactly, from hostName and folderPath through
                ' to serialNo. Swapping any two stores values in the wrong columns, and the insert
                ' still succeeds when the types allow it.
                AddInsertParameters(ObjCommand, hostName, folderPath, shareName, subFolders, userName, permissions, accessType, inherited, applyTo, changeType, colorType, serialNo)
                ObjCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    bResult = False
                    Call ObjCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreComparisonFolderSecuritySQL")


                End If

                ' bResult becomes True once ExecuteNonQuery returns; a thrown exception skips this
                ' and is handled in the Catch.
                bResult = True
            End If
            mFunctions.CloseSQLConnection(objConnetion, True)


        Catch ex As Exception
            bResult = False
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreComparisonFolderSecuritySQL")
            If objConnetion IsNot Nothing Then objConnetion.Close()

        Finally
            objConnetion = Nothing
            ObjCommand = Nothing
            strFolderPath = Nothing

        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Stores a permission row keyed only by folder path, with no host or share columns. Its
    ''' parameters list accessType and inherited before permissions, while the InSQL routine it
    ''' falls back to takes permissions first.
    ''' </summary>
    Private Function StoreComparisonFolderSecurityByPath(ByVal tableName As String, ByVal folderPath As String, ByVal subFolders As String, ByVal userName As String, ByVal accessType As String, ByVal inherited As String, ByVal permissions As String, ByVal applyTo As String, ByVal changeType As String, ByVal colorType As String, ByVal serialNo As Integer, ByVal trimPath As Boolean) As Boolean
        Dim bResult As Boolean = False
        Dim Conn As Object = Nothing
        Dim RecordSet As Object = Nothing
        Dim strquery As String = String.Empty
        Dim strFolderPath As String = String.Empty

        Try

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    If trimPath Then If strFolderPath.Length > 240 Then strFolderPath = CreateTrimmedPath(strFolderPath)

                End If
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenConnection(Conn, CurrentPath(DatabaseName)) Then

                    strquery = "SELECT * FROM " & tableName & " Where 1=2"
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordSet(RecordSet, strquery, Conn, NTFSSecurityManagementSuiteCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSSecurityManagementSuiteCommon.mGlob.LockTypeEnum.adLockOptimistic, NTFSSecurityManagementSuiteCommon.mGlob.CursorLocationEnum.adUseClient) Then

                        RecordSet.AddNew()

                        ' The Access branch sets only these ten fields; any Host Name or Share
                        ' Name column in the table is left at its default.
                        RecordSet("Folder Path") = folderPath
                        RecordSet("Sub-Folders") = subFolders
                        RecordSet("User Name") = userName
                        RecordSet("Permissions") = permissions
                        RecordSet("Access Type") = accessType
                        RecordSet("Inherited") = inherited
                        RecordSet("Apply To") = applyTo
                        RecordSet("Change Type") = changeType
                        RecordSet("Color Type") = colorType
                        RecordSet("S No") = serialNo

                        If Err.Number <> 0 Then
                            bResult = False
                            RecordSet.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity-Storedata")

                        End If

                        RecordSet.Update()
                        bResult = True
                    End If

                    NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(RecordSet, True)
                End If
                NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(Conn)


            Else
                ' Arguments are reordered to match the InSQL signature: permissions is passed
                ' before accessType and inherited, following that routine's parameter order rather
                ' than this one's.
                bResult = StoreComparisonFolderSecurityByPathInSQL(tableName, folderPath, subFolders, userName, permissions, accessType, inherited, applyTo, changeType, colorType, serialNo, trimPath)

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreComparisonFolderSecurity")
            If RecordSet IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(RecordSet, True)
            If Conn IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(Conn)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' SQL Server version of the by-path store. It inserts ten named columns and binds parameters
    ''' in the order of the column list.
    ''' </summary>
    Private Function StoreComparisonFolderSecurityByPathInSQL(ByVal tableName As String, ByVal folderPath As String, ByVal subFolders As String, ByVal userName As String, ByVal permissions As String, ByVal accessType As String, ByVal inherited As String, ByVal applyTo As String, ByVal changeType As String, ByVal colorType As String, ByVal serialNo As Integer, ByVal trimPath As Boolean) As Boolean
        Dim bResult As Boolean = False
        Dim objConnetion As New SqlConnection
        Dim ObjCommand As SqlCommand
        Dim strsql As String = String.Empty
        Dim strFolderPath As String = String.Empty
        Dim lsql As String = String.Empty

        Try
            strsql = "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName & "].dbo." & tableName & " Where 1=2"
            If mFunctions.OpenSQLConnection(objConnetion, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName) Then


                ' The ten listed columns map to @p0 through @p9; for example, @p3 is Permissions
                ' and @p9 is S No.
                lsql = "Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName & "].dbo." & tableName & "([Folder Path],[Sub-Folders],[User Name],[Permissions],[Access Type],[Inherited],[Apply To],[Change Type],[Color Type],[S No]) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9)"
                ObjCommand = New SqlCommand(lsql, objConnetion)
                ' permissions is passed fourth because the column list places Permissions before
                ' Access Type, which differs from the Access-first caller's parameter order.
                AddInsertParameters(ObjCommand, folderPath, subFolders, userName, permissions, accessType, inherited, applyTo, changeType, colorType, serialNo)
                ObjCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    bResult = False
                    Call ObjCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreComparisonFolderSecuritySQL")


                End If

                ' As in the other SQL routines, True here means ExecuteNonQuery returned without
                ' throwing.
                bResult = True
            End If
            mFunctions.CloseSQLConnection(objConnetion, True)


        Catch ex As Exception
            bResult = False
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreComparisonFolderSecuritySQL")
            If objConnetion IsNot Nothing Then objConnetion.Close()

        Finally
            objConnetion = Nothing
            ObjCommand = Nothing
            strFolderPath = Nothing

        End Try
        Return bResult
    End Function

    Private Shared Sub AddInsertParameters(ByVal objCommand As SqlCommand, ByVal ParamArray values() As Object)
        For index As Integer = 0 To values.Length - 1
            ' A value of Nothing is replaced by String.Empty before binding, so an empty string is
            ' stored rather than a database null. For example, owner = Nothing in the basic store
            ' gives @p4 = "".
            objCommand.Parameters.AddWithValue("@p" & index, If(values(index), String.Empty))
        Next
    End Sub

End Class
