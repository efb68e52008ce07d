' Loads the saved settings of a named Replace or Revoke task from the Permission Manager database
' into the caller's ByRef arguments. Every routine follows the same sequence: it picks the back
' end from ADConnectionManager.BackEndDatabase, opens a connection, opens a recordset filtered on
' TaskName, copies fields out, then closes the recordset and the connection. The MDB path uses
' ADODB objects made with CreateObject and tables named tbl..., while the other path goes through
' OpenDBConnectionEx and mGlob.OpenRecordsetEx against the same table names prefixed with
' PermissionManager. Errors are not returned to the caller; each routine logs them through
' mGlob.WriteToLog and leaves the outputs as far as they got.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region "Replace Permission Manager-Get Values"

    ''' <summary>
    ''' Reads the Apply-onto option stored for strTaskName. lstItems receives the Name column as
    ''' text, and mode is True only when the Mode column equals "Y". The loop overwrites both on
    ''' every row, so with several matching rows the last one wins. With no rows, or when the
    ''' connection or recordset fails to open, both keep the values the caller passed in.
    ''' </summary>
    Public Sub GetSelectedApplyontooptionforReplacePerm(ByVal strTaskName As String, ByRef lstItems As String, ByRef mode As Boolean)

        ' Declared without a type, so both hold Object and every ADO call made on them below is
        ' late bound.
        Dim oConnection
        Dim oRecordset
        Dim bRetVal As Boolean
        Dim bIsRecordsetOpened As Boolean

        oConnection = Nothing
        oRecordset = Nothing
        bRetVal = False

        Try
            ' The same BackEndDatabase test is repeated before each open and close. A connection
            ' opened by OpenConnection is closed by CloseConnection, and one opened by
            ' OpenDBConnectionEx is closed by CloseDBConnectionEx; recordsets are paired the same
            ' way.
            If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                oConnection = CreateObject("ADODB.Connection")
                bRetVal = OpenConnection(oConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                bRetVal = OpenDBConnectionEx(oConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            ' When the connection does not open, nothing else runs and the ByRef outputs stay as
            ' passed in.
            If bRetVal Then
                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    oRecordset = CreateObject("ADODB.Recordset")
                    ' The task name enters the WHERE clause through Quotes. A forward-only cursor
                    ' is enough because the rows are read once, front to back.
                    bIsRecordsetOpened = OpenRecordSet(oRecordset, "Select * from [tblReplaceApplyontoOption] where [TaskName]=" & Quotes(strTaskName), oConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bIsRecordsetOpened = mGlob.OpenRecordsetEx(oConnection, oRecordset, "Select * from [PermissionManagertblReplaceApplyontoOption] where [TaskName]=" & Quotes(strTaskName))
                End If

                If bIsRecordsetOpened Then
                    ' Err is the VB legacy error object. A nonzero number left over from earlier
                    ' calls skips the read loop, but the recordset is still closed below.
                    If Err.Number = 0 Then
                        Do While Not oRecordset.Eof
                            'Get ApplyontoOptions for selected TaskName
                            mode = IIf(oRecordset![Mode].Value = "Y", True, False)
                            ' The Name value goes through ToString, so a null Name gives an empty
                            ' lstItems rather than an exception.
                            lstItems = oRecordset("Name").value.tostring
                            oRecordset.Movenext()
                        Loop
                    End If

                    ' The recordset is closed before its connection and only inside the opened
                    ' branch, so a recordset that failed to open is never handed to the close
                    ' helpers.
                    If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                        CloseRecordset(oRecordset)
                    Else
                        CloseRecordsetEx(oRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If
        Catch ex As Exception
            '#### ERROR WHILE  GETTING SELECTED APPLY ONTO OPTIONS ####
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedApplyontooptionforReplacePerm")
        End Try
    End Sub

#Region "Replace Permissions-Get Selected Ace list"

    ''' <summary>
    ''' Stores in lstItem the Name of the replace ACE type selection saved for strTaskName. Only one
    ''' string comes back. Each non-null row overwrites the previous one, so the last non-null Name
    ''' wins. A task with no rows, or with only null names, leaves lstItem unchanged. Failures are
    ''' logged under the label GetSelectedAceList.
    ''' </summary>
    Public Sub GetSelectedAceListforReplace(ByVal strTaskName As String, ByRef lstItem As String)

        Dim oConnection
        Dim oRecordset
        Dim bRetVal As Boolean
        Dim bIsRecordsetOpened As Boolean
        Dim ReplaceAceList As String

        oConnection = Nothing
        oRecordset = Nothing
        bRetVal = False

        Try
            If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                oConnection = CreateObject("ADODB.Connection")
                bRetVal = OpenConnection(oConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                bRetVal = OpenDBConnectionEx(oConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If bRetVal Then
                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    oRecordset = CreateObject("ADODB.Recordset")
                    bIsRecordsetOpened = OpenRecordSet(oRecordset, "Select * from [tblReplaceSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName), oConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bIsRecordsetOpened = mGlob.OpenRecordsetEx(oConnection, oRecordset, "Select * from [PermissionManagertblReplaceSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName))
                End If

                If bIsRecordsetOpened Then
                    If Err.Number = 0 Then
                        Do While Not oRecordset.Eof
                            ' Converting before the null test does not throw, because
                            ' DBNull.Value.ToString() yields an empty string. The IsDBNull test
                            ' then keeps that empty text out of lstItem.
                            ReplaceAceList = oRecordset("Name").value.tostring
                            If Not IsDBNull(oRecordset("Name").value) Then
                                lstItem = ReplaceAceList
                            End If
                            oRecordset.Movenext()
                        Loop
                    End If

                    If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                        CloseRecordset(oRecordset)
                    Else
                        CloseRecordsetEx(oRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If

        Catch ex As Exception
            '#### ERROR WHILE  GETTING SELECTED ACE LIST ####
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAceList")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Appends each distinct non-null Name saved for strTaskName to lstSelectedAllowPerm, which the
    ''' caller must create first. Entries already in the list are kept, not cleared, so the result
    ''' is the union of the caller's list and the stored names. For example, an empty list and rows
    ''' Read, Write, Read give Read, Write.
    ''' </summary>
    Public Sub GetSelectedPermissionsforReplace(ByVal strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))

        Dim oConnection
        Dim oRecordset
        Dim bRetVal As Boolean = False
        Dim bIsRecordsetOpened As Boolean = False
        Dim perm As String

        oConnection = Nothing
        oRecordset = Nothing

        Try
            If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                oConnection = CreateObject("ADODB.Connection")
                bRetVal = OpenConnection(oConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                bRetVal = OpenDBConnectionEx(oConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If bRetVal Then
                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    oRecordset = CreateObject("ADODB.Recordset")
                    bIsRecordsetOpened = OpenRecordSet(oRecordset, "Select * from [tblReplaceSelectedPermissions] where [TaskName]=" & Quotes(strTaskName), oConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bIsRecordsetOpened = mGlob.OpenRecordsetEx(oConnection, oRecordset, "Select * from [PermissionManagertblReplaceSelectedPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If

                If bIsRecordsetOpened Then
                    ' Unlike the other readers, this loop has no Err.Number test, so a pending
                    ' legacy error does not stop the rows from being read.
                    Do While Not oRecordset.Eof

                        'Get Permissions Selected for Allow from Permissions recordset
                        If Not IsDBNull(oRecordset("Name").value) Then
                            perm = oRecordset("Name").value.tostring
                            ' List.Contains uses the default string comparer, which is
                            ' case-sensitive, so Read and read would both be added.
                            If Not lstSelectedAllowPerm.Contains(oRecordset("Name").value.tostring) Then
                                lstSelectedAllowPerm.Add(oRecordset("Name").value.tostring)
                            End If
                        End If
                        oRecordset.Movenext()
                    Loop

                    If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                        CloseRecordset(oRecordset)
                    Else
                        CloseRecordsetEx(oRecordset)
                    End If
                End If

                ' Closing the connection sits outside the bIsRecordsetOpened branch, so it also
                ' runs when only the recordset failed to open.
                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If
        Catch ex As Exception
            '#### ERROR WHILE GETTING SESLECTED PERMISSIONS ####
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedCommonPermissions")
        End Try
    End Sub


    ''' <summary>
    ''' Follows the same logic as GetSelectedApplyontooptionforReplacePerm but reads the
    ''' ReplaceSelectedApplyontoOption table. mode becomes True only for a Mode of "Y", lstItems
    ''' takes the Name text, and the last matching row wins. Failures are logged under the label
    ''' GetSelectedApplyontoOption.
    ''' </summary>
    Public Sub GetSelectedApplyontooptionforReplace(ByVal strTaskName As String, ByRef lstItems As String, ByRef mode As Boolean)

        Dim oConnection
        Dim oRecordset
        Dim bRetVal As Boolean
        Dim bIsRecordsetOpened As Boolean

        oConnection = Nothing
        oRecordset = Nothing
        bRetVal = False

        Try
            If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                oConnection = CreateObject("ADODB.Connection")
                bRetVal = OpenConnection(oConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                bRetVal = OpenDBConnectionEx(oConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If bRetVal Then
                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    oRecordset = CreateObject("ADODB.Recordset")
                    bIsRecordsetOpened = OpenRecordSet(oRecordset, "Select * from [tblReplaceSelectedApplyontoOption] where [TaskName]=" & Quotes(strTaskName), oConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bIsRecordsetOpened = mGlob.OpenRecordsetEx(oConnection, oRecordset, "Select * from [PermissionManagertblReplaceSelectedApplyontoOption] where [TaskName]=" & Quotes(strTaskName))
                End If

                If bIsRecordsetOpened Then
                    If Err.Number = 0 Then
                        Do While Not oRecordset.Eof
                            mode = IIf(oRecordset![Mode].Value = "Y", True, False)
                            lstItems = oRecordset("Name").value.tostring
                            oRecordset.Movenext()
                        Loop
                    End If

                    If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                        CloseRecordset(oRecordset)
                    Else
                        CloseRecordsetEx(oRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If
        Catch ex As Exception
            '#### ERROR WHILE  GETTING REPLACE SELECTED APPLY ONTO OPTIONS ####
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedApplyontoOption")
        End Try


    End Sub

#End Region

#Region "Revoke Permissions - Get Values"

    ''' <summary>
    ''' Reads only the row the recordset is positioned on when it opens; there is no loop, and at Eof
    ''' nothing is read. The ReportName parameter shadows the module-level ReportName field, so that field is
    ''' neither read nor changed here.
    ''' </summary>
    Public Sub GetReportDetailsforRevoke(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, ByRef UserProfileName As String, ByRef ShareProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True, Optional ByRef LocalGroup As Boolean = True, Optional ByRef GlobalGroup As Boolean = True)

        Dim oConnection
        Dim oRecordset
        Dim bRetVal As Boolean = False
        Dim bIsRecordsetOpened As Boolean = False
        ' These raw flag strings are turned into Booleans only after a row is read. At Eof the
        ' ByRef flags therefore keep the caller's values, or their True defaults when omitted.
        Dim isallusers As String = String.Empty
        Dim IsUser As String = String.Empty
        Dim IslocalGroup As String = String.Empty
        Dim IsGlobalGroup As String = String.Empty


        oConnection = Nothing
        oRecordset = Nothing

        Try
            If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                oConnection = CreateObject("ADODB.Connection")
                bRetVal = OpenConnection(oConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                bRetVal = OpenDBConnectionEx(oConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If bRetVal Then
                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    oRecordset = CreateObject("ADODB.Recordset")
                    bIsRecordsetOpened = OpenRecordSet(oRecordset, "Select * from [tblRevokeSearchReports] where [TaskName]=" & Quotes(ReportName), oConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bIsRecordsetOpened = mGlob.OpenRecordsetEx(oConnection, oRecordset, "Select * from [PermissionManagertblRevokeSearchReports] where [TaskName]=" & Quotes(ReportName))
                End If

                If bIsRecordsetOpened Then
                    ' Clearing the legacy error state just before the test means the Err.Number
                    ' check passes, so only Eof decides whether the row is read.
                    Err.Clear()
                    If Err.Number = 0 AndAlso Not oRecordset.Eof Then
                        ' Each field goes through ToString, so a null column yields an empty
                        ' string rather than an exception. In that case Description,
                        ' UserProfileName or ShareProfileName comes back empty.
                        Description = oRecordset("Description").value.tostring
                        isallusers = oRecordset("Type").value.tostring
                        UserProfileName = oRecordset("UserProfile").value.tostring
                        ShareProfileName = oRecordset("ShareProfile").value.tostring
                        IsUser = oRecordset("User").value.tostring
                        IslocalGroup = oRecordset("LocalGroup").value.tostring
                        IsGlobalGroup = oRecordset("GlobalGroup").value.tostring

                        ' A flag is True only for the exact text "Y"; "N", "y", empty or null text
                        ' all give False. Type fills blnIsAllUsers, and the User, LocalGroup and
                        ' GlobalGroup columns fill the matching optional ByRef arguments.
                        blnIsAllUsers = IIf(isallusers = "Y", True, False)
                        User = IIf(IsUser = "Y", True, False)
                        LocalGroup = IIf(IslocalGroup = "Y", True, False)
                        GlobalGroup = IIf(IsGlobalGroup = "Y", True, False)
                    End If

                    If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                        CloseRecordset(oRecordset)
                    Else
                        CloseRecordsetEx(oRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If

            End If
        Catch ex As Exception
            '#### ERROR WHILE GETTING SCHEDULED REVOKE REPORTS VALUE ####
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetReportDetailsforRevoke")
        End Try
    End Sub

#Region "Replace Permissions-Get Shared Folder List"

    ''' <summary>
    ''' Reads the Include subFolders and Include Files columns saved for strTaskName into the two
    ''' ByRef Booleans. As in the other readers, each row overwrites the last, so the final matching
    ''' row decides. With no rows, both flags keep the caller's values.
    ''' </summary>
    Public Sub GetSavedSearchShareFolderListforReplace(ByVal strTaskName As String, ByRef Includesubfolder As Boolean, ByRef Includefiles As Boolean)

        Dim oConnection
        Dim oRecordset
        Dim bRetVal As Boolean
        Dim bIsRecordsetOpened As Boolean

        oConnection = Nothing
        oRecordset = Nothing
        bRetVal = False

        Try
            If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                oConnection = CreateObject("ADODB.Connection")
                bRetVal = OpenConnection(oConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                bRetVal = OpenDBConnectionEx(oConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If bRetVal Then
                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    oRecordset = CreateObject("ADODB.Recordset")
                    bIsRecordsetOpened = OpenRecordSet(oRecordset, "Select * from [tblReplaceSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), oConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bIsRecordsetOpened = mGlob.OpenRecordsetEx(oConnection, oRecordset, "Select * from [PermissionManagertblReplaceSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If

                If bIsRecordsetOpened Then
                    If Err.Number = 0 Then
                        Do While Not oRecordset.Eof
                            'Get SharedFoldersList for selected TaskName
                            Includesubfolder = oRecordset("Include subFolders").Value
                            ' Field values are assigned to Boolean through late binding, so the
                            ' conversion happens at run time. A value that does not convert, such
                            ' as a null, raises an exception that the Catch logs. Because
                            ' Includesubfolder is assigned first, it may already hold this row's
                            ' value when that happens.
                            Includefiles = oRecordset("Include Files").Value
                            oRecordset.Movenext()
                        Loop
                    End If

                    If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                        CloseRecordset(oRecordset)
                    Else
                        CloseRecordsetEx(oRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If

        Catch ex As Exception
            '#### ERROR WHILE  GETTING SEARCHED FROM SHARE FOLDERS LIST  ####
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedSearchShareFolderList")
        End Try
    End Sub

#End Region
#End Region

End Module
End Namespace
