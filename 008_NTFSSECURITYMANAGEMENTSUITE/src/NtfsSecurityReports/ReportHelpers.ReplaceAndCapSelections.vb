' Reads the settings saved for a task from the permission manager database, for replace-permission
' tasks and for CAP apply and revoke tasks. Each method matches rows by task name and hands
' results back through ByRef parameters. It chooses the MS Access or SQL helpers from
' ADConnectionManager.BackEndDatabase, opening a connection and then a recordset, and closing them
' in reverse order. Single-value readers keep the value from the last row read, while list readers
' append every row to the caller's collection. Exceptions are logged and not rethrown, so a caller
' gets whatever was filled in before a failure.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports Pelvera.Windows.Application.Security
Imports RDP = Pelvera.ReportServices
Imports Pelvera.NTFSAuditor.Collector
Imports Pelvera.NTFSAuditor.Analyser
Imports Pelvera.NTFSChangeAuditor.Collector
Imports Pelvera.NTFSChangeAuditor.Analyser
Imports Pelvera.NTFSChangeAuditor.Utility.Shared
Imports Microsoft.VisualBasic.Logging
Imports System.Runtime.InteropServices.Marshal
Imports System.Data.SqlClient
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Module ReportHelpers

#Region "DeclareSection"



#End Region
    ''' <summary>
    ''' Gets the ACE name saved for a replace-permission task, from tblReplaceAceTypes (Access) or
    ''' PermissionManagertblReplaceAceTypes (SQL), and returns it through lstItem. Each row
    ''' overwrites lstItem, so rows "Read" then "Modify" leave "Modify". With no rows, a failed
    ''' connection or a failed query, lstItem keeps the value the caller passed in.
    ''' </summary>
    Public Sub GetSelectedAceListforReplacePerm(ByVal strTaskName As String, ByRef lstItem As String)
        Dim Connect As Boolean
        Dim ConADO As Object
        Dim rsADO As Object
        Connect = False
        Dim Open_Recordset As Boolean = False
        Dim Aces As String
        Try
            ' The backend setting is checked again at each open and close step. This keeps the
            ' open and close helpers in pairs: OpenConnection with CloseConnection, and
            ' OpenDBConnectionEx with CloseDBConnectionEx.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Only the Access branch creates the ADODB.Connection COM object here. The SQL
                ' branch passes ConADO to OpenDBConnectionEx without creating it first.
                ConADO = CreateObject("ADODB.Connection")
                Connect = OpenConnection(ConADO, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                Connect = OpenDBConnectionEx(ConADO, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            ' If the connection fails, no query runs, nothing is closed, and the output parameter
            ' is left as it was.
            If Connect Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsADO = CreateObject("ADODB.Recordset")
                    ' Access table names have no prefix, while on SQL the same table carries a
                    ' PermissionManager prefix. The task name goes through Quotes before it is
                    ' joined into the WHERE clause. A forward-only cursor is enough because the
                    ' rows are read in one pass.
                    Open_Recordset = OpenRecordSet(rsADO, "Select * from [tblReplaceAceTypes] where [TaskName]=" & Quotes(strTaskName), ConADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    Open_Recordset = OpenRecordsetEx(ConADO, rsADO, "Select * from [PermissionManagertblReplaceAceTypes] where [TaskName]=" & Quotes(strTaskName))
                End If
                If Open_Recordset Then
                    ' Rows are read only while the VB Err object reports no error. A nonzero
                    ' Err.Number skips the loop, but the recordset is still closed below.
                    If Err.Number = 0 Then
                        While Not rsADO.Eof
                            Aces = rsADO("Name").value.ToString
                            If Not IsDBNull(Aces) Then
                                ' Every row replaces the previous value, so only the last row's
                                ' Name is kept.
                                lstItem = Aces
                            End If
                            rsADO.Movenext()
                        End While
                    End If
                    ' The recordset is closed before its connection, and only when it was opened.
                    ' The close helper matches the open helper used for the current backend.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(ConADO)
                Else
                    CloseDBConnectionEx(ConADO)
                End If
            End If
        Catch ex As Exception
            ' The exception is logged with Err.Number and Err.Description and not rethrown, so a
            ' caller cannot tell a failed read from a task with no saved rows.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAceListforReplacePerm")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one dictionary entry per saved row of a replace-permission task to lstItem, keeping any
    ''' entries the dictionary already holds. The key is a one-item list holding Share Path. The
    ''' value is a two-item list: position 0 is User Name and position 1 is Old Permissions. The
    ''' caller must pass an existing dictionary, because this method only adds to it.
    ''' </summary>
    Public Sub GetSelectedEntriesforReplacePerm(ByVal strTaskName As String, ByRef lstItem As Dictionary(Of List(Of String), List(Of String)))
        Dim Connect As Boolean
        Dim ConADO As Object
        Dim rsADO As Object
        Connect = False
        Dim Open_Recordset As Boolean = False
        Dim strshare As List(Of String)
        Dim strUser As List(Of String)

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ConADO = CreateObject("ADODB.Connection")
                Connect = OpenConnection(ConADO, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                Connect = OpenDBConnectionEx(ConADO, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If Connect Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsADO = CreateObject("ADODB.Recordset")
                    Open_Recordset = OpenRecordSet(rsADO, "Select * from [tblReplaceSelectedEntries] where [TaskName]=" & Quotes(strTaskName), ConADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    Open_Recordset = OpenRecordsetEx(ConADO, rsADO, "Select * from [PermissionManagertblReplaceSelectedEntries] where [TaskName]=" & Quotes(strTaskName))
                End If
                If Open_Recordset Then
                    If Err.Number = 0 Then
                        While Not rsADO.Eof
                            ' Fresh lists are made for each row, so every entry owns its own key
                            ' and value lists. List(Of String) compares by reference, so two rows
                            ' with the same share path become two separate keys and do not raise a
                            ' duplicate-key error.
                            strshare = New List(Of String)
                            strUser = New List(Of String)
                            strshare.Add(rsADO("Share Path").value)
                            strUser.Add(rsADO("User Name").value)
                            ' The order of these two Add calls sets the positions readers rely on:
                            ' user name at 0, old permissions at 1.
                            strUser.Add(rsADO("Old Permissions").value)
                            lstItem.Add(strshare, strUser)
                            rsADO.Movenext()
                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(ConADO)
                Else
                    CloseDBConnectionEx(ConADO)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAceListforReplacePerm")
        End Try
    End Sub

    ''' <summary>
    ''' Appends the Folder Path of each saved row of a replace task to lstItems, in recordset order,
    ''' after any items already in the list. Rows "C:\A", null, "C:\B" add two items, "C:\A" and
    ''' "C:\B". Rows with a null path are skipped.
    ''' </summary>
    Public Sub GetSavedShareFolderListforReplace(ByVal strTaskName As String, ByRef lstItems As List(Of String))
        Dim Connect As Boolean
        Dim ConADO As Object
        Dim rsADO As Object
        Connect = False
        Dim Open_Recordset As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ConADO = CreateObject("ADODB.Connection")
                Connect = OpenConnection(ConADO, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                Connect = OpenDBConnectionEx(ConADO, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If Connect Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsADO = CreateObject("ADODB.Recordset")
                    Open_Recordset = OpenRecordSet(rsADO, "Select * from [tblReplaceSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), ConADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    Open_Recordset = OpenRecordsetEx(ConADO, rsADO, "Select * from [PermissionManagertblReplaceSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If Open_Recordset Then
                    If Err.Number = 0 Then
                        While Not rsADO.Eof
                            ' The null test runs on the raw field value before ToString. A DBNull
                            ' row is therefore dropped, where ToString alone would have added it
                            ' as an empty string.
                            If Not IsDBNull(rsADO("Folder Path").value) Then
                                lstItems.Add(rsADO("Folder Path").value.ToString)
                            End If
                            rsADO.Movenext()
                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(ConADO)
                Else
                    CloseDBConnectionEx(ConADO)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedSearchShareFolderList")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the Selected Policy saved in a revoke task's CAP details through lstItem. As in the
    ''' ACE reader above, the last row read wins, and if no rows are read the caller's value stays.
    ''' </summary>
    Public Sub GetSelectedCAPforRevokeCAP(ByVal strTaskName As String, ByRef lstItem As String)
        Dim Connect As Boolean
        Dim ConADO As Object
        Dim rsADO As Object
        Connect = False
        Dim Open_Recordset As Boolean = False
        Dim Aces As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ConADO = CreateObject("ADODB.Connection")
                Connect = OpenConnection(ConADO, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                Connect = OpenDBConnectionEx(ConADO, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If Connect Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsADO = CreateObject("ADODB.Recordset")
                    Open_Recordset = OpenRecordSet(rsADO, "Select * from [tblRevokeCentralPolicyDetails] where [TaskName]=" & Quotes(strTaskName), ConADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' The SQL table name is the Access name with the PermissionManager prefix, the
                    ' same pattern every reader in this module uses.
                    Open_Recordset = OpenRecordsetEx(ConADO, rsADO, "Select * from [PermissionManagertblRevokeCentralPolicyDetails] where [TaskName]=" & Quotes(strTaskName))
                End If
                If Open_Recordset Then
                    If Err.Number = 0 Then
                        While Not rsADO.Eof
                            Aces = rsADO("Selected Policy").value.ToString
                            If Not IsDBNull(Aces) Then
                                lstItem = Aces
                            End If
                            rsADO.Movenext()
                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(ConADO)
                Else
                    CloseDBConnectionEx(ConADO)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedRevokeCAP")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the two revoke flags of a task. RevokeAll comes from column RevokeCAP and
    ''' RevokeSpecified from RevokeSpecifiedCAP, which is the reverse of the parameter order. A flag
    ''' becomes True only when the stored value equals "Y"; "N" or any other text gives False. If
    ''' there are several rows, the last row sets both flags. If there are none, both keep their
    ''' incoming values.
    ''' </summary>
    Public Sub GetSelectedRevokeCAPOptions(ByVal strTaskName As String, ByRef RevokeSpecified As Boolean, ByRef RevokeAll As Boolean)
        Dim Connect As Boolean
        Dim ConADO As Object
        Dim rsADO As Object
        Connect = False
        Dim Open_Recordset As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ConADO = CreateObject("ADODB.Connection")
                Connect = OpenConnection(ConADO, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                Connect = OpenDBConnectionEx(ConADO, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If Connect Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsADO = CreateObject("ADODB.Recordset")
                    Open_Recordset = OpenRecordSet(rsADO, "Select * from [tblRevokeCAPOptions] where [TaskName]=" & Quotes(strTaskName), ConADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    Open_Recordset = OpenRecordsetEx(ConADO, rsADO, "Select * from [PermissionManagertblRevokeCAPOptions] where [TaskName]=" & Quotes(strTaskName))
                End If
                If Open_Recordset Then
                    If Err.Number = 0 Then
                        While Not rsADO.Eof
                            RevokeAll = IIf(rsADO("RevokeCAP").Value = "Y", True, False)
                            RevokeSpecified = IIf(rsADO("RevokeSpecifiedCAP").Value = "Y", True, False)
                            rsADO.Movenext()
                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(ConADO)
                Else
                    CloseDBConnectionEx(ConADO)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedRevokeCAPOptions")
        End Try
    End Sub
    ''' <summary>
    ''' Reads a revoke task's folder list together with its subfolder and file options. Each
    ''' non-null Folder Path is appended to lstItems. Applymode and IncludeFiles are reassigned on
    ''' every row, so their final values come from the last row. Example: rows (C:\A, Y, N) then
    ''' (C:\B, N, Y) give both paths, Applymode False and IncludeFiles True.
    ''' </summary>
    Public Sub GetSavedShareFolderListforRevokeCAP(ByVal strTaskName As String, ByRef lstItems As List(Of String), ByRef Applymode As Boolean, ByRef IncludeFiles As Boolean)
        Dim Connect As Boolean
        Dim ConADO As Object
        Dim rsADO As Object
        Connect = False
        Dim Open_Recordset As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ConADO = CreateObject("ADODB.Connection")
                Connect = OpenConnection(ConADO, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                Connect = OpenDBConnectionEx(ConADO, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If Connect Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsADO = CreateObject("ADODB.Recordset")
                    Open_Recordset = OpenRecordSet(rsADO, "Select * from [tblRevokeCAPSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), ConADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    Open_Recordset = OpenRecordsetEx(ConADO, rsADO, "Select * from [PermissionManagertblRevokeCAPSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If Open_Recordset Then
                    If Err.Number = 0 Then
                        While Not rsADO.Eof
                            If Not IsDBNull(rsADO("Folder Path").value) Then
                                lstItems.Add(rsADO("Folder Path").value.ToString)
                            End If
                            ' Applymode follows the "Include subFolders" column. Both flags are
                            ' read even on rows whose folder path is null, so such a row still
                            ' changes them.
                            Applymode = IIf(rsADO("Include subFolders").Value = "Y", True, False)
                            IncludeFiles = IIf(rsADO("Include Files").Value = "Y", True, False)
                            rsADO.Movenext()

                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(ConADO)
                Else
                    CloseDBConnectionEx(ConADO)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedSearchShareFolderListforRevokeCAP")
        End Try


    End Sub
    ''' <summary>
    ''' Returns the Selected Policy saved for a CAP apply task through lstItem. The last row read
    ''' wins, and if no rows are read the caller's value stays.
    ''' </summary>
    Public Sub GetSelectedCAPforApplyCAP(ByVal strTaskName As String, ByRef lstItem As String)
        Dim Connect As Boolean
        Dim ConADO As Object
        Dim rsADO As Object
        Connect = False
        Dim Open_Recordset As Boolean = False
        Dim Aces As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ConADO = CreateObject("ADODB.Connection")
                Connect = OpenConnection(ConADO, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                Connect = OpenDBConnectionEx(ConADO, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If Connect Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsADO = CreateObject("ADODB.Recordset")
                    ' This reads tblCentralPolicyDetails, not tblRevokeCentralPolicyDetails, which
                    ' GetSelectedCAPforRevokeCAP reads. Both tables supply the same Selected
                    ' Policy column, so only the table name tells the apply and revoke readers
                    ' apart.
                    Open_Recordset = OpenRecordSet(rsADO, "Select * from [tblCentralPolicyDetails] where [TaskName]=" & Quotes(strTaskName), ConADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    Open_Recordset = OpenRecordsetEx(ConADO, rsADO, "Select * from [PermissionManagertblCentralPolicyDetails] where [TaskName]=" & Quotes(strTaskName))
                End If
                If Open_Recordset Then
                    If Err.Number = 0 Then
                        While Not rsADO.Eof
                            Aces = rsADO("Selected Policy").value.ToString
                            If Not IsDBNull(Aces) Then
                                lstItem = Aces
                            End If
                            rsADO.Movenext()
                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If
                ' The connection is closed on every path that opened it, whether or not the
                ' recordset opened or returned rows.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(ConADO)
                Else
                    CloseDBConnectionEx(ConADO)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedCAPforApplyCAP")
        End Try
    End Sub


End Module
End Namespace
