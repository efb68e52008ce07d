' Loads the revoke settings saved for a scheduled Manager task, keyed by the tree node's Name,
' from either an Access database through ADODB or the other back end through the common Ex
' helpers. All four routines take the same path: open a connection to the Manager info database,
' select the task's rows from one table, copy fields into ByRef outputs, then close the recordset
' and the connection. ADConnectionManager.BackEndDatabase is checked again at each of these steps,
' and the non-Access back end reads tables whose names carry a "Schedule" prefix. Errors are
' caught and written to the log rather than rethrown.
Option Strict Off
Option Explicit On
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Namespace NtfsSecurityReports
Partial Module ReportHelpers
#Region "Get Records from tblRevokeOptions in Manager Schedule Task"
    ''' <summary>
    ''' Fills nine ByRef flags from the task's option row; each flag becomes True only when its
    ''' column holds "Y". If the connection fails or no row matches, the flags keep whatever values
    ''' the caller passed in, so callers should set them before calling.
    ''' </summary>
    Public Sub GetSelectedRevokeOptionsSchedule(ByVal Node As TreeNode, ByRef RemoveAllAccount As Boolean, ByRef RemoveSelectedAccount As Boolean, ByRef RemoveallAccountoption As Boolean, ByRef RemoveseletedAccountoption As Boolean, ByRef RemoveallPermissions As Boolean, ByRef RemoveSelectedpermissions As Boolean, ByRef ExactPermission As Boolean, ByRef RemoveOrphanedAccount As Boolean, ByRef ReplacePermissions As Boolean)
        ' Declared without a type, so every member access below is late bound; the Access branch
        ' fills it with a COM ADODB connection, while the other branch hands it to
        ' OpenDBConnectionEx without creating it here.
        Dim objAccessConnection = Nothing
        Dim objAccessRecordset = Nothing
        Dim Result As Boolean = False
        Dim RecordFound As Boolean = False
        Try
            ' Both branches open the same MANAGER_INFO_DB entry, resolved by DbName for Access and
            ' by SingleSQLDbName for the other back end.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objAccessConnection = CreateObject("ADODB.Connection")
                Result = OpenConnection(objAccessConnection, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                Result = OpenDBConnectionEx(objAccessConnection, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If
            If Result Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objAccessRecordset = CreateObject("ADODB.Recordset")
                    ' A forward-only cursor is enough because the rows are read once, in order.
                    ' The task name is wrapped by Quotes and joined into the SQL text.
                    RecordFound = OpenRecordSet(objAccessRecordset, "Select * from [tblRevokeManageroptions] where [TaskName]=" & Quotes(Node.Name), objAccessConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' Same query against the schedule copy of the table used by the non-Access
                    ' back end.
                    RecordFound = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objAccessConnection, objAccessRecordset, "Select * from [ScheduletblRevokeManageroptions] where [TaskName]=" & Quotes(Node.Name))
                End If
                If RecordFound Then
                    ' The loop runs only while the VB Err object reports no pending error.
                    If Err.Number = 0 Then
                        ' Each pass overwrites every flag, so when several rows share the task
                        ' name the last row read decides the outputs; for example,
                        ' RevokeAllAccount values "Y" then "N" leave RemoveAllAccount False.
                        Do While Not objAccessRecordset.Eof
                            ' Any stored value other than "Y", such as "N", yields False.
                            RemoveAllAccount = IIf(objAccessRecordset("RevokeAllAccount").Value = "Y", True, False)
                            RemoveSelectedAccount = IIf(objAccessRecordset("RevokeSelectedAccount").Value = "Y", True, False)
                            RemoveallAccountoption = IIf(objAccessRecordset("RevokeAllAccountsoption").Value = "Y", True, False)
                            RemoveseletedAccountoption = IIf(objAccessRecordset("RevokeSelectedAccountsoption").Value = "Y", True, False)
                            RemoveallPermissions = IIf(objAccessRecordset("RevokeAllpermissions").Value = "Y", True, False)
                            RemoveSelectedpermissions = IIf(objAccessRecordset("RevokeSelectedpermissions").Value = "Y", True, False)
                            ExactPermission = IIf(objAccessRecordset("ExactPermissionMode").Value = "Y", True, False)
                            RemoveOrphanedAccount = IIf(objAccessRecordset("RevokeOrphanedAccount").Value = "Y", True, False)
                            ReplacePermissions = IIf(objAccessRecordset("ReplacePermissions").Value = "Y", True, False)
                            objAccessRecordset.Movenext()
                        Loop
                    End If
                    ' The recordset is closed only inside the RecordFound branch; the Access close
                    ' takes an extra True argument that the Ex close does not.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objAccessRecordset, True)
                    Else
                        CloseRecordsetEx(objAccessRecordset)
                    End If
                End If
                ' The connection is closed whenever it opened, including when no row matched.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objAccessConnection)
                Else
                    CloseDBConnectionEx(objAccessConnection)
                End If
            End If
        Catch ex As Exception
            ' Failures are logged from the Err object and swallowed, so outputs keep whatever was
            ' assigned before the exception.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedRevokeoptionsSchedule")
        End Try
    End Sub
    ''' <summary>
    ''' Appends each stored folder path for the task to lstItems, which is not cleared first, so
    ''' earlier entries remain and repeated paths are added again; the two checkbox flags are set on
    ''' every row.
    ''' </summary>
    Public Sub GetManagerRevokeShareFolderListSchedule(ByVal Node As TreeNode, ByRef lstItems As List(Of String), ByRef chkApplySubdirs As Boolean, ByRef chkFiles As Boolean)
        Dim objAccessConnection = Nothing
        Dim objAccessRecordset = Nothing
        Dim Result As Boolean = False
        Dim RecordFound As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objAccessConnection = CreateObject("ADODB.Connection")
                Result = OpenConnection(objAccessConnection, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                Result = OpenDBConnectionEx(objAccessConnection, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If
            If Result Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objAccessRecordset = CreateObject("ADODB.Recordset")
                    ' Rows come back in recordset order, and paths are appended in that same
                    ' order.
                    RecordFound = OpenRecordSet(objAccessRecordset, "Select * from [tblRevokeManagerSharedFoldersList] where [TaskName]=" & Quotes(Node.Name), objAccessConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    RecordFound = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objAccessConnection, objAccessRecordset, "Select * from [ScheduletblRevokeManagerSharedFoldersList] where [TaskName]=" & Quotes(Node.Name))
                End If
                If RecordFound Then
                    If Err.Number = 0 Then
                        Do While Not objAccessRecordset.Eof
                            If Not IsDBNull(objAccessRecordset("Folder Path").value.ToString) Then
                                lstItems.Add(objAccessRecordset("Folder Path").value.ToString)
                            End If
                            ' These columns are compared with Boolean True rather than "Y".
                            ' Because every row overwrites them, the last row wins: rows with
                            ' subfolders True, True, False leave chkApplySubdirs False.
                            chkApplySubdirs = IIf(objAccessRecordset("Include subFolders").Value = True, True, False)
                            chkFiles = IIf(objAccessRecordset("Include Files").Value = True, True, False)
                            objAccessRecordset.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objAccessRecordset, True)
                    Else
                        CloseRecordsetEx(objAccessRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objAccessConnection)
                Else
                    CloseDBConnectionEx(objAccessConnection)
                End If
            End If
        Catch ex As Exception
            ' Logged under this routine's name; lstItems may already hold the paths added before
            ' the failure.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerRevokeShareFolderListSchedule")
        End Try
    End Sub
    ''' <summary>
    ''' Collects the distinct start and end search strings stored for the task into two lists. Each
    ''' list is deduplicated on its own, including against values already present before the call,
    ''' so positions in the two lists need not correspond: rows (A,X) and (B,X) give starts [A,B]
    ''' and ends [X].
    ''' </summary>
    Public Sub GetSelectedRevokeFolderSearchSchedule(ByVal Node As TreeNode, ByRef SearchStartStringList As List(Of String), ByRef SearchEndStringList As List(Of String))
        Dim objAccessConnection = Nothing
        Dim objAccessRecordset = Nothing
        Dim Result As Boolean = False
        Dim RecordFound As Boolean = False
        ' Hold the current row's values; the lists themselves are filled straight from the
        ' recordset fields.
        Dim SearchStartString As String, SearchEndString As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objAccessConnection = CreateObject("ADODB.Connection")
                Result = OpenConnection(objAccessConnection, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                Result = OpenDBConnectionEx(objAccessConnection, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If
            If Result Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objAccessRecordset = CreateObject("ADODB.Recordset")
                    RecordFound = OpenRecordSet(objAccessRecordset, "Select * from [tblRevokeManagerFolderSearch] where [TaskName]=" & Quotes(Node.Name), objAccessConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    RecordFound = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objAccessConnection, objAccessRecordset, "Select * from [ScheduletblRevokeManagerFolderSearch] where [TaskName]=" & Quotes(Node.Name))
                End If
                If RecordFound Then
                    If Err.Number = 0 Then
                        Do While Not objAccessRecordset.Eof
                            ' Field values are turned into text with ToString before being stored.
                            If Not IsDBNull(objAccessRecordset("SearchStartString").value.ToString) Then
                                SearchStartString = objAccessRecordset("SearchStartString").value.ToString
                                ' List.Contains compares strings with the default ordinal,
                                ' case-sensitive equality, so "Share" and "share" are both kept.
                                If Not SearchStartStringList.Contains(objAccessRecordset("SearchStartString").value.ToString) Then
                                    SearchStartStringList.Add(objAccessRecordset("SearchStartString").value.ToString)
                                End If
                            End If
                            ' The end string is handled independently of the start string on the
                            ' same row.
                            If Not IsDBNull(objAccessRecordset("SearchEndString").value.ToString) Then
                                SearchEndString = objAccessRecordset("SearchEndString").value.ToString
                                If Not SearchEndStringList.Contains(objAccessRecordset("SearchEndString").value.ToString) Then
                                    SearchEndStringList.Add(objAccessRecordset("SearchEndString").value.ToString)
                                End If
                            End If
                            ' Advancing here is what ends the loop at Eof; without it the same row
                            ' would be read forever.
                            objAccessRecordset.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objAccessRecordset, True)
                    Else
                        CloseRecordsetEx(objAccessRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objAccessConnection)
                Else
                    CloseDBConnectionEx(objAccessConnection)
                End If
            End If
        Catch ex As Exception
            ' Logged under this routine's name; the lists may hold entries added before the
            ' failure.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedRevokeFolderSearchSchedule")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the task's level settings: three apply-mode flags, a leaf-node flag, a subfolder level
    ''' count and a suffix string. As in the other routines, outputs are changed only when a row is
    ''' read, and the last matching row wins.
    ''' </summary>
    Public Sub GetSelectedRevokeLevelsSchedule(ByVal Node As TreeNode, ByRef ApplyUpto As Boolean, ByRef ApplyOnlyon As Boolean, ByRef ApplyAfter As Boolean, ByRef ApplyLeafNodes As Boolean, ByRef Subfolderlevels As Integer, ByRef RevokeSuffix As String)
        Dim objAccessConnection = Nothing
        Dim objAccessRecordset = Nothing
        Dim Result As Boolean = False
        Dim RecordFound As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objAccessConnection = CreateObject("ADODB.Connection")
                Result = OpenConnection(objAccessConnection, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                Result = OpenDBConnectionEx(objAccessConnection, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If
            If Result Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objAccessRecordset = CreateObject("ADODB.Recordset")
                    RecordFound = OpenRecordSet(objAccessRecordset, "Select * from [tblRevokeManagerFolderLevels] where [TaskName]=" & Quotes(Node.Name), objAccessConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    RecordFound = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objAccessConnection, objAccessRecordset, "Select * from [ScheduletblRevokeManagerFolderLevels] where [TaskName]=" & Quotes(Node.Name))
                End If
                If RecordFound Then
                    If Err.Number = 0 Then
                        Do While Not objAccessRecordset.Eof
                            ' Each flag is True only for "Y"; the code does not require exactly
                            ' one of the three apply modes to be set.
                            ApplyUpto = IIf(objAccessRecordset("ApplyUptoNlevel").Value = "Y", True, False)
                            ApplyOnlyon = IIf(objAccessRecordset("ApplyonNlevel").Value = "Y", True, False)
                            ApplyAfter = IIf(objAccessRecordset("ApplyafterNlevel").Value = "Y", True, False)
                            ' Uses the lower-case value member; late binding resolves it to the
                            ' same Value property.
                            ApplyLeafNodes = IIf(objAccessRecordset("ApplyLeafNodes").value = "Y", True, False)
                            ' With Option Strict Off the field converts implicitly to Integer, so
                            ' a stored 3 sets Subfolderlevels to 3; a value that cannot convert
                            ' raises an exception that the Catch logs.
                            Subfolderlevels = objAccessRecordset("Subfolderlevel").value
                            ' The suffix is assigned as returned from the field, with no trimming
                            ' or conversion beyond the implicit cast to String.
                            RevokeSuffix = objAccessRecordset("RevokeSuffix").Value
                            objAccessRecordset.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objAccessRecordset, True)
                    Else
                        CloseRecordsetEx(objAccessRecordset)
                    End If
                End If
                ' Runs after the recordset is closed, keeping the close order the other routines
                ' use.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objAccessConnection)
                Else
                    CloseDBConnectionEx(objAccessConnection)
                End If
            End If
        Catch ex As Exception
            ' Logged under this routine's name; outputs set before the failure are kept.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedRevokeLevelsSchedule")
        End Try
    End Sub


#End Region


End Module
End Namespace
