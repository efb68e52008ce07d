' Reads the saved settings of a copy or revoke task from the permission manager database. It works
' with two back ends, chosen by ADConnectionManager.BackEndDatabase: an Access database reached
' through late-bound ADODB objects, or a SQL database reached through the Ex helpers, whose table
' names carry a PermissionManager prefix. Each public routine follows the same steps. It opens a
' connection, selects the rows whose TaskName matches, and copies column values into ByRef
' arguments or appends them to a list the caller supplies. It then closes the recordset before the
' connection. Errors are written to the log, and two of the routines also call CloseReportObjects
' to release whatever was opened before the failure.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Module ReportHelpers

    'Get details of selected apply rules from tblCopySelectedApplyRules
    Public Sub GetSelectedApplyRulesforCopy(ByVal strTaskName As String, ByRef ResetAllExplicitAccount As Boolean, ByRef RemoveExplicit As Boolean, ByRef ResetExistAccount As Boolean, ByRef ModifyExistAccount As Boolean, ByRef AllowInheritance As Boolean, ByRef Copyinheritance As Boolean, ByRef RemoveInheritance As Boolean, ByRef SelectAll As Boolean, ByRef SelectExplicitOnly As Boolean, ByRef SelectInheritOnly As Boolean, ByRef IncludeDescendants As Boolean)
        ' The connection, the recordset and the two flags are declared outside the Try so that the
        ' Catch block can still pass them to CloseReportObjects. The flags record how far setup
        ' got before an exception.
        Dim cnCN As Object
        Dim rsRs As Object
        Dim blnDBfound As Boolean
        Dim blnisOpen As Boolean
        Try
            blnDBfound = False
            blnisOpen = False
            ' Only the Access branch creates an ADODB connection object here. On the SQL branch,
            ' cnCN is handed to OpenDBConnectionEx without being assigned first.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnCN = CreateObject("ADODB.Connection")
                blnDBfound = OpenConnection(cnCN, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnDBfound = OpenDBConnectionEx(cnCN, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If blnDBfound = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsRs = CreateObject("ADODB.Recordset")
                    ' The task name goes through Quotes and is then joined into the query text.
                    ' Both back ends select every column of the matching rows.
                    blnisOpen = OpenRecordSet(rsRs, "Select * from [tblCopySelectedApplyRules] where [TaskName]=" & Quotes(strTaskName), cnCN, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnisOpen = mGlob.OpenRecordsetEx(cnCN, rsRs, "Select * from [PermissionManagertblCopySelectedApplyRules] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnisOpen = True Then
                    ' A nonzero Err.Number skips reading the rows, but the recordset and the
                    ' connection are still closed below.
                    If Err.Number = 0 Then
                        ' Every matching row overwrites all eleven outputs, so if several rows
                        ' share the task name, the last row read wins. If no row matches, each
                        ' ByRef argument keeps the value the caller passed in.
                        Do While Not rsRs.Eof
                            ' A flag becomes True only when its column holds exactly "Y". Any
                            ' other value, such as "N" or a lowercase "y", gives False.
                            ResetAllExplicitAccount = IIf(rsRs("ResetAllAccountMode").Value = "Y", True, False)
                            RemoveExplicit = IIf(rsRs("RemoveExplicitAccount").Value = "Y", True, False)
                            ResetExistAccount = IIf(rsRs("ResetExistAccountMode").Value = "Y", True, False)
                            ModifyExistAccount = IIf(rsRs("ModifyExistAccountMode").Value = "Y", True, False)
                            AllowInheritance = IIf(rsRs("AllowInheritance").Value = "Y", True, False)
                            Copyinheritance = IIf(rsRs("CopyInheritance").Value = "Y", True, False)
                            RemoveInheritance = IIf(rsRs("RemoveInheritance").Value = "Y", True, False)
                            IncludeDescendants = IIf(rsRs("IncludeDescendants").value = "Y", True, False)
                            SelectAll = IIf(rsRs("SelectAll").Value = "Y", True, False)
                            SelectExplicitOnly = IIf(rsRs("SelectExplicitOnly").Value = "Y", True, False)
                            SelectInheritOnly = IIf(rsRs("SelectInheritOnly").Value = "Y", True, False)
                            rsRs.Movenext()
                        Loop
                    End If
                    ' The recordset is closed before its connection, and each close goes through
                    ' the helper that matches the back end that opened it.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsRs, True)
                    Else
                        CloseRecordsetEx(rsRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnCN)
                Else
                    CloseDBConnectionEx(cnCN)
                End If
            End If

        Catch e1 As Exception
            ' The log entry records the Err number and description, the fixed source string and
            ' this routine's name.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedApplyRulesforCopy")
            ' The flags decide what gets released. If the connection opened but the query failed,
            ' only the connection is closed.
            CloseReportObjects(cnCN, rsRs, blnDBfound, blnisOpen)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the distinct, non-null Name values stored for the task in the revoke ACE-type table
    ''' and appends them to lstItem. Entries already in the list are kept, and new values are added
    ''' in row order.
    ''' </summary>
    Public Sub GetSelectedAceListforRevoke(ByVal strTaskName As String, ByRef lstItem As List(Of String))
        ' Here the locals are declared inside the Try, and the Catch below only logs. It does not
        ' call CloseReportObjects.
        Try
            Dim cnCN As Object
            Dim rsRs As Object
            Dim blnDBfound As Boolean
            Dim blnisOpen As Boolean
            blnDBfound = False
            blnisOpen = False
            Dim strItem As String
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnCN = CreateObject("ADODB.Connection")
                blnDBfound = OpenConnection(cnCN, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnDBfound = OpenDBConnectionEx(cnCN, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If blnDBfound = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsRs = CreateObject("ADODB.Recordset")
                    blnisOpen = OpenRecordSet(rsRs, "Select * from [tblRevokeSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName), cnCN, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnisOpen = mGlob.OpenRecordsetEx(cnCN, rsRs, "Select * from [PermissionManagertblRevokeSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnisOpen = True Then
                    If Err.Number = 0 Then
                        Do While Not rsRs.Eof
                            ' Rows whose Name is DBNull are skipped. Any other value is turned
                            ' into text with ToString.
                            If Not (IsDBNull(rsRs("Name").value)) Then
                                strItem = rsRs("Name").value.ToString
                                ' The Contains check keeps the list free of duplicates, and
                                ' List(Of String) compares strings case-sensitively. For example,
                                ' rows "Read", "Read", null and "read" added to an empty list give
                                ' "Read", "read".
                                If Not (lstItem.Contains(strItem)) Then
                                    lstItem.Add(strItem)
                                End If

                            End If
                            rsRs.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsRs, True)
                    Else
                        CloseRecordsetEx(rsRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnCN)
                Else
                    CloseDBConnectionEx(cnCN)
                End If
            End If

        Catch e1 As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAceListforRevoke")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the distinct, non-null Name values stored for the task in the revoke permissions
    ''' table into lstSelectedAllowPerm. It follows the same connect, read and close steps as
    ''' GetSelectedAceListforRevoke.
    ''' </summary>
    Public Sub GetSelectedPermissionsforRevoke(ByVal strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        Try
            Dim cnCN As Object
            Dim rsRs As Object
            Dim blnDBfound As Boolean
            Dim blnisOpen As Boolean
            blnDBfound = False
            blnisOpen = False
            Dim strName As String
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnCN = CreateObject("ADODB.Connection")
                blnDBfound = OpenConnection(cnCN, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnDBfound = OpenDBConnectionEx(cnCN, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If blnDBfound = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsRs = CreateObject("ADODB.Recordset")
                    blnisOpen = OpenRecordSet(rsRs, "Select * from [tblRevokeSelectedPermissions] where [TaskName]=" & Quotes(strTaskName), cnCN, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnisOpen = mGlob.OpenRecordsetEx(cnCN, rsRs, "Select * from [PermissionManagertblRevokeSelectedPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If
                ' Unlike the other readers, this loop runs without checking Err.Number first.
                If blnisOpen = True Then
                    Do While Not rsRs.Eof
                        If Not (IsDBNull(rsRs("Name").value)) Then
                            strName = rsRs("Name").value.ToString
                            ' The Name field is read again for the duplicate check and for the
                            ' Add, so both use the same text as the null check above.
                            If Not (lstSelectedAllowPerm.Contains(rsRs("Name").value.ToString)) Then
                                lstSelectedAllowPerm.Add(rsRs("Name").value.ToString)
                            End If

                        End If
                        rsRs.Movenext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsRs, True)
                    Else
                        CloseRecordsetEx(rsRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnCN)
                Else
                    CloseDBConnectionEx(cnCN)
                End If
            End If

        Catch e1 As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedPermissionsforRevoke")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the folder-level options of a revoke task. These are the up-to, only-on and
    ''' after-level flags, the leaf-node flag, the level count and a suffix string, all returned
    ''' through ByRef arguments.
    ''' </summary>
    Public Sub GetSelectedRevokeLevels(ByVal strTaskName As String, ByRef ApplyUpto As Boolean, ByRef ApplyOnlyon As Boolean, ByRef ApplyAfter As Boolean, ByRef ApplyLeafNodes As Boolean, ByRef Subfolderlevels As Integer, ByRef RevokeSuffix As String)
        Dim cnCN As Object
        Dim rsRs As Object
        Dim blnDBfound As Boolean
        Dim blnisOpen As Boolean
        Try
            blnDBfound = False
            blnisOpen = False
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnCN = CreateObject("ADODB.Connection")
                blnDBfound = OpenConnection(cnCN, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnDBfound = OpenDBConnectionEx(cnCN, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If blnDBfound = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsRs = CreateObject("ADODB.Recordset")
                    blnisOpen = OpenRecordSet(rsRs, "Select * from [tblRevokeFolderLevels] where [TaskName]=" & Quotes(strTaskName), cnCN, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnisOpen = mGlob.OpenRecordsetEx(cnCN, rsRs, "Select * from [PermissionManagertblRevokeFolderLevels] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnisOpen = True Then
                    If Err.Number = 0 Then
                        ' As with the apply rules, each row overwrites every output, so the last
                        ' row for the task decides the result. If no row matches, the caller's
                        ' values stay unchanged.
                        Do While Not rsRs.Eof
                            ApplyUpto = IIf(rsRs("ApplyUptoNlevel").Value = "Y", True, False)
                            ApplyOnlyon = IIf(rsRs("ApplyonNlevel").Value = "Y", True, False)
                            ApplyAfter = IIf(rsRs("ApplyafterNlevel").Value = "Y", True, False)
                            ApplyLeafNodes = IIf(rsRs("ApplyLeafNodes").value = "Y", True, False)
                            ' Subfolderlevel is assigned straight to an Integer. The conversion
                            ' from the field value is done implicitly by Visual Basic.
                            Subfolderlevels = rsRs("Subfolderlevel").value
                            ' RevokeSuffix is taken as stored, without a null check, unlike the
                            ' Name reads in the list routines.
                            RevokeSuffix = rsRs("RevokeSuffix").Value
                            rsRs.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsRs, True)
                    Else
                        CloseRecordsetEx(rsRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnCN)
                Else
                    CloseDBConnectionEx(cnCN)
                End If
            End If

        Catch e1 As Exception
            ' After logging, the cleanup helper closes only the objects whose flags show they were
            ' opened.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedRevokeLevels")
            CloseReportObjects(cnCN, rsRs, blnDBfound, blnisOpen)
        End Try
    End Sub

    ''' <summary>
    ''' Releases the objects left open when a reader fails. The recordset is closed before the
    ''' connection, and each is closed only if its flag is True. The back end is checked again so
    ''' that the close helper matches the one that opened the object.
    ''' </summary>
    Private Sub CloseReportObjects(ByRef cnCN As Object, ByRef rsRs As Object, ByVal blnDBfound As Boolean, ByVal blnisOpen As Boolean)
        ' Errors raised while closing are logged here and not thrown again. This keeps the
        ' caller's Catch block from raising a second exception.
        Try
            If blnisOpen = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rsRs, True)
                Else
                    CloseRecordsetEx(rsRs)
                End If
            End If
            If blnDBfound = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnCN)
                Else
                    CloseDBConnectionEx(cnCN)
                End If
            End If
        Catch e1 As Exception
            ' The log entry names this helper, not the routine that called it, so the first log
            ' entry shows where the original failure happened.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "CloseReportObjects")
        End Try
    End Sub

End Module
End Namespace
