' Reads the stored settings of scheduled revoke and replace-permission tasks from either an Access
' MDB file or SQL Server, whichever ADConnectionManager.BackEndDatabase selects. Each loader
' follows the same path: open a connection, open a forward-only recordset filtered on the task
' name, copy columns into ByRef arguments or caller-owned collections, then close the recordset
' and connection through the helpers of the same backend. Any exception is caught and written to
' the log, so callers keep whatever was filled in before the failure. The module also declares
' shared enums and interop structures, among them the ADO cursor and lock constants the loaders
' pass to OpenRecordSet.
Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Appends the distinct, non-blank SearchStartString and SearchEndString values of task
    ''' strTaskName to the two caller-owned lists. On SQL Server the table name is built from
    ''' GetSQLTablesName(), then strResName, then the base table name. On MDB the bare table name is
    ''' used.
    ''' </summary>
    Public Sub LoadRevokeFolderSearchForTaskScheduler(ByRef StartStringlist As List(Of String), ByRef EndStringlist As List(Of String), ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim cnnADO As Object = Nothing
        Dim rsADO As Object = Nothing
        Dim blnOK As Boolean = False
        Dim ret As Boolean = False
        Dim strSearchStartString, strSearchEndString As String

        Try
            ' The backend is tested again before each open and close, so the close helper always
            ' matches the one that opened the object. The MDB branch creates a late-bound ADODB
            ' connection; the SQL branch leaves creation to OpenDBConnectionEx.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                cnnADO = CreateObject("ADODB.Connection")
                blnOK = OpenConnection(cnnADO, strDBName)
            Else
                blnOK = OpenDBConnectionEx(cnnADO, strDBName)
            End If

            If blnOK = True Then

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    rsADO = CreateObject("ADODB.Recordset")
                    ret = OpenRecordSet(rsADO, "Select * from [tblRevokeManagerFolderSearch] where [TaskName]=" & Quotes(strTaskName), cnnADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ret = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cnnADO, rsADO, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strResName & "tblRevokeManagerFolderSearch] where [TaskName]=" & Quotes(strTaskName))
                End If

                ' Rows are read and the recordset is closed only when the open succeeded. The
                ' connection is closed either way once blnOK is True.
                If ret = True Then
                    Do While Not rsADO.Eof
                        If Not (IsDBNull(rsADO("SearchStartString").value.ToString())) Then
                            strSearchStartString = rsADO("SearchStartString").value.ToString()

                            ' The lists are appended to, not cleared, so this Contains check also
                            ' skips values the caller already had. For example, rows "A", "A" and
                            ' " " on a fresh list leave just "A".
                            If Not (StartStringlist.Contains(rsADO("SearchStartString").value.ToString())) Then

                                ' Empty and whitespace-only strings never enter the list.
                                If Not (String.IsNullOrWhiteSpace(rsADO("SearchStartString").value.ToString())) Then
                                    StartStringlist.Add(rsADO("SearchStartString").value.ToString())
                                End If

                            End If

                        End If


                        ' End strings are filtered independently of start strings, so one row can
                        ' add to one list and not the other. The two lists therefore cannot be
                        ' paired by index.
                        If Not (IsDBNull(rsADO("SearchEndString").value.ToString())) Then
                            strSearchEndString = rsADO("SearchEndString").value.ToString()

                            If Not (EndStringlist.Contains(rsADO("SearchEndString").value.ToString())) Then
                                If Not (String.IsNullOrWhiteSpace(rsADO("SearchEndString").value.ToString())) Then
                                    EndStringlist.Add(rsADO("SearchEndString").value.ToString())
                                End If
                            End If
                        End If

                        rsADO.MoveNext()
                    Loop

                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    CloseConnection(cnnADO)
                Else
                    CloseDBConnectionEx(cnnADO)
                End If
            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadRevokeFolderSearchForTaskScheduler")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the Name column of task strTaskName's replace-ACE-type rows into AceType. Each row
    ''' overwrites the previous value, so the last row read wins. If no row matches, or the open
    ''' fails, AceType keeps the value the caller passed in.
    ''' </summary>
    Public Sub LoadAceTypeListForReplacePermTaskScheduler(ByRef AceType As String, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim cnnADO As Object = Nothing
        Dim rsADO As Object = Nothing
        Dim blnOK As Boolean = False
        Dim ret As Boolean = False

        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                cnnADO = CreateObject("ADODB.Connection")
                blnOK = OpenConnection(cnnADO, strDBName)
            Else
                blnOK = OpenDBConnectionEx(cnnADO, strDBName)
            End If

            If blnOK = True Then

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    rsADO = CreateObject("ADODB.Recordset")
                    ret = OpenRecordSet(rsADO, "Select * from [tblManagerReplaceAceTypes] where [TaskName]=" & Quotes(strTaskName), cnnADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' Same table-name prefixing as in LoadRevokeFolderSearchForTaskScheduler: the
                    ' SQL tables name, then strResName, then the base name.
                    ret = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cnnADO, rsADO, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strResName & "tblManagerReplaceAceTypes] where [TaskName]=" & Quotes(strTaskName))
                End If

                If ret = True Then
                    Do While Not rsADO.Eof
                        AceType = rsADO("Name").Value
                        rsADO.MoveNext()
                    Loop

                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB Then
                    CloseConnection(cnnADO)
                Else
                    CloseDBConnectionEx(cnnADO)
                End If
            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAceTypeListForReplacePermTaskScheduler")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the share-path and user-name pairs stored for the task named by Node.Name into
    ''' lstOfEntries. The database comes from Gobj_Manager_DataHandler for MANAGER_INFO_DB. On SQL
    ''' Server a fixed "Schedule" table name is used instead of the prefixed form above.
    ''' </summary>
    Public Sub GetManagerReplaceSelectedEntriesForSchedule(ByVal Node As TreeNode, ByVal lstOfEntries As Dictionary(Of List(Of String), List(Of String)))
        Dim cnnADO As Object = Nothing
        Dim rsADO As Object = Nothing
        Dim blnOK As Boolean = False
        Dim ret As Boolean = False
        Dim sShareFullPath As List(Of String) = Nothing
        Dim sUserName As List(Of String) = Nothing
        Try
            If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                cnnADO = CreateObject("ADODB.Connection")
                blnOK = OpenConnection(cnnADO, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                blnOK = OpenDBConnectionEx(cnnADO, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If

            If (blnOK = True) Then
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                    rsADO = CreateObject("ADODB.Recordset")
                    ret = OpenRecordSet(rsADO, "Select * from [tblManagerReplaceSelectedEntries] where [TaskName]=" & Quotes(Node.Name), cnnADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    'For SQL Server
                    ret = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cnnADO, rsADO, "Select * from [ScheduletblManagerReplaceSelectedEntries] where [TaskName]=" & Quotes(Node.Name))
                End If

                If (ret = True) Then
                    ' The rows are walked only while no error is recorded in Err.Number.
                    If (Err.Number = 0) Then
                        Do While Not rsADO.Eof
                            ' Each row gets its own one-element key list and one-element value
                            ' list. List(Of String) keys compare by reference, so two rows with
                            ' the same share path still add two separate entries instead of
                            ' colliding in the dictionary.
                            sShareFullPath = New List(Of String)()
                            sUserName = New List(Of String)()
                            sShareFullPath.Add(rsADO("Share Path").value.ToString())
                            sUserName.Add(rsADO("User Name").value.ToString())
                            lstOfEntries.Add(sShareFullPath, sUserName)
                            ' Entries are added in recordset order, and anything already in
                            ' lstOfEntries is kept.
                            rsADO.Movenext()
                        Loop
                    End If

                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If

                'Close Connection

                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                    CloseConnection(cnnADO)
                Else
                    CloseDBConnectionEx(cnnADO)
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerReplaceSelectedEntriesForSchedule")
        End Try
    End Sub

    ''' <summary>
    ''' Sets lstItem to the Name of the task's replace-ACE-type rows, using the same database and
    ''' table choice as GetManagerReplaceSelectedEntriesForSchedule. The last row whose Name is not
    ''' DBNull wins. With no such row, lstItem is unchanged.
    ''' </summary>
    Public Sub GetManagerReplaceAceOptionSchedule(ByVal Node As TreeNode, ByRef lstItem As String)
        Dim cnnADO As Object = Nothing
        Dim rsADO As Object = Nothing
        Dim blnOK As Boolean = False
        Dim ret As Boolean = False
        Dim APath As String

        Try
            If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                cnnADO = CreateObject("ADODB.Connection")
                blnOK = OpenConnection(cnnADO, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                blnOK = OpenDBConnectionEx(cnnADO, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If

            If (blnOK = True) Then
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                    rsADO = CreateObject("ADODB.Recordset")
                    ret = OpenRecordSet(rsADO, "Select * from [tblManagerReplaceAceTypes] where [TaskName]=" & Quotes(Node.Name), cnnADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    'For SQL Server
                    ret = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cnnADO, rsADO, "Select * from [ScheduletblManagerReplaceAceTypes] where [TaskName]=" & Quotes(Node.Name))
                End If
                If (ret = True) Then
                    If (Err.Number = 0) Then
                        Do While Not rsADO.Eof
                            ' The text is read before the null test. The DBNull check on the raw
                            ' value is what decides whether lstItem is overwritten.
                            APath = rsADO("Name").value.ToString()
                            If (Not IsDBNull(rsADO("Name").value)) Then
                                lstItem = APath
                            End If
                            rsADO.Movenext()
                        Loop
                    End If

                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If


                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                    CloseConnection(cnnADO)
                Else
                    CloseDBConnectionEx(cnnADO)
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerReplaceAceOptionSchedule")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the task's apply-onto option into lstItems and its Mode flag into mode, from the last
    ''' matching row. With no rows, or when the open fails, both ByRef arguments keep their incoming
    ''' values.
    ''' </summary>
    Public Sub GetManagerReplacePermApplyontooptionSchedule(ByVal Node As TreeNode, ByRef lstItems As String, ByRef mode As Boolean)
        Dim cnnADO As Object = Nothing
        Dim rsADO As Object = Nothing
        Dim blnOK As Boolean = False
        Dim ret As Boolean = False

        Try
            If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                cnnADO = CreateObject("ADODB.Connection")
                blnOK = OpenConnection(cnnADO, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                blnOK = OpenDBConnectionEx(cnnADO, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If

            If (blnOK = True) Then
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                    rsADO = CreateObject("ADODB.Recordset")
                    ret = OpenRecordSet(rsADO, "Select * from [tblManagerReplaceApplyontoOption] where [TaskName]=" & Quotes(Node.Name), cnnADO, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    'For SQL Server
                    ret = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cnnADO, rsADO, "Select * from [ScheduletblManagerReplaceApplyontoOption] where [TaskName]=" & Quotes(Node.Name))
                End If

                If (ret = True) Then
                    If (Err.Number = 0) Then
                        Do While Not rsADO.Eof
                            ' Only the exact value "Y" yields True. Any other Mode value yields
                            ' False, for example "N" or "y".
                            mode = IIf(rsADO("Mode").Value = "Y", True, False)
                            lstItems = rsADO("Name").value.ToString()
                            rsADO.Movenext()
                        Loop
                    End If

                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                        CloseRecordset(rsADO, True)
                    Else
                        CloseRecordsetEx(rsADO)
                    End If
                End If

                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = DatabaseType.MDB) Then
                    CloseConnection(cnnADO)
                Else
                    CloseDBConnectionEx(cnnADO)
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerReplacePermApplyontooptionSchedule")
        End Try
    End Sub

    ''' <summary>
    ''' Unknown is -1 here, while PermissionCategory uses 0 for unknown and 1 and 2 for its other
    ''' members. Values cannot be cast between the two enums without remapping.
    ''' </summary>
    Public Enum PermissionType
        PermissionTypeUnknown = -1
        PermissionTypeGrant = 0
        PermissionTypeRevoke = 1
    End Enum

    ''' <summary>
    ''' Consecutive codes from 0 to 8, one per audit report kind.
    ''' </summary>
    Public Enum AuditReportType
        ShareAllChanges = 0
        SharesAccess = 1
        SharesAdded = 2
        SharesModified = 3
        SharesDeleted = 4
        PermissionChange = 5
        FileSystemActivity = 6
        OwnerChange = 7
        UserActivity = 8
    End Enum

    ''' <summary>
    ''' Parameterless callback type. It carries no arguments, so any data must come from the
    ''' caller's own state.
    ''' </summary>
    Public Delegate Sub ActivityCallback()

    ''' <summary>
    ''' Like PermissionType, the unknown member is -1, so a zero-initialised TaskKind reads as
    ''' TaskTypeStandard, not unknown.
    ''' </summary>
    Public Enum TaskKind
        TaskTypeUnknown = -1
        TaskTypeStandard = 0
        TaskTypeBuiltin = 1
        TaskTypeSecurityVulnerabilities = 2
    End Enum

    ''' <summary>
    ''' These numbers are ADO's lock-type constants and are passed straight to the COM recordset by
    ''' OpenRecordSet, so they must not be renumbered. The loaders above use adLockOptimistic (3).
    ''' </summary>
    Public Enum LockTypes
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    ''' <summary>
    ''' The three modes are numbered 0 to 2 in declaration order.
    ''' </summary>
    Public Enum RemoveAccessMode
        RemoveallAccount = 0
        RemoveselectedAccount = 1
        RemoveselectedPermissions = 2
    End Enum

    ''' <summary>
    ''' Bit flags of the Active Directory userAccountControl attribute. Each value is a single bit,
    ''' so flags combine with Or and are tested with And. For example, ADS_UF_NORMAL_ACCOUNT Or
    ''' ADS_UF_ACCOUNTDISABLE gives 512 + 2 = 514.
    ''' </summary>
    Public Enum AdsUserAccountFlags
        ADS_UF_SCRIPT = 1
        ADS_UF_ACCOUNTDISABLE = 2
        ADS_UF_HOMEDIR_REQUIRED = 8
        ADS_UF_LOCKOUT = 16
        ADS_UF_PASSWD_NOTREQD = 32
        ADS_UF_PASSWD_CANT_CHANGE = 64
        ADS_UF_ENCRYPTED_TEXT_PASSWORD_ALLOWED = 128
        ADS_UF_TEMP_DUPLICATE_ACCOUNT = 256
        ADS_UF_NORMAL_ACCOUNT = 512
        ADS_UF_INTERDOMAIN_TRUST_ACCOUNT = 2048
        ADS_UF_WORKSTATION_TRUST_ACCOUNT = 4096
        ADS_UF_SERVER_TRUST_ACCOUNT = 8192
        ADS_UF_DONT_EXPIRE_PASSWD = 65536
        ADS_UF_MNS_LOGON_ACCOUNT = 131072
        ADS_UF_SMARTCARD_REQUIRED = 262144
        ADS_UF_TRUSTED_FOR_DELEGATION = 524288
        ADS_UF_NOT_DELEGATED = 1048576
        ADS_UF_USE_DES_KEY_ONLY = 2097152
        ADS_UF_DONT_REQUIRE_PREAUTH = 4194304
        ADS_UF_PASSWORD_EXPIRED = 8388608
        ADS_UF_TRUSTED_TO_AUTHENTICATE_FOR_DELEGATION = 16777216
        ADS_UF_PARTIAL_SECRETS_ACCOUNT = 67108864
    End Enum

    ''' <summary>
    ''' Field order mirrors the Win32 APPBARDATA structure used with shell app-bar messages.
    ''' Marshalling depends on that order, so fields must not be reordered.
    ''' </summary>
    Public Structure AppBarData
        Public cbSize As Integer
        Public hwnd As Integer
        Public uCallbackMessage As Integer
        Public uEdge As Integer
        ''' <summary>
        ''' Embeds WindowRect by value, so its four integers sit in line within this structure's
        ''' layout.
        ''' </summary>
        Public Bounds As WindowRect
        Public lParam As Integer
    End Structure

    ''' <summary>
    ''' ADO cursor-type constants passed through to the recordset. adOpenForwardOnly (0) is what the
    ''' loaders use, which allows only the single MoveNext pass they make.
    ''' </summary>
    Public Enum CursorTypes
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    ''' <summary>
    ''' 0 shows every module and 1 restricts the list to licensed ones.
    ''' </summary>
    Public Enum ModuleFilter
        ShowAllModules = 0
        LicensedModulesonly = 1
    End Enum

    ''' <summary>
    ''' Field order Left, Top, Right, Bottom follows the Win32 RECT layout that AppBarData relies
    ''' on.
    ''' </summary>
    Public Structure WindowRect
        Public Left_Renamed As Integer
        Public Top As Integer
        Public Right_Renamed As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Chooses between Windows and SQL authentication for a SQL Server connection, numbered 0 and
    ''' 1.
    ''' </summary>
    Public Enum AuthenticationMode2
        WindowsAuthentication = 0
        SQLAuthentication = 1
    End Enum

    ''' <summary>
    ''' Field order mirrors the Win32 BROWSEINFO structure for the shell folder-browse dialog. Every
    ''' field is held as an Integer, and the order must be kept for marshalling.
    ''' </summary>
    Public Structure BrowseInfo
        Public hWndOwner As Integer
        Public pIDLRoot As Integer
        Public pszDisplayName As Integer
        Public lpszTitle As Integer
        Public ulFlags As Integer
        Public lpfnCallback As Integer
        Public lParam As Integer
        Public iImage As Integer
    End Structure

    Public Enum PermissionCategory
        PERMISSIONS_UNKNOWN = 0
        PERMISSIONS_GRANT_PERMISSIONS = 1
        PERMISSIONS_REVOKE_PERMISSIONS = 2
    End Enum

    ''' <summary>
    ''' ADO cursor-location constants: server-side is 2 and client-side is 3. There is no member for
    ''' 1.
    ''' </summary>
    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    ''' <summary>
    ''' The value of ADConnectionManager.BackEndDatabase is compared against this in every loader to
    ''' choose between the MDB helpers and the SQL Server "Ex" helpers.
    ''' </summary>
    Public Enum DatabaseType
        MDB = 0
        SQL = 1
    End Enum

End Module

End Namespace
