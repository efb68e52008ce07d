' Reads the saved replace and revoke settings for one task from the permission manager database
' and returns them through ByRef parameters. All four routines follow the same steps. Each picks
' the Access path (ADODB objects created late-bound through CreateObject) or the other backend
' path from ADConnectionManager.BackEndDatabase, opens a connection, and queries one table
' filtered by task name. It then copies column values into the caller's variables and closes the
' recordset before the connection, using the close helper that matches the backend. Flags are
' stored as "Y" text and converted to Boolean, and any exception is logged rather than raised to
' the caller.
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Fills the six replace-level outputs from the rows whose TaskName matches. Every row
    ''' overwrites the same variables, so with several matching rows the last one read wins. With no
    ''' matching rows the caller's values are left exactly as passed in.
    ''' </summary>
    Public Sub GetSelectedReplaceLevels(
    ByVal strTaskName As String, _
    ByRef ReplaceUpto As Boolean, _
    ByRef ReplaceOnlyon As Boolean, _
    ByRef ReplaceAfter As Boolean, _
    ByRef ReplaceLeafNodes As Boolean, _
    ByRef Subfolderlevels As Integer, _
    ByRef ReplaceSuffix As String
    )

        Dim mConnection As Object = Nothing
        Dim mRecordset As Object = Nothing
        Dim mConnStatus As Boolean = False
        Dim isOpen As Boolean = False
        Try
            ' The Access path builds its own ADODB connection and names the database through
            ' DbName. The other path hands mConnection, still Nothing, to OpenDBConnectionEx with
            ' the name from SingleSQLDbName.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mConnection = CreateObject("ADODB.Connection")
                mConnStatus = OpenConnection(mConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                mConnStatus = OpenDBConnectionEx(mConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            ' When the connection does not open, nothing is queried and no close helper is called.
            If mConnStatus = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mRecordset = CreateObject("ADODB.Recordset")
                    ' Table names differ by backend: Access uses the bare table name, while the
                    ' other backend prefixes it with PermissionManager. The task name passes
                    ' through Quotes before being joined into the WHERE clause.
                    isOpen = OpenRecordSet(mRecordset, "Select * from [tblReplaceLevels] where [TaskName]=" & Quotes(strTaskName), mConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    isOpen = mGlob.OpenRecordsetEx(mConnection, mRecordset, "Select * from [" & "PermissionManagertblReplaceLevels" & "] where [TaskName]=" & Quotes(strTaskName))
                End If


                If isOpen = True Then
                    ' Reading also depends on the Visual Basic Err object. If Err.Number is
                    ' nonzero here, the loop is skipped and the outputs keep their incoming
                    ' values, but the recordset is still closed below.
                    If Err.Number = 0 Then
                        Do While Not mRecordset.Eof
                            ' Only the exact text Y gives True; for example N, y or an empty
                            ' string all give False.
                            ReplaceUpto = IIf(mRecordset("ReplaceUpto").Value = "Y", True, False)
                            ReplaceOnlyon = IIf(mRecordset("ReplaceOnlyon").Value = "Y", True, False)
                            ReplaceAfter = IIf(mRecordset("ReplaceAfter").Value = "Y", True, False)
                            ReplaceLeafNodes = IIf(mRecordset("ReplaceLeafnodes").value = "Y", True, False)
                            ' The level and suffix are assigned straight from the field values,
                            ' relying on late-bound conversion to Integer and String; a stored 3
                            ' arrives as 3.
                            Subfolderlevels = mRecordset("SubFolderLevel").value
                            ReplaceSuffix = mRecordset("ReplaceSuffix").Value
                            ' The forward-only cursor reaches Eof only through MoveNext, so the
                            ' loop depends on this call to end.
                            mRecordset.Movenext()
                        Loop


                    End If
                    ' The recordset is released with the helper matching how it was opened, and
                    ' before its connection is closed.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(mRecordset, True)
                    Else
                        CloseRecordsetEx(mRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(mConnection)
                Else
                    CloseDBConnectionEx(mConnection)
                End If
            End If


        Catch ex As Exception
            ' Logs through Err.Number and Err.Description with this routine's name as the source,
            ' and does not rethrow, so the caller cannot tell a failure from a task with no saved
            ' row.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedReplaceLevels")
        End Try
    End Sub

    ''' <summary>
    ''' Appends the distinct start and end search strings saved for the task to the caller's lists.
    ''' Both lists must already exist, because Contains and Add are called on them directly. Entries
    ''' already in the lists are kept, and values are only ever added. A value already present,
    ''' whether from an earlier row or put there by the caller, is not added twice. For example,
    ''' StartStrings rows "a", "b", "a" add "a" and then "b".
    ''' </summary>
    Public Sub GetSelectedSearchoptions(
   ByVal strTaskName As String, _
   ByRef SearchStartStringList As List(Of String), _
   ByRef SearchEndStringList As List(Of String))

        Dim mConnection As Object = Nothing
        Dim mRecordset As Object = Nothing
        Dim mConnStatus As Boolean = False
        Dim isOpen As Boolean = False
        Dim val As String
        Dim val1 As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mConnection = CreateObject("ADODB.Connection")
                mConnStatus = OpenConnection(mConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                mConnStatus = OpenDBConnectionEx(mConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If mConnStatus = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mRecordset = CreateObject("ADODB.Recordset")
                    isOpen = OpenRecordSet(mRecordset, "Select * from [tblReplaceSearchStringlist] where [TaskName]=" & Quotes(strTaskName), mConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    isOpen = mGlob.OpenRecordsetEx(mConnection, mRecordset, "Select * from [" & "PermissionManagertblReplaceSearchStringlist" & "] where [TaskName]=" & Quotes(strTaskName))
                End If


                If isOpen = True Then
                    If Err.Number = 0 Then
                        Do While Not mRecordset.Eof
                            ' Start and end columns are checked for DBNull independently, so a row
                            ' may contribute only a start string, only an end string, or neither.
                            If Not IsDBNull(mRecordset("StartStrings").value) Then

                                val = mRecordset("StartStrings").value.ToString

                                ' List(Of String).Contains compares ordinally and
                                ' case-sensitively, so "Temp" and "temp" are both kept as separate
                                ' entries.
                                If Not SearchStartStringList.Contains(mRecordset("StartStrings").value.ToString) Then
                                    SearchStartStringList.Add(mRecordset("StartStrings").value.ToString)

                                End If

                            End If
                            ' Same de-duplicating append as for the start strings, applied to the
                            ' end-string list.
                            If Not IsDBNull(mRecordset("EndStrings").value) Then
                                val1 = mRecordset("EndStrings").value.ToString
                                If Not SearchEndStringList.Contains(mRecordset("EndStrings").value.ToString) Then
                                    SearchEndStringList.Add(mRecordset("EndStrings").value.ToString)

                                End If

                            End If
                            ' Advancing the cursor is what lets the loop reach Eof.
                            mRecordset.Movenext()
                        Loop


                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(mRecordset, True)
                    Else
                        CloseRecordsetEx(mRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(mConnection)
                Else
                    CloseDBConnectionEx(mConnection)
                End If
            End If


        Catch ex As Exception
            ' Strings appended before a failure stay in the caller's lists, because the lists are
            ' changed in place row by row.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedSearchoptions")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the two account-replacement flags from the task's row in the replace options table.
    ''' When several rows match, the last row read decides both flags. When no row matches, both
    ''' flags keep the values the caller passed.
    ''' </summary>
    Public Sub GetSelectedReplaceOptions(
   ByVal strTaskName As String, _
   ByRef ReplaceExistAccount As Boolean, _
   ByRef ReplaceNewAccount As Boolean)
        Dim mConnection As Object = Nothing
        Dim mRecordset As Object = Nothing
        Dim mConnStatus As Boolean = False
        Dim isOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mConnection = CreateObject("ADODB.Connection")
                mConnStatus = OpenConnection(mConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                mConnStatus = OpenDBConnectionEx(mConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If mConnStatus = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mRecordset = CreateObject("ADODB.Recordset")
                    isOpen = OpenRecordSet(mRecordset, "Select * from [tblReplaceoptions] where [TaskName]=" & Quotes(strTaskName), mConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    isOpen = mGlob.OpenRecordsetEx(mConnection, mRecordset, "Select * from [" & "PermissionManagertblReplaceoptions" & "] where [TaskName]=" & Quotes(strTaskName))
                End If
                If isOpen = True Then
                    If Err.Number = 0 Then
                        Do While Not mRecordset.Eof
                            ' Each flag is True only when its column holds exactly Y.
                            ReplaceExistAccount = IIf(mRecordset("ReplaceExistAccount").Value = "Y", True, False)
                            ReplaceNewAccount = IIf(mRecordset("ReplaceNewAccount").Value = "Y", True, False)
                            mRecordset.Movenext()
                        Loop


                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(mRecordset, True)
                    Else
                        CloseRecordsetEx(mRecordset)
                    End If
                End If
                ' The connection is closed after the recordset, using the close helper for the
                ' active backend.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(mConnection)
                Else
                    CloseDBConnectionEx(mConnection)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedReplaceoptions")
        End Try

    End Sub


    ''' <summary>
    ''' Reads nine revoke flags for the task. The output names do not match the column names: each
    ''' Remove output is filled from the matching Revoke column, and ExactPermission comes from
    ''' ExactPermissionMode. Note also that RemoveallAccountoption and RemoveseletedAccountoption
    ''' read the plural Accountsoption columns.
    ''' </summary>
    Public Sub GetSelectedRevokeOptions(
    ByVal strTaskName As String, _
    ByRef RemoveAllAccount As Boolean, _
    ByRef RemoveSelectedAccount As Boolean, _
    ByRef RemoveallAccountoption As Boolean, _
    ByRef RemoveseletedAccountoption As Boolean, _
    ByRef RemoveallPermissions As Boolean, _
    ByRef RemoveSelectedpermissions As Boolean, _
    ByRef ExactPermission As Boolean, _
   ByRef RemoveOrphanedAccount As Boolean, _
   ByRef ReplacePermissions As Boolean)
        Dim mConnection As Object = Nothing
        Dim mRecordset As Object = Nothing
        Dim mConnStatus As Boolean = False
        Dim isOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mConnection = CreateObject("ADODB.Connection")
                mConnStatus = OpenConnection(mConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                mConnStatus = OpenDBConnectionEx(mConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If mConnStatus = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mRecordset = CreateObject("ADODB.Recordset")
                    isOpen = OpenRecordSet(mRecordset, "Select * from [tblRevokeoptions] where [TaskName]=" & Quotes(strTaskName), mConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    isOpen = mGlob.OpenRecordsetEx(mConnection, mRecordset, "Select * from [" & "PermissionManagertblRevokeoptions" & "] where [TaskName]=" & Quotes(strTaskName))
                End If
                ' Only an open recordset is read and closed; the connection below is closed either
                ' way once it was opened.
                If isOpen = True Then
                    If Err.Number = 0 Then
                        Do While Not mRecordset.Eof
                            ' As in the other routines, the last matching row overwrites every
                            ' flag, and only the exact text Y gives True.
                            RemoveAllAccount = IIf(mRecordset("RevokeAllAccount").Value = "Y", True, False)
                            RemoveSelectedAccount = IIf(mRecordset("RevokeSelectedAccount").Value = "Y", True, False)
                            RemoveallAccountoption = IIf(mRecordset("RevokeAllAccountsoption").Value = "Y", True, False)
                            RemoveseletedAccountoption = IIf(mRecordset("RevokeSelectedAccountsoption").Value = "Y", True, False)
                            RemoveallPermissions = IIf(mRecordset("RevokeAllpermissions").Value = "Y", True, False)
                            RemoveSelectedpermissions = IIf(mRecordset("RevokeSelectedpermissions").Value = "Y", True, False)
                            ExactPermission = IIf(mRecordset("ExactPermissionMode").Value = "Y", True, False)
                            RemoveOrphanedAccount = IIf(mRecordset("RevokeOrphanedAccount").Value = "Y", True, False)
                            ' ReplacePermissions is read from the revoke options table, not the
                            ' replace options table used by GetSelectedReplaceOptions.
                            ReplacePermissions = IIf(mRecordset("ReplacePermissions").Value = "Y", True, False)
                            mRecordset.Movenext()
                        Loop

                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(mRecordset, True)
                    Else
                        CloseRecordsetEx(mRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(mConnection)
                Else
                    CloseDBConnectionEx(mConnection)
                End If
            End If
        Catch ex As Exception
            ' Outputs assigned before the failure keep their new values, while the rest keep what
            ' the caller passed in.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedRevokeOptions")
        End Try
    End Sub
End Module
End Namespace
