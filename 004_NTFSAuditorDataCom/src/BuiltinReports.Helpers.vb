Imports System.Data.OleDb
Partial Public Class BuiltinReports

    ''' <summary>
    ''' Module-level state the folder-permission collection resets per run and reads back: the last
    ''' error text, the folder in progress, the group-view row written after the loop, and the
    ''' local machine's SID for the local-group checks.
    ''' </summary>
    Private mStrErrorString As String
    Private mBoolIsExcludePermissions As Boolean
    Private mintColcount As Integer
    Private mintRowcount As Integer
    Private mstrShareName As String
    Private mstrSharePath As String
    Private mstrFolderName As String
    Private mstrFolderPath As String
    Private mStrOwnername As String
    Private mStrBuiltInPermission As String
    Private mStrServerName As String
    Private mStrPermission As String
    Private mStrSpecialPermissionInIDStr As String
    Private mStrSpecialPermissionInName As String
    Private mGroupID As String
    Private mStrSID As String
    Private mStrIsInherited As String
    Private mStrApplyTo As String
    Private mStrSubject As String
    Private mStrSpecialPermissions As String
    Private mStrAllowDeny As String
    Private mStrRealSID As String
    Private mStrGroupMembers As String
    Private mStrMembersDisplayName As String
    Private mStrGroupOwner As String
    Private LocalMachineSid As System.Security.Principal.SecurityIdentifier
    Private pPAQm As Integer
    Private gPubLoginID As String = Environment.UserName

    ''' <summary>
    ''' Permission lists are names each ended by PERM_SEPERATOR ("Read#Write#"). Returns the list
    ''' with each name once (first occurrence kept, compared ignoring case), each again ended by
    ''' "#". Nothing gives an empty string.
    ''' </summary>
    Private Function RemoveDuplicatePermissions(ByVal strPermissions As String) As String
        Dim lstNames As New List(Of String)
        If String.IsNullOrEmpty(strPermissions) Then Return String.Empty
        For Each strName As String In strPermissions.Split(New String() {PERM_SEPERATOR}, StringSplitOptions.RemoveEmptyEntries)
            strName = strName.Trim()
            If strName <> "" AndAlso Not lstNames.Exists(Function(x) String.Equals(x, strName, StringComparison.OrdinalIgnoreCase)) Then
                lstNames.Add(strName)
            End If
        Next
        If lstNames.Count = 0 Then Return String.Empty
        Return String.Join(PERM_SEPERATOR, lstNames) & PERM_SEPERATOR
    End Function

    ''' <summary>
    ''' Effective permissions of one pass: every allowed name that no deny takes away, as a
    ''' "#"-ended list in strResult. A denied "Full control" takes away everything; an allowed
    ''' "Full control" with other denies stands for each advanced permission except those denied.
    ''' </summary>
    Private Sub ComputeEffectivePermissions(ByVal strAllow As String, ByVal strDeny As String, ByRef strResult As String)
        Dim lstAllow As New List(Of String)
        Dim lstDeny As New List(Of String)
        Dim strFullControl As String = mstrAdvancedPermissionNames(0)

        strResult = String.Empty
        If Not String.IsNullOrEmpty(strAllow) Then lstAllow.AddRange(RemoveDuplicatePermissions(strAllow).Split(New String() {PERM_SEPERATOR}, StringSplitOptions.RemoveEmptyEntries))
        If Not String.IsNullOrEmpty(strDeny) Then lstDeny.AddRange(RemoveDuplicatePermissions(strDeny).Split(New String() {PERM_SEPERATOR}, StringSplitOptions.RemoveEmptyEntries))
        If lstAllow.Count = 0 Then Exit Sub

        Dim isDenied As Func(Of String, Boolean) = Function(strName As String) lstDeny.Exists(Function(x) String.Equals(x, strName, StringComparison.OrdinalIgnoreCase))
        If isDenied(strFullControl) Then Exit Sub

        Dim sbResult As New System.Text.StringBuilder
        For Each strName As String In lstAllow
            If String.Equals(strName, strFullControl, StringComparison.OrdinalIgnoreCase) AndAlso lstDeny.Count > 0 Then
                For index As Integer = 1 To mstrAdvancedPermissionNames.Length - 1
                    If Not isDenied(mstrAdvancedPermissionNames(index)) Then sbResult.Append(mstrAdvancedPermissionNames(index)).Append(PERM_SEPERATOR)
                Next
            ElseIf Not isDenied(strName) Then
                sbResult.Append(strName).Append(PERM_SEPERATOR)
            End If
        Next
        strResult = RemoveDuplicatePermissions(sbResult.ToString())
    End Sub

    ''' <summary>True for Nothing, a zero-length array, or one whose entries are all empty.</summary>
    Private Function IsArrayEmpty(ByVal arrValues As Array) As Boolean
        If arrValues Is Nothing OrElse arrValues.Length = 0 Then Return True
        For Each objValue As Object In arrValues
            If objValue IsNot Nothing AndAlso CStr(objValue) <> "" Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The path as the report rows show it: an extended-length path ("\\?\UNC\srv\share\x" or
    ''' "\\?\C:\x") in its ordinary form ("\\srv\share\x", "C:\x"). The callers shorten it for
    ''' Access afterwards when blnTrimPath is set.
    ''' </summary>
    Private Sub GetLocationPath(ByVal strPath As String, ByRef strLocationPath As String, Optional ByVal blnTrimPath As Boolean = False)
        strLocationPath = IIf(strPath Is Nothing, String.Empty, strPath)
        If strLocationPath.StartsWith("\\?\UNC\", StringComparison.OrdinalIgnoreCase) Then
            strLocationPath = "\\" & strLocationPath.Substring(8)
        ElseIf strLocationPath.StartsWith("\\?\") Then
            strLocationPath = strLocationPath.Substring(4)
        End If
    End Sub

    ''' <summary>
    ''' Shows where the collection is: strFolder (the share being scanned) in the folder box and
    ''' strMessage, or else strProcessingPath, in the processing box the caller handed over
    ''' (the PowerExport text boxes when blnPowerExport is set).
    ''' </summary>
    Private Sub ShowDetailedProgressTrack(ByVal strFolder As String, ByVal strProcessingPath As String, ByVal strMessage As String, ByVal blnPowerExport As Boolean, ByVal blnStatusOnly As Boolean)
        Dim strProcessing As String = IIf(String.IsNullOrEmpty(strMessage), strProcessingPath, strMessage)
        If blnPowerExport Then
            SetProgressText(mtxtPermissionReportFolder_PowerExport, strFolder)
            SetProgressText(mtxtPermissionReportFolderProcessing_PowerExport, strProcessing)
        Else
            If Not blnStatusOnly Then SetProgressText(mrtbPermissionReportFolder, strFolder)
            SetProgressText(mrtbPermissionReportFolderProcessing, strProcessing)
        End If
    End Sub

    Private Sub SetProgressText(ByVal ctlTarget As Control, ByVal strText As String)
        If ctlTarget Is Nothing OrElse ctlTarget.IsDisposed Then Exit Sub
        If ctlTarget.InvokeRequired Then
            ctlTarget.BeginInvoke(New Action(Of Control, String)(AddressOf SetProgressText), ctlTarget, strText)
        Else
            ctlTarget.Text = strText
        End If
    End Sub

    ''' <summary>An information line in the error log (no error number).</summary>
    Public Sub WriteToLog(ByVal aMessage As String)
        WriteToLog(0, aMessage, "Built-in Reports", String.Empty)
    End Sub

    ''' <summary>True when one of the permission names is "Full control" (ignoring case).</summary>
    Private Function IsFullControlPermission(ByVal arrPermissions As String()) As Boolean
        If arrPermissions Is Nothing Then Return False
        For Each strPermission As String In arrPermissions
            If String.Equals(Trim(strPermission), mstrAdvancedPermissionNames(0), StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' One search-result row for a single matched permission: the row of the list form above with
    ''' strPermission as the item's permission (inherited rows, InheritanceEnabled YES) or as its
    ''' not-inherited permission (NO).
    ''' </summary>
    Private Sub StoreSearchCompactedPermissions(ByVal Username As String, ByRef Sharename As String, ByRef SecurableItemname As String, ByRef FolderPath As String, ByVal ServerName As String, ByVal strPermission As String, ByVal strCurrentSID As String, ByVal strAccessControlType As String, ByVal InheritanceEnabled As String, ByVal ItemObejectType As String)
        Dim lstPermission As New List(Of String)
        Dim lstNone As New List(Of String)
        lstPermission.Add(strPermission)
        If String.Equals(InheritanceEnabled, YES, StringComparison.InvariantCultureIgnoreCase) Then
            StoreSearchCompactedPermissions(Username, Sharename, SecurableItemname, FolderPath, ServerName, lstNone, lstNone, lstPermission, lstNone, strCurrentSID, strAccessControlType, InheritanceEnabled, ItemObejectType, INHERITED, lstNone, lstNone, False)
        Else
            StoreSearchCompactedPermissions(Username, Sharename, SecurableItemname, FolderPath, ServerName, lstNone, lstNone, lstNone, lstPermission, strCurrentSID, strAccessControlType, InheritanceEnabled, ItemObejectType, NOTINHERITED, lstNone, lstNone, False)
        End If
    End Sub

    ''' <summary>Adds each right of the "#"-separated strRights (what Full Control stands for) to lstRights.</summary>
    Private Sub GetFullControlRights(ByVal strRights As String, ByRef lstRights As List(Of String))
        For Each strRight As String In Split(strRights, PERM_SEPERATOR)
            If strRight <> "" Then lstRights.Add(strRight)
        Next
    End Sub

    ''' <summary>
    ''' Queues one effective-permission row for the SQL Server bulk write
    ''' (WriteBulkEffectivePermissionAsSQLServer): the table and the twelve column values, tab
    ''' separated, with any ";" (the batch separator) held as Chr(1).
    ''' </summary>
    Private Sub StoreEffectivePermissionForUser(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal folderName As String, ByVal folderPath As String, ByVal userGroupName As String, ByVal effectivePermissions As String, ByVal extraInfo1 As String, ByVal extraInfo2 As String, ByVal accountType As String, ByVal inheritanceType As String, ByVal members As String, ByVal memberType As String, ByVal subGroupMembers As String, ByRef lstRows As List(Of String))
        Dim locationPath As String = String.Empty
        GetLocationPath(folderPath, locationPath, False)
        Dim arrValues As String() = {tableName, hostName, shareName, folderName, locationPath, userGroupName, effectivePermissions, accountType, inheritanceType, members, memberType, subGroupMembers, folderPath}
        For index As Integer = 0 To arrValues.Length - 1
            arrValues(index) = Replace(Replace(If(arrValues(index), String.Empty), ";", Chr(1)), vbTab, " ")
        Next
        If lstRows Is Nothing Then lstRows = New List(Of String)
        lstRows.Add(String.Join(vbTab, arrValues))
    End Sub

    ''' <summary>
    ''' Writes the rows queued by StoreEffectivePermissionForUser (joined with ";") into their
    ''' tables of the SQL Server report database, one parameterised insert per row.
    ''' </summary>
    Private Sub WriteBulkEffectivePermissionAsSQLServer(ByVal strDatabase As String, ByVal strRows As String)
        Dim sqlConn As SqlClient.SqlConnection = Nothing
        If String.IsNullOrEmpty(strRows) Then Exit Sub
        Try
            If mFunctions.OpenSQLConnection(sqlConn, ADConnectionManager.GetSQLDBName()) Then
                For Each strRow As String In strRows.Split(";"c)
                    Dim arrValues As String() = strRow.Split(CChar(vbTab))
                    If arrValues.Length < 13 Then Continue For
                    For index As Integer = 0 To arrValues.Length - 1
                        arrValues(index) = arrValues(index).Replace(Chr(1), ";")
                    Next
                    Using sqlCmd As New SqlClient.SqlCommand("Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & arrValues(0) & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Effective Permissions],[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11)", sqlConn)
                        AddTextParameters(sqlCmd, arrValues.Skip(1).Take(12).ToArray())
                        sqlCmd.ExecuteNonQuery()
                    End Using
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "WriteBulkEffectivePermissionAsSQLServer")
        Finally
            mFunctions.CloseSQLConnection(sqlConn, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one security-vulnerability row: host, share, folder, the folder path as shown
    ''' (shortened past 240 characters for Access when blnFullPath is set), account, rights,
    ''' inherited, applies-to, account and access type and the six detail columns, in the table's
    ''' column order.
    ''' </summary>
    Private Function StoreACEDetailsForSecurityVulnerabilities(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strFolderPath As String, ByVal strAccountName As String, ByVal strRights As String, ByVal strInherited As String, ByVal strApplyTo As String, ByVal strAccountType As String, ByVal strAccessType As String, ByVal strDetail1 As String, ByVal strDetail2 As String, ByVal strDetail3 As String, ByVal strDetail4 As String, ByVal strDetail5 As String, ByVal strDetail6 As String, ByVal blnFullPath As Boolean, Optional ByVal strExtraInfo As String = "") As Boolean
        Return InsertReportRow(strTableName, blnFullPath, strHostName, strShareName, strFolderName, strFolderPath, strAccountName, strRights, strInherited, strApplyTo, strAccountType, strAccessType, strDetail1, strDetail2, strDetail3, strDetail4, strDetail5, strDetail6)
    End Function

    ''' <summary>
    ''' One permission row of the folder and file permission reports, in the table's 16 columns (as
    ''' StoreBasicFolderSecuritySQL names them): host, share, folder, path as shown, account,
    ''' rights, inherited, applies-to, access type, SID, account type, memberships, the three
    ''' detail columns (members, member type, sub-group members) and the full path. The effective
    ''' permission reports 214 and 224, whose folders the same ACE lister walks, keep the row in
    ''' their tables' own columns (StoreFolderSecurity, as their group member rows): account, rights,
    ''' access type, the three detail columns and the account type.
    ''' </summary>
    Private Function WriteReportData(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strFolderPath As String, ByVal strAccountName As String, ByVal strRights As String, ByVal strInherited As String, ByVal strApplyTo As String, ByVal strAccountType As String, ByVal strAccessType As String, ByVal strSid As String, ByVal strMembership As String, ByVal strDetail1 As String, ByVal strDetail2 As String, ByVal strDetail3 As String, ByVal blnFullPath As Boolean, ByVal strExtraInfo As String) As Boolean
        If ReportId = "Report214" Or ReportId = "Report224" Then Return StoreFolderSecurity(strTableName, strHostName, strShareName, strFolderName, strFolderPath, strAccountName, strRights, strInherited, strApplyTo, strAccessType, strDetail1, strDetail2, strDetail3, blnFullPath, String.Empty, strAccountType)
        Return InsertReportRow(strTableName, blnFullPath, strHostName, strShareName, strFolderName, strFolderPath, strAccountName, strRights, strInherited, strApplyTo, strAccessType, strSid, strAccountType, strMembership, strDetail1, strDetail2, strDetail3, strFolderPath)
    End Function

    ''' <summary>
    ''' The error rows of a folder the report cannot read: the message as the folder row of the
    ''' main table.
    ''' </summary>
    Private Function WriteReportData(ByVal strMainTable As String, ByVal strDetailTable As String, ByVal strMessage As String, ByVal strShareFolderName As String, ByVal strSharePath As String, ByVal strServerName As String, ByVal strFolderName As String, ByVal strFolderPath As String, ByVal strShareName As String, ByVal blnHideIdenticalPermissions As Boolean, ByVal blnFullPath As Boolean, ByVal strDomainName As String) As Boolean
        Return StoreFolderProperties(strMainTable, strServerName, strShareFolderName, strFolderName, strSharePath, strMessage, String.Empty, String.Empty, blnFullPath)
    End Function

    ''' <summary>
    ''' Inserts arrValues (the fourth being the folder path) as one row of strTableName in the
    ''' report database, Access or SQL Server, as parameters; for Access a path over 240
    ''' characters is shortened when blnFullPath is set.
    ''' </summary>
    Private Function InsertReportRow(ByVal strTableName As String, ByVal blnFullPath As Boolean, ByVal ParamArray arrValues() As String) As Boolean
        Dim strLocationPath As String = String.Empty
        Dim blnStored As Boolean = False
        Dim strMarks As String = String.Empty
        Try
            GetLocationPath(arrValues(3), strLocationPath, blnFullPath)
            arrValues(3) = strLocationPath
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If blnFullPath AndAlso strLocationPath.Length > 240 Then arrValues(3) = CreateTrimmedPath(strLocationPath)
                strMarks = String.Join(",", Enumerable.Repeat("?", arrValues.Length))
                blnStored = ExecuteSQL(CurrentPath(DatabaseName), "INSERT INTO " & strTableName & " VALUES (" & strMarks & ")", "InsertReportRow", arrValues)
            Else
                strMarks = String.Join(",", Enumerable.Range(0, arrValues.Length).Select(Function(i) "@p" & i))
                blnStored = ExecuteSQLNonQueryForNTFSDataCom(ADConnectionManager.GetSQLDBName(), "INSERT INTO [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & " VALUES (" & strMarks & ")", "InsertReportRow", arrValues)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "InsertReportRow")
        End Try
        Return blnStored
    End Function

    ''' <summary>The share part of a UNC path: "\\srv\share\dir" gives "share".</summary>
    Private Function GetShareNameFromUNCPath(ByVal strUNCPath As String) As String
        Dim arrParts As String() = strUNCPath.TrimStart("\"c).Split("\"c)
        Return IIf(arrParts.Length > 1, arrParts(1), String.Empty)
    End Function

    ''' <summary>The last segment of a path: "\\srv\share\dir" gives "dir".</summary>
    Private Function GetFolderNameFromUNCPath(ByVal strUNCPath As String) As String
        Return System.IO.Path.GetFileName(strUNCPath.TrimEnd("\"c))
    End Function

    ''' <summary>The fields of one share-level entry (share path first), as joined with SEPERATOR.</summary>
    Private Function GetParentFolderPath(ByVal varEntry As Object) As String()
        Return Split(CStr(varEntry), SEPERATOR)
    End Function

    Private Function IsFolderExists(ByVal strPath As String) As Boolean
        Return System.IO.Directory.Exists(strPath)
    End Function

    ''' <summary>Lets the window repaint between the per-file steps of the account file scan.</summary>
    Private Sub AllowRepaint()
        Application.DoEvents()
    End Sub

    ''' <summary>Whether the account file scan goes on matching rules: not once the report is cancelled.</summary>
    Private Function CanContinueScan() As Boolean
        Return Not mblnReportProcessingCancelled
    End Function

    ''' <summary>The SID string of an access rule's identity (a SID or an account name) in its standard form.</summary>
    Private Function GetIdentitySid(ByVal intSidFormat As Integer, ByVal strIdentity As String, ByVal blnDomain As Boolean) As Object
        If strIdentity.StartsWith("S-", StringComparison.OrdinalIgnoreCase) Then Return New System.Security.Principal.SecurityIdentifier(strIdentity).Value
        Return New System.Security.Principal.NTAccount(strIdentity).Translate(GetType(System.Security.Principal.SecurityIdentifier)).Value
    End Function

    ''' <summary>The rights of one access rule on strPath as permission text.</summary>
    Private Function GetRulePermissionText(ByVal strPath As String, ByVal objRule As System.Security.AccessControl.FileSystemAccessRule) As String
        Return InterpretAccessMask(objRule.FileSystemRights)
    End Function

    Private Function IsInheritedFileKT(ByVal strPath As String, ByVal objRule As System.Security.AccessControl.FileSystemAccessRule) As Boolean
        Return objRule.IsInherited
    End Function

    ''' <summary>YES or NO for a flag written into a report column.</summary>
    Private Function BoolToString(ByVal blnValue As Boolean) As String
        Return IIf(blnValue, YES, NO)
    End Function

    ''' <summary>
    ''' Writes the account's permission row for one file found by the account file scan into
    ''' strTable (the report's permission table when none is given).
    ''' </summary>
    Private Sub StoreAccountFilePermission(ByVal strPath As String, ByVal blnDomain As Boolean, ByVal strIdentity As String, ByVal strAccessType As String, ByVal strAccount As String, ByVal strSid As String, ByVal strOwner As String, ByVal strPermission As String, ByVal strInherited As String, ByVal objSid As Object, ByVal objInheritedFrom As Object, Optional ByVal strTable As String = "", Optional ByVal strMembers As String = "", Optional ByVal strMemberType As String = "", Optional ByVal lBatchno As Long = 0)
        StoreFolderSecurity(IIf(String.IsNullOrEmpty(strTable), mstrPermissionTable, strTable), AssignedServerName, GetShareFolderNameFromUNCPath(strShareUNCPath), System.IO.Path.GetFileName(strPath), strPath, strAccount, strPermission, strAccessType, strInherited, strMembers, strMemberType, "", "", False)
    End Sub

    ''' <summary>The owner of a folder's security descriptor as an account name (its SID when it cannot be resolved).</summary>
    Private Sub GetFolderOwner(ByVal objSecurity As System.Security.AccessControl.FileSystemSecurity, ByVal strServerName As String, ByRef strOwner As String)
        Dim objOwnerSid As System.Security.Principal.SecurityIdentifier = objSecurity.GetOwner(GetType(System.Security.Principal.SecurityIdentifier))
        Dim strAccountType As String = String.Empty
        strOwner = objOwnerSid.Value
        TranslateAccountSid(objOwnerSid, strServerName, strOwner, strAccountType)
    End Sub

    ''' <summary>Adds the subfolders directly under strFolder to lstSubFolders.</summary>
    Private Sub AddSubFolders(ByVal strFolder As String, ByRef lstSubFolders As List(Of String))
        Try
            lstSubFolders.AddRange(System.IO.Directory.GetDirectories(strFolder))
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "AddSubFolders")
        End Try
    End Sub

    ''' <summary>Counts the share about to be processed: intTotal shares in all, intProcessed done so far.</summary>
    Private Sub CountShare(ByRef intTotal As Integer, ByRef intProcessed As Integer, ByVal intLastIndex As Integer)
        intTotal = intLastIndex + 1
        intProcessed += 1
    End Sub

    ''' <summary>StoreFolderSecurity's SQL Server write on a connection of its own.</summary>
    Private Function ServerBasedCircumstances(ByVal tableName As String, ByVal HostName As String, ByVal shareFoldername As String, ByVal Foldername As String, ByVal FolderPath As String, ByVal UserGroupName As String, ByVal strEffectivepermissions As String, ByVal AccountType As String, ByVal strTypeAssignedFrom As String, ByVal FilteredUsers As String, ByVal Members As String, ByVal MemberType As String, ByVal NoOfSubGroupMembers As String, ByVal strNoOfdirectMembers As String, ByVal bFullPath As Boolean) As Boolean
        Return WriteOnSQLConnection(ADConnectionManager.GetSQLDBName(), "StoreFolderSecuritySQL", Function(ConnSql) ServerBasedCircumstances(ConnSql, tableName, HostName, shareFoldername, Foldername, FolderPath, UserGroupName, strEffectivepermissions, AccountType, strTypeAssignedFrom, FilteredUsers, Members, MemberType, NoOfSubGroupMembers, strNoOfdirectMembers, bFullPath))
    End Function

    ''' <summary>StoreFolderProperties' SQL Server write: one folder row of the main table.</summary>
    Private Function ServerBasedCircums(ByVal tableName As String, ByVal HostName As String, ByVal shareFoldername As String, ByVal Foldername As String, ByVal FolderPath As String, ByVal strTypeAssignedFrom As String, ByVal strExtraInfo1 As String, ByVal strExtraInfo2 As String, ByVal bFullPath As Boolean) As Boolean
        Dim strSharePath As String = String.Empty
        GetLocationPath(FolderPath, strSharePath, bFullPath)
        Return ExecuteSQLNonQueryForNTFSDataCom(ADConnectionManager.GetSQLDBName(), "Insert into [" + ADConnectionManager.GetSQLDBName() + "].dbo." + tableName + "([Host Name],[Share Name],[Sub-Folders],[Folder Path],[Owner],[Share Path],[Full Path]) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6)", "StoreFolderPropertiesSQL", HostName, shareFoldername, Foldername, strSharePath, strTypeAssignedFrom, strShareUNCPath, FolderPath)
    End Function

    ''' <summary>Runs one statement the report writers built against the Access report database strDatabase, with arrValues as its parameters.</summary>
    Private Function ExecuteSQL(ByVal strDatabase As String, ByVal strSQL As String, ByVal strFunctionName As String, ByVal ParamArray arrValues() As String) As Boolean
        Dim Conn As OleDbConnection = Nothing
        Try
            If mFunctions.OpenOLEDBConnection(Conn, strDatabase) Then
                Using MDBcmd As New OleDbCommand(strSQL, Conn)
                    AddTextParameters(MDBcmd, arrValues)
                    MDBcmd.ExecuteNonQuery()
                    Return True
                End Using
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", strFunctionName)
        Finally
            mFunctions.CloseOLEDBConnection(Conn)
        End Try
        Return False
    End Function

    ''' <summary>StoreBasicFolderSecurity's SQL Server write: the same sixteen values, in the same order.</summary>
    Private Function StoreBasicFolderSecurityInSQL(ByVal strDatabase As String, ByVal FS_FileOrFolderPath As String, ByVal FS_FileOrFolderName As String, ByVal FSUserorGroupName As String, ByVal FS_SharePath As String, ByVal FSFolderNameType As String, ByVal FSOwnerType As String, ByVal FSPermissionType As String, ByVal FSPropagationType As String, ByVal FSPermissions As String, ByVal FSInheritedFrom As String, ByVal FSEffectivePermission As String, ByVal AccountLogonName As String, ByVal AccLogonName As String, ByVal FS_FileOrFolderParentPath As String, ByVal AccessibilityState As String, ByVal showFullPath As Boolean) As Boolean
        Dim strConvertedPath As String = String.Empty
        GetLocationPath(FS_SharePath, strConvertedPath, showFullPath)
        Return ExecuteSQLNonQueryForNTFSDataCom(ADConnectionManager.GetSQLDBName(), "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strDatabase & " values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14,@p15)", "StoreBasicFolderSecurityInSQL", FS_FileOrFolderPath, FS_FileOrFolderName, FSUserorGroupName, strConvertedPath, FSFolderNameType, FSOwnerType, FSPermissionType, FSPropagationType, FSInheritedFrom, FSEffectivePermission, FSPermissions, AccountLogonName, AccLogonName, FS_FileOrFolderParentPath, AccessibilityState, FS_SharePath)
    End Function

    ''' <summary>
    ''' The membership texts for one member found under a domain group: the member (with
    ''' "->group" below the first level), the class of the group it came through and the member's
    ''' directory name. Without a member entry only the first two are set.
    ''' </summary>
    Private Sub FindDomaintypeForSID(ByVal objTopEntry As DirectoryServices.DirectoryEntry, ByVal objGroupEntry As DirectoryServices.DirectoryEntry, ByVal objMemberEntry As Object, ByVal level As Integer, ByRef strMemberPath As String, ByRef strMemberClass As String, ByRef strMemberName As String, ByVal blnUnresolved As Boolean)
        Dim strMemberAccount As String = String.Empty
        Dim strGroupAccount As String = String.Empty
        Dim objMemberSid As New System.Security.Principal.SecurityIdentifier(DirectCast(IIf(blnUnresolved OrElse objMemberEntry Is Nothing, objTopEntry, objMemberEntry).Properties("ObjectSid").Value, Byte()), 0)
        Dim objGroupSid As New System.Security.Principal.SecurityIdentifier(DirectCast(objGroupEntry.Properties("ObjectSid").Value, Byte()), 0)
        ConvertSIDToAccountName(objMemberSid, AssignedDomainController, strMemberAccount)
        ConvertSIDToAccountName(objGroupSid, AssignedDomainController, strGroupAccount)
        If level <= 1 Then
            strMemberPath = strMemberAccount
            strMemberClass = objTopEntry.SchemaClassName
        Else
            strMemberPath = strMemberAccount & "->" & strGroupAccount
            strMemberClass = objGroupEntry.SchemaClassName
        End If
        strMemberName = IIf(blnUnresolved OrElse objMemberEntry Is Nothing, String.Empty, objMemberEntry.Name)
    End Sub

    ''' <summary>Keeps the membership texts of the member just found for the member-server report row.</summary>
    Private Sub StoreBasicFolderSecurity(ByVal strMemberPath As String, ByVal strMemberClass As String, ByVal strMemberName As String)
        mStrGroupMembers = strMemberPath
        mStrSubject = strMemberClass
        mStrMembersDisplayName = strMemberName
    End Sub

    ''' <summary>Writes the member-server membership row of strAccount: the member path, its class and name.</summary>
    Private Function StoreBasicFolderSecurityToDB(ByVal strServerName As String, ByVal strAccountName As String, ByVal strMemberPath As String, ByVal strMemberClass As String, ByVal strMemberName As String) As Boolean
        Return StoreFolderSecurity(mstrPermissionTable, strServerName, String.Empty, String.Empty, String.Empty, strAccountName, String.Empty, strMemberClass, String.Empty, strMemberPath, strMemberClass, strMemberName, String.Empty, False)
    End Function

    ''' <summary>
    ''' The rights of an access mask as the names Windows shows for them, each ended by "#", in the
    ''' order of the advanced security dialog (the order GetBasicCategory matches).
    ''' </summary>
    Private Function GetAceRights(ByVal AccessMask As System.Security.AccessControl.FileSystemRights) As String
        Dim arrRights As System.Security.AccessControl.FileSystemRights() = {System.Security.AccessControl.FileSystemRights.ExecuteFile, System.Security.AccessControl.FileSystemRights.ReadData, System.Security.AccessControl.FileSystemRights.ReadAttributes, System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes, System.Security.AccessControl.FileSystemRights.WriteData, System.Security.AccessControl.FileSystemRights.AppendData, System.Security.AccessControl.FileSystemRights.WriteAttributes, System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes, System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles, System.Security.AccessControl.FileSystemRights.Delete, System.Security.AccessControl.FileSystemRights.ReadPermissions, System.Security.AccessControl.FileSystemRights.ChangePermissions, System.Security.AccessControl.FileSystemRights.TakeOwnership}
        Dim arrNames As String() = {"Traverse Folder / Execute File", "List Folder / Read Data", "Read Attributes", "Read Extended Attributes", "Create Files / Write Data", "Create Folders / Append Data", "Write Attributes", "Write Extended Attributes", "Delete Subfolders and Files", "Delete", "Read Permissions", "Change Permissions", "Take Ownership"}
        Dim sbRights As New System.Text.StringBuilder
        AccessMask = AccessMask Or MapGenericRightsToFileSystemRights(AccessMask)
        For index As Integer = 0 To arrRights.Length - 1
            If (AccessMask And arrRights(index)) = arrRights(index) Then sbRights.Append(arrNames(index)).Append(PERM_SEPERATOR)
        Next
        Return sbRights.ToString()
    End Function

    ''' <summary>Whether strPath is a file (TYPE_FILE) or a folder (TYPE_FOLDER); empty when it is neither.</summary>
    Private Sub GetInitialPath(ByVal strPath As String, ByRef strObjectType As String)
        If System.IO.File.Exists(strPath) Then
            strObjectType = TYPE_FILE
        ElseIf System.IO.Directory.Exists(strPath) Then
            strObjectType = TYPE_FOLDER
        Else
            strObjectType = String.Empty
        End If
    End Sub

    ''' <summary>Whether the item takes its permissions from its parent (inheritance not blocked).</summary>
    Private Function EnableInheritance(ByVal strPath As String) As Boolean
        Return Not System.IO.File.GetAccessControl(strPath).AreAccessRulesProtected
    End Function

    ''' <summary>
    ''' True when the item only carries what it inherits: inheritance on and no explicit access
    ''' rule, so the report shows it as the same as its parent.
    ''' </summary>
    Private Function AllowOnlyNonsecurityAudit(ByVal strPath As String) As Boolean
        Dim objSecurity As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(strPath)
        Return Not objSecurity.AreAccessRulesProtected AndAlso objSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier)).Count = 0
    End Function

    ''' <summary>
    ''' Finds a domain controller of strDomainName through the directory (with the stored
    ''' credentials of the domain when there are any). objContext gets the directory context
    ''' used, blnFound whether a controller answered, objDomain the domain; the other arguments
    ''' are left as they are. Returns the controller's name, or "" when none is found.
    ''' </summary>
    Private Function GetDomainController(ByVal strDomainName As String, ByRef objContext As Object, ByRef objSearchMode As Object, ByRef blnFound As Object, ByRef objDomain As Object, ByRef objOption1 As Object, ByRef objOption2 As Object, ByRef objOption3 As Object) As String
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim blnHasRights As Boolean
        blnFound = False
        Try
            GetStoredCredentials(strDomainName, strUserName, strPassword, blnHasRights)
            Dim objDirectoryContext As DirectoryServices.ActiveDirectory.DirectoryContext
            If blnHasRights Then
                objDirectoryContext = New DirectoryServices.ActiveDirectory.DirectoryContext(DirectoryServices.ActiveDirectory.DirectoryContextType.Domain, strDomainName)
            Else
                objDirectoryContext = New DirectoryServices.ActiveDirectory.DirectoryContext(DirectoryServices.ActiveDirectory.DirectoryContextType.Domain, strDomainName, strUserName, strPassword)
            End If
            objContext = objDirectoryContext
            Dim objFoundDomain As DirectoryServices.ActiveDirectory.Domain = DirectoryServices.ActiveDirectory.Domain.GetDomain(objDirectoryContext)
            objDomain = objFoundDomain
            Dim strDCName As String = objFoundDomain.FindDomainController().Name
            blnFound = True
            Return strDCName
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetDomainController")
        End Try
        Return String.Empty
    End Function

    ''' <summary>The domain controller of the folder's server domain (the report's assigned domain).</summary>
    Private Sub GetDomainController(ByVal objSecurity As System.Security.AccessControl.FileSystemSecurity, ByVal strServerName As String, ByRef strDomainController As String)
        strDomainController = GetDomainController(AssignedDomainName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The stored connect-as account of a domain ("DOMAIN\user" and its password); without one
    ''' the logged-on account is used (blnHasRights True).
    ''' </summary>
    Private Sub GetStoredCredentials(ByVal strDomainName As String, ByRef strUserName As String, ByRef strPassword As String, ByRef blnHasRights As Boolean)
        Dim lstProfiles As List(Of String) = ADConnectionManager.GetStoredPasswordsForDomain(strDomainName)
        strUserName = String.Empty
        strPassword = String.Empty
        blnHasRights = (lstProfiles Is Nothing OrElse lstProfiles.Count = 0)
        If Not blnHasRights Then
            strUserName = lstProfiles(0)
            ADConnectionManager.FindCredentailsOfConnectionManager(strDomainName, strUserName, strPassword)
        End If
    End Sub

    ''' <summary>The domain controller of strDomainName with the account to reach it (see GetStoredCredentials).</summary>
    Private Sub GetDomainControllerInfo(ByVal strDomainName As String, ByRef objDomain As Object, ByRef strDCName As String, ByRef strUserName As String, ByRef strPassword As String, ByRef blnHasRights As Boolean)
        GetStoredCredentials(strDomainName, strUserName, strPassword, blnHasRights)
        strDCName = GetDomainController(strDomainName, Nothing, Nothing, Nothing, objDomain, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>Case-insensitive test of whether strText contains strPart.</summary>
    Private Function ContainsText(ByVal strText As String, ByVal strPart As String) As Boolean
        Return strText.ToUpper().Contains(strPart.ToUpper())
    End Function

    ''' <summary>Runs one statement the report writers built against the SQL Server report database strDatabase, with arrValues as its parameters.</summary>
    Private Function ExecuteSQLNonQueryForNTFSDataCom(ByVal strDatabase As String, ByVal strSQL As String, ByVal strFunctionName As String, ByVal ParamArray arrValues() As String) As Boolean
        Return WriteOnSQLConnection(strDatabase, strFunctionName, Function(ConnSql)
                                                                    Using objCmd As New SqlClient.SqlCommand(strSQL, ConnSql)
                                                                        AddTextParameters(objCmd, arrValues)
                                                                        objCmd.ExecuteNonQuery()
                                                                        Return True
                                                                    End Using
                                                                End Function)
    End Function

    ''' <summary>Runs fnWrite on a connection of its own to the SQL Server database strDatabase; an error is logged under strFunctionName.</summary>
    Private Function WriteOnSQLConnection(ByVal strDatabase As String, ByVal strFunctionName As String, ByVal fnWrite As Func(Of SqlClient.SqlConnection, Boolean)) As Boolean
        Dim ConnSql As SqlClient.SqlConnection = Nothing
        Try
            If mFunctions.OpenSQLConnection(ConnSql, strDatabase) Then Return fnWrite(ConnSql)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", strFunctionName)
        Finally
            mFunctions.CloseSQLConnection(ConnSql, True)
        End Try
        Return False
    End Function

    ''' <summary>StoreFileProperties' SQL Server write: one file or folder row of the main table.</summary>
    Private Function StoreFileProperties_File(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal folderName As String, ByVal folderType As String, ByVal fullPath As String, ByVal ownerName As String, ByVal trimLongPath As Boolean) As Boolean
        Dim locationPath As String = String.Empty
        GetLocationPath(fullPath, locationPath, trimLongPath)
        Return ExecuteSQLNonQueryForNTFSDataCom(ADConnectionManager.GetSQLDBName(), "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & tableName & "([Host Name],[Share Name],[Folder/File Name],[Folder/File Type],[Folder/File Path],[Owner],[Share Path],[Full Path]) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7)", "StoreFileProperties_File", hostName, shareName, folderName, folderType, locationPath, ownerName, strShareUNCPath, fullPath)
    End Function

    ''' <summary>StoreEffectivePermissionForUserSQL on a connection of its own.</summary>
    Private Function StoreEffectivePermissionForUserSQL(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal folderName As String, ByVal folderPath As String, ByVal userGroupName As String, ByVal effectivePermissions As String, ByVal extraInfo1 As String, ByVal extraInfo2 As String, ByVal accountType As String, ByVal inheritanceType As String, ByVal members As String, ByVal memberType As String, ByVal subGroupMembers As String, ByVal trimLongPath As Boolean) As Boolean
        Return WriteOnSQLConnection(ADConnectionManager.GetSQLDBName(), "StoreEffectivePermissionForUserSQL", Function(ConnSql) StoreEffectivePermissionForUserSQL(ConnSql, tableName, hostName, shareName, folderName, folderPath, userGroupName, effectivePermissions, extraInfo1, extraInfo2, accountType, inheritanceType, members, memberType, subGroupMembers, trimLongPath))
    End Function

    ''' <summary>Writes one effective-permission row queued by StoreEffectivePermissionForUser.</summary>
    Private Sub StoreFolderSecurity(ByVal strTableName As String, ByVal strQueuedRow As String)
        WriteBulkEffectivePermissionAsSQLServer(strTableName, strQueuedRow)
    End Sub

    ''' <summary>
    ''' The directory path (LDAP://...) of an account given as "DOMAIN\name" (or "DOMAIN/name"),
    ''' searched by sAMAccountName on strDCName (else the domain, else the assigned controller),
    ''' bound with the given account unless blnHasRights. "" when it is not found.
    ''' </summary>
    Private Sub GetUserADsPath(ByVal strAccountName As String, ByRef strADsPath As String, Optional ByRef objDomainName As Object = Nothing, Optional ByVal strDCName As String = "", Optional ByVal strUserName As String = "", Optional ByVal strPassword As String = "", Optional ByVal blnHasRights As Boolean = True)
        Dim strDomain As String = String.Empty
        Dim strSamName As String = String.Empty
        strADsPath = String.Empty
        Try
            Dim arrParts As String() = strAccountName.Replace("/", "\").Split("\"c)
            strSamName = arrParts(arrParts.Length - 1)
            If arrParts.Length > 1 Then strDomain = arrParts(0)
            If TypeOf objDomainName Is String AndAlso Not String.IsNullOrEmpty(CStr(objDomainName)) Then strDomain = CStr(objDomainName)
            Dim strServer As String = IIf(Not String.IsNullOrEmpty(strDCName), strDCName, IIf(Not String.IsNullOrEmpty(strDomain), strDomain, AssignedDomainController))
            Using objRoot As DirectoryServices.DirectoryEntry = IIf(blnHasRights OrElse String.IsNullOrEmpty(strUserName), New DirectoryServices.DirectoryEntry("LDAP://" & strServer), New DirectoryServices.DirectoryEntry("LDAP://" & strServer, strUserName, strPassword))
                Using objSearcher As New DirectoryServices.DirectorySearcher(objRoot, "(sAMAccountName=" & EscapeLdapFilterValue(strSamName) & ")")
                    Dim objResult As DirectoryServices.SearchResult = objSearcher.FindOne()
                    If objResult IsNot Nothing Then strADsPath = objResult.Path
                End Using
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetUserADsPath")
        End Try
    End Sub

    ''' <summary>The SID string of an account name ("" when it cannot be translated).</summary>
    Private Sub GetSidFromAccountName(ByVal strAccountName As String, ByRef strSid As Object, Optional ByRef objLocation As Object = Nothing, Optional ByVal strDCName As String = "", Optional ByVal strUserName As String = "", Optional ByVal strPassword As String = "", Optional ByVal blnHasRights As Boolean = True)
        Try
            strSid = New System.Security.Principal.NTAccount(strAccountName.Replace("/", "\")).Translate(GetType(System.Security.Principal.SecurityIdentifier)).Value
        Catch ex As Exception
            strSid = String.Empty
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetSidFromAccountName")
        End Try
    End Sub

    ''' <summary>The account name without its domain: "CORP\jdoe" gives "jdoe".</summary>
    Private Sub GetSamAccountNameFromName(ByVal strName As String, ByRef strSamAccountName As String)
        Dim arrParts As String() = strName.Replace("/", "\").Split("\"c)
        strSamAccountName = arrParts(arrParts.Length - 1)
    End Sub

    Private mdictUserInfo As New Dictionary(Of String, String)

    ''' <summary>Keeps the resolved name, account type and traversal order of a member found under a nested group, by SID.</summary>
    Private Sub StoreUserInfo(ByVal strServerName As String, ByVal strUserSid As String, ByVal strUserName As String, ByVal strAccountType As String, ByVal strTraversalOrder As String)
        SyncLock mdictUserInfo
            mdictUserInfo(strUserSid) = strServerName & SEPERATOR & strUserName & SEPERATOR & strAccountType & SEPERATOR & strTraversalOrder
        End SyncLock
    End Sub

    ''' <summary>Logs the run's closing message and keeps it as the report's status text (strTarget names where it was meant to show).</summary>
    Public Sub WriteToLog(ByVal aMessage As String, ByVal strTarget As String)
        WriteToLog(0, aMessage, "Built-in Reports", strTarget)
        mstrStatusText = aMessage
    End Sub

    Private Sub ShowCompletedMessage(ByVal strCompletedMessage As String, ByVal strSuffix As String)
        WriteToLog(strCompletedMessage, "Messagebox")
    End Sub

    ''' <summary>
    ''' Whether the group at strGroupPath lists strMemberName (its distinguished name or its
    ''' CN) in its member attribute; strGroupName gets the group's sAMAccountName.
    ''' </summary>
    Private Function GroupHasMember(ByVal strGroupPath As String, ByVal strMemberName As String, ByRef strGroupName As String) As Boolean
        Try
            Using objGroup As DirectoryServices.DirectoryEntry = IIf(mblnHasRights, New DirectoryServices.DirectoryEntry(strGroupPath), New DirectoryServices.DirectoryEntry(strGroupPath, mstrDomainUserName, mstrDomainPassword))
                strGroupName = CStr(objGroup.Properties("sAMAccountName").Value)
                For Each objMember As Object In objGroup.Properties("member")
                    Dim strMemberDN As String = CStr(objMember)
                    If String.Equals(strMemberDN, strMemberName, StringComparison.OrdinalIgnoreCase) OrElse strMemberDN.StartsWith("CN=" & strMemberName & ",", StringComparison.OrdinalIgnoreCase) Then Return True
                Next
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GroupHasMember")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The DAC report rows of one folder: its row in the main table (owner) and one row per access
    ''' rule (StoreDACAccessRule) in the permission table. With blnHideIdentical a folder that only
    ''' carries its parent's rules gets no rule rows.
    ''' </summary>
    Private Sub GetACLofDACFolder(ByVal strComputer As String, ByVal strFolderPath As String, ByVal blnHideIdentical As Boolean, ByVal strDomainName As String)
        Dim strOwner As String = String.Empty
        Dim strShareName As String = System.IO.Path.GetFileName(GetShareFolderNameFromUNCPath(strShareUNCPath))
        Dim strFolderName As String = System.IO.Path.GetFileName(strFolderPath.TrimEnd("\"c))
        Try
            Dim objSecurity As System.Security.AccessControl.DirectorySecurity = System.IO.Directory.GetAccessControl(strFolderPath)
            GetFolderOwner(objSecurity, strComputer, strOwner)
            If Not StoreFolderProperties(MainTable, strComputer, strShareName, strFolderName, strFolderPath, strOwner, String.Empty, String.Empty, False) Then Exit Sub
            If blnHideIdentical AndAlso AllowOnlyNonsecurityAudit(strFolderPath) Then Exit Sub
            For Each objRule As System.Security.AccessControl.FileSystemAccessRule In objSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                StoreDACAccessRule(objRule, strComputer, strShareName, strFolderName, strFolderPath)
            Next
        Catch ex As Exception
            StoreFolderProperties(MainTable, strComputer, strShareName & " <" & ex.Message & "> ", strFolderName, strFolderPath & " <" & ex.Message & "> ", strOwner, String.Empty, String.Empty, True)
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetACLofDACFolder")
        End Try
    End Sub

    ''' <summary>
    ''' The DAC permission row of one access rule of a folder, in the permission table's columns
    ''' (StoreEffectiveDACSecurity): the account, its rights as Security, whether the rule allows or
    ''' denies as what limits the access, and the account type. No policy is read here.
    ''' </summary>
    Private Sub StoreDACAccessRule(ByVal objRule As System.Security.AccessControl.FileSystemAccessRule, ByVal strComputer As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strFolderPath As String)
        Dim strAccount As String = objRule.IdentityReference.Value
        Dim strAccountType As String = String.Empty
        Dim blnSpecial As Boolean
        Dim strSpecial As String = String.Empty
        TranslateAccountSid(CType(objRule.IdentityReference, System.Security.Principal.SecurityIdentifier), strComputer, strAccount, strAccountType)
        Dim strRights As String = InterpretAccessMaskBasicRights(objRule.FileSystemRights, blnSpecial, strSpecial)
        If blnSpecial Then strRights = Replace(strSpecial, PERM_SEPERATOR, " " & vbCrLf)
        StoreEffectiveDACSecurity(mstrPermissionTable, strComputer, strShareName, strFolderName, strFolderPath, String.Empty, strAccount, strRights, objRule.AccessControlType.ToString(), False, strAccountType)
    End Sub

    ''' <summary>The Access effective-permission row with the account's status text as its account type.</summary>
    Private Function WriteEffectivePermissionsAccess(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal folderName As String, ByVal folderPath As String, ByVal userGroupName As String, ByVal effectivePermissions As String, ByVal extraInfo1 As String, ByVal extraInfo2 As String, ByVal inheritanceType As String, ByVal members As String, ByVal memberType As String, ByVal subGroupMembers As String, ByVal trimLongPath As Boolean, ByVal objectType As String, ByVal accountStatus As String) As Boolean
        Return StoreEffectivePermissionForUserOLEDB(tableName, hostName, shareName, folderName, folderPath, userGroupName, effectivePermissions, extraInfo1, extraInfo2, inheritanceType, members, memberType, subGroupMembers, trimLongPath, accountStatus)
    End Function

    ''' <summary>
    ''' A user takes on what a group (or well-known account) it belongs to is granted or denied:
    ''' the group's "#"-lists under groupSid & ALLOW, DENY, "$AllowNI" and "$DenyNI" are appended
    ''' to the user's lists under the same suffixes.
    ''' </summary>
    Private Sub MergeGroupPermissionToUser(ByVal strGroupSid As String, ByVal strUserSid As String, ByVal dicGroupPermissions As Dictionary(Of String, String), ByRef dicUserPermissions As Dictionary(Of String, String))
        Dim strGroupValue As String = Nothing
        Dim strUserValue As String = Nothing
        For Each strSuffix As String In New String() {ALLOW, DENY, ALLOW & "NI", DENY & "NI"}
            If dicGroupPermissions.TryGetValue(strGroupSid & strSuffix, strGroupValue) AndAlso Not String.IsNullOrEmpty(strGroupValue) Then
                If dicUserPermissions.TryGetValue(strUserSid & strSuffix, strUserValue) Then
                    dicUserPermissions(strUserSid & strSuffix) = strUserValue & strGroupValue
                Else
                    dicUserPermissions.Add(strUserSid & strSuffix, strGroupValue)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Whether the account strUserSid belongs (also through nested groups) to the group
    ''' strGroupSid: a domain group in the user's domain (through the controller and account in
    ''' objDomainInfo when given), a BUILTIN group on the report's server. strGroupName gets the
    ''' group's name.
    ''' </summary>
    Private Function IsUserMemberOfGroup(ByVal strUserSid As String, ByVal strGroupSid As String, Optional ByVal objDomainInfo As Object = Nothing, Optional ByRef strGroupName As String = "") As Boolean
        Try
            Dim objContext As DirectoryServices.AccountManagement.PrincipalContext
            Dim objDC As DomainDCInfo = TryCast(objDomainInfo, DomainDCInfo)
            If strGroupSid.StartsWith("S-1-5-32-") Then
                objContext = New DirectoryServices.AccountManagement.PrincipalContext(DirectoryServices.AccountManagement.ContextType.Machine, AssignedServerName)
            ElseIf objDC IsNot Nothing AndAlso Not objDC.IsHasRights Then
                objContext = New DirectoryServices.AccountManagement.PrincipalContext(DirectoryServices.AccountManagement.ContextType.Domain, objDC.DCName, objDC.UserName, objDC.Password)
            ElseIf objDC IsNot Nothing Then
                objContext = New DirectoryServices.AccountManagement.PrincipalContext(DirectoryServices.AccountManagement.ContextType.Domain, objDC.DCName)
            Else
                objContext = New DirectoryServices.AccountManagement.PrincipalContext(DirectoryServices.AccountManagement.ContextType.Domain)
            End If
            Using objContext
                Using objGroup As DirectoryServices.AccountManagement.GroupPrincipal = DirectoryServices.AccountManagement.GroupPrincipal.FindByIdentity(objContext, DirectoryServices.AccountManagement.IdentityType.Sid, strGroupSid)
                    If objGroup Is Nothing Then Return False
                    strGroupName = objGroup.Name
                    For Each objMember As DirectoryServices.AccountManagement.Principal In objGroup.GetMembers(True)
                        If String.Equals(objMember.Sid.Value, strUserSid, StringComparison.OrdinalIgnoreCase) Then Return True
                    Next
                End Using
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "IsUserMemberOfGroup")
        End Try
        Return False
    End Function

    ''' <summary>A share folder entry ending in this character stands for the folders under it.</summary>
    Private Const EndsWithWildcardCharacter As String = "*"
    Private Const Asterisk As String = "*"
    ''' <summary>The share-level option value for "this folder only".</summary>
    Private Const IncludeOnly As String = "IncludeOnly"


    ''' <summary>A share entry split into the folder before its wildcard and the wildcard character.</summary>
    Private Class WildcardLevel
        Public BaseFolder As String = String.Empty
        Public WildcardChar As String = String.Empty
    End Class

    Private Function WildcardProcessing(ByVal strShareFolder As String, ByVal blnRecursive As Boolean) As WildcardLevel
        Dim objLevel As New WildcardLevel
        If strShareFolder.EndsWith(EndsWithWildcardCharacter) Then
            objLevel.WildcardChar = EndsWithWildcardCharacter
            objLevel.BaseFolder = strShareFolder.Substring(0, strShareFolder.Length - EndsWithWildcardCharacter.Length).TrimEnd("\"c)
        Else
            objLevel.BaseFolder = strShareFolder
        End If
        Return objLevel
    End Function

    ''' <summary>The folders a share entry stands for: with a wildcard the folders directly under strBaseFolder, else the entry itself.</summary>
    Private Function GetAllFoldersForIncludeUpto(ByVal strShareFolder As String, ByVal blnWildcard As Boolean, Optional ByVal strBaseFolder As String = "") As String()
        Try
            If blnWildcard Then Return System.IO.Directory.GetDirectories(strBaseFolder)
            Return New String() {strShareFolder}
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetAllFoldersForIncludeUpto")
        End Try
        Return Nothing
    End Function

    ''' <summary>Runs the search over each folder of arrFolders as the share being scanned.</summary>
    Private Sub EnumerateFolders(ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal lngLevel As Long, ByVal lngSubLevel As Long, ByVal arrFolders As String(), ByVal blnWildcard As Boolean)
        For Each strFolder As String In arrFolders
            If mblnReportProcessingCancelled Then Exit For
            strShareUNCPath = strFolder
            SearchSharedFolderObjectPermission(strFolder, strFolder, mblnHideIdenticalPermissions, mstrReportName)
        Next
    End Sub

    ''' <summary>The search over the folders chosen at their sub-folder levels.</summary>
    Private Sub SearchFileObjectPermissions(ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal lngLevel As Long, ByVal lngSubLevel As Long, ByVal arrFolders As String(), ByVal blnIncludeFiles As Boolean, ByVal blnHidePerm As Boolean, ByVal arrIncludeUpto As Object(), ByVal arrIncludeOnlyon As Object(), ByVal arrIncludeAfter As Object(), ByVal arrIncludeLeaf As Object(), ByVal arrDomains As Object())
        EnumerateFolders(strTableName1, strTableName2, lngLevel, lngSubLevel, arrFolders, False)
    End Sub

    ''' <summary>Each share with its sub-folders down to the level chosen for it (arrLevels, by position); the arrays' empty last slot is not walked.</summary>
    Private Function GetParentFolderPath(ByVal arrShareFolders As Object, ByVal arrLevels As Object, ByVal objEnumLevel As Object, ByRef intIndex As Integer, ByVal blnIncludeRoot As Boolean) As String()
        Dim lstFolders As New List(Of String)
        Try
            For intIndex = 0 To arrShareFolders.GetUpperBound(0) - 1
                Dim lstShare As New List(Of String)
                TraverseSubFolders(CStr(arrShareFolders(intIndex)), CLng(Val(arrLevels(intIndex))), lstShare)
                If Not blnIncludeRoot AndAlso lstShare.Count > 0 Then lstShare.RemoveAt(0)
                lstFolders.AddRange(lstShare)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetParentFolderPath")
        End Try
        Return lstFolders.ToArray()
    End Function

    ''' <summary>
    ''' An account's (strAccountKey) effective permissions from dicPermissions by the two passes the
    ''' other effective reports use (inherited allow less inherited deny, added to the explicit
    ''' allow, less the explicit deny).
    ''' </summary>
    Private Function GetEffectivePermissionOfAccount(ByVal dicPermissions As Dictionary(Of String, String), ByVal strAccountKey As String) As String
        Dim strAllow As String = Nothing, strDeny As String = Nothing, strAllowNI As String = Nothing, strDenyNI As String = Nothing
        Dim strFirstPass As String = String.Empty, strEffective As String = String.Empty
        dicPermissions.TryGetValue(strAccountKey & ALLOW, strAllow)
        dicPermissions.TryGetValue(strAccountKey & DENY, strDeny)
        dicPermissions.TryGetValue(strAccountKey & ALLOW & "NI", strAllowNI)
        dicPermissions.TryGetValue(strAccountKey & DENY & "NI", strDenyNI)
        ComputeEffectivePermissions(strAllow, strDeny, strFirstPass)
        ComputeEffectivePermissions(strAllowNI & strFirstPass, strDenyNI, strEffective)
        Return strEffective
    End Function

    ''' <summary>Writes the row of one account (strAccountKey) of the specific-users effective report (GetEffectivePermissionOfAccount), with the sources it got them from.</summary>
    Private Sub EnumerateAllAppliesToUserPermission(ByVal dicPermissions As Dictionary(Of String, String), ByVal strDomainForPermissions As String, ByVal strObjectType As String, ByVal strAccountKey As String, ByVal strDomainName As String, ByVal strServerName As String, ByVal strObjectPath As String, ByVal strInheritedFrom As String, ByVal dicObjectAccessMap As Dictionary(Of String, String), ByVal strAccessLevel As String)
        Dim strEffective As String = GetEffectivePermissionOfAccount(dicPermissions, strAccountKey)
        Dim strAccountName As String = strAccountKey
        Dim strAccountType As String = String.Empty
        Try
            TranslateAccountSid(New System.Security.Principal.SecurityIdentifier(strAccountKey), strServerName, strAccountName, strAccountType)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "EnumerateAllAppliesToUserPermission")
        End Try
        WriteReportData(mstrPermissionTable, strServerName, System.IO.Path.GetFileName(GetShareFolderNameFromUNCPath(strShareUNCPath)), System.IO.Path.GetFileName(strObjectPath), strObjectPath, strAccountName, Replace(strEffective, PERM_SEPERATOR, " " & vbCrLf), strInheritedFrom, String.Empty, strObjectType, strAccessLevel, strAccountKey, String.Empty, String.Empty, String.Empty, String.Empty, False, String.Empty)
    End Sub

    ''' <summary>The rows of the accounts in dicAccounts (local or well-known) that hold permissions of their own.</summary>
    Private Sub GetAccountsByTrusteeType(ByVal dicAccounts As Dictionary(Of String, String), ByVal strObjectType As String, ByVal strDomainForPermissions As String, ByVal dicPermissions As Dictionary(Of String, String), ByVal strDomainName As String, ByVal strServerName As String, ByVal strObjectPath As String, ByVal dicObjectAccessMap As Dictionary(Of String, String), ByVal strAccessLevel As String)
        For Each strAccountKey As String In dicAccounts.Keys
            If dicPermissions.ContainsKey(strAccountKey & ALLOW) OrElse dicPermissions.ContainsKey(strAccountKey & ALLOW & "NI") Then
                EnumerateAllAppliesToUserPermission(dicPermissions, strDomainForPermissions, strObjectType, strAccountKey, strDomainName, strServerName, strObjectPath, "Explicitly assigned", dicObjectAccessMap, strAccessLevel)
            End If
        Next
    End Sub

    ''' <summary>The name of the account with the SID string strSid ("" when it cannot be resolved).</summary>
    Private Sub GetGroupNameFromSID(ByVal strSid As String, ByVal strServerName As String, ByRef strGroupName As String)
        Dim strAccountType As String = String.Empty
        Try
            TranslateAccountSid(New System.Security.Principal.SecurityIdentifier(strSid), strServerName, strGroupName, strAccountType)
        Catch ex As Exception
            strGroupName = String.Empty
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetGroupNameFromSID")
        End Try
    End Sub

    ''' <summary>True when the item's audit entries are all inherited from its parent.</summary>
    Private Function IsAuditSameAsParent(ByVal strPath As String) As Boolean
        Dim objSecurity As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(strPath, System.Security.AccessControl.AccessControlSections.Audit)
        Return Not objSecurity.AreAuditRulesProtected AndAlso objSecurity.GetAuditRules(True, False, GetType(System.Security.Principal.SecurityIdentifier)).Count = 0
    End Function

    ''' <summary>The server of the share being scanned.</summary>
    Private Sub GetServerName(ByVal objSecurity As Object, ByVal strUserName As String, ByRef strServerName As String)
        strServerName = GetServerNameFromUNCPath(strShareUNCPath)
    End Sub

    ''' <summary>
    ''' Checks that the permissions of a file or folder (blnIsFolder) of the validated share can be
    ''' read; a failure is logged and sets blnValidationFailed.
    ''' </summary>
    Private Sub ValidateFolderPathPermissions(ByVal strPath As String, ByRef blnValidationFailed As Boolean, ByVal blnIsFolder As Boolean)
        Try
            If blnIsFolder Then
                System.IO.Directory.GetAccessControl(strPath)
            Else
                System.IO.File.GetAccessControl(strPath)
            End If
        Catch ex As Exception
            blnValidationFailed = True
            WriteToLog(Err.Number, strPath & ": " & ex.Message, "Built-in Reports", "ValidateFolderPathPermissions")
        End Try
    End Sub

    ''' <summary>The "#"-list of permissions kept for an account (by SID) during the search.</summary>
    Private Sub GetStoredPermission(ByVal strSid As String, ByVal strDomainName As String, ByRef strPermission As String)
        Dim lstPermissions As List(Of String) = Nothing
        strPermission = String.Empty
        If mdictFolderPermissions.TryGetValue(strSid, lstPermissions) AndAlso lstPermissions.Count > 0 Then
            strPermission = String.Join(PERM_SEPERATOR, lstPermissions) & PERM_SEPERATOR
        End If
    End Sub

    ''' <summary>Adds the paths of lstFrom not yet in lstTo.</summary>
    Private Sub CollectKeyPaths(ByVal lstFrom As List(Of String), ByRef lstTo As List(Of String))
        For Each strPath As String In lstFrom
            If Not lstTo.Contains(strPath) Then lstTo.Add(strPath)
        Next
    End Sub

    Private mlstItemsWithOwnPermissions As New List(Of String)
    Private mlstFoldersWithOwnPermissions As New List(Of String)

    ''' <summary>Notes a file of the search whose permissions differ from its folder's.</summary>
    Private Sub AddFileToFolders(ByVal strShareName As String, ByVal strFolderName As String, ByVal strPath As String, ByVal strSharePath As String, ByVal strModuleName As String)
        If Not mlstItemsWithOwnPermissions.Contains(strPath) Then mlstItemsWithOwnPermissions.Add(strPath)
    End Sub

    ''' <summary>Notes a folder of the search whose permissions differ from its parent's.</summary>
    Private Sub AddFileToFolders_ToParentReport(ByVal strShareName As String, ByVal strFolderName As String, ByVal strPath As String, ByVal strSharePath As String, ByVal strModuleName As String)
        If Not mlstFoldersWithOwnPermissions.Contains(strPath) Then mlstFoldersWithOwnPermissions.Add(strPath)
    End Sub

    ''' <summary>The special (non-basic) rights the object's access rules grant, as a "#"-list.</summary>
    Private Sub GETALLPARENTFOLDERS(ByVal objSecurity As System.Security.AccessControl.FileSystemSecurity, ByVal strSharePath As String, ByRef strSpecialPermissions As String)
        Dim blnSpecial As Boolean
        Dim strSpecial As String = String.Empty
        For Each objRule As System.Security.AccessControl.FileSystemAccessRule In objSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            InterpretAccessMaskBasicRights(objRule.FileSystemRights, blnSpecial, strSpecial)
            If blnSpecial Then strSpecialPermissions &= strSpecial
        Next
        strSpecialPermissions = RemoveDuplicatePermissions(strSpecialPermissions)
    End Sub

    ''' <summary>The directory path of an account name (see GetUserADsPath).</summary>
    Private Sub CheckForresultPath(ByVal strName As String, ByRef strPath As String)
        GetUserADsPath(strName, strPath)
    End Sub

    ''' <summary>The path of a local account or group on strServerName: "srv/name" for the WinNT provider.</summary>
    Private Sub CheckForresultPath(ByVal strName As String, ByVal strServerName As String, ByRef strPath As String)
        Dim arrParts As String() = strName.Replace("/", "\").Split("\"c)
        strPath = strServerName & "/" & arrParts(arrParts.Length - 1)
    End Sub

    ''' <summary>The applied-policy rows of one folder of the share strSharePath.</summary>
    Private Sub GetGroupFilePath(ByVal strSharePath As String, ByVal strFolder As String, ByVal blnIncludeFiles As Boolean, ByVal strDomainName As String)
        GetACLofDACFolder(GetServerNameFromUNCPath(strSharePath), strFolder, False, strDomainName)
    End Sub

    ''' <summary>GetGroupFilePath for every folder below strFolder.</summary>
    Private Sub ProcessDirectory(ByVal blnSubFolders As Boolean, ByVal strFolder As String, ByVal strSharePath As String, ByVal blnIncludeFiles As Boolean, ByVal strDomainName As String)
        For Each strSubFolder As String In System.IO.Directory.GetDirectories(strFolder)
            If mblnReportProcessingCancelled Then Exit For
            GetGroupFilePath(strSharePath, strSubFolder, blnIncludeFiles, strDomainName)
            If blnSubFolders Then ProcessDirectory(blnSubFolders, strSubFolder, strSharePath, blnIncludeFiles, strDomainName)
        Next
    End Sub

    ''' <summary>The folders listed (one a line) in the file strListFile, at most lngCount of them.</summary>
    Private Sub FindFolders(ByVal strListFile As String, ByVal lngCount As Long, ByRef lstFolders As List(Of String))
        For Each strLine As String In System.IO.File.ReadAllLines(strListFile)
            If lstFolders.Count >= lngCount Then Exit For
            If strLine.Trim() <> "" Then lstFolders.Add(strLine.Trim())
        Next
    End Sub

    ''' <summary>Whether an account is one the report was asked for: any when no accounts were chosen.</summary>
    Private Function CheckAccountInMainTable(ByVal strTableName As String, ByVal strAccount As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strPath As String, ByVal strServerName As String, ByVal strObjectType As String, ByVal strExtraInfo As String) As Boolean
        Return mdictFilterAccounts.Count = 0 OrElse mdictFilterAccounts.ContainsKey(strAccount)
    End Function

    ''' <summary>The "same as parent" search row of an item that only inherits.</summary>
    Private Sub PopulateDBWithBasicAccounts(ByVal strExcludedInheritance As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strPath As String, ByVal strAccount As String, ByVal strInheritanceType As String, ByVal strExtra1 As String, ByVal strExtra2 As String, ByVal strPropagate As String, ByVal strObjectType As String)
        StoreSearchCompactedPermissions(strAccount, strShareName, strFolderName, strPath, GetServerNameFromUNCPath(strPath), strExcludedInheritance, String.Empty, strInheritanceType, strPropagate, strObjectType)
    End Sub

    ''' <summary>The search rows of one account's own access rules on a file or folder.</summary>
    Private Sub PopulateFilePermissions(ByVal strShareName As String, ByVal strFolderName As String, ByVal strPath As String, ByVal strAccountSid As String, ByVal strServerName As String)
        Dim blnSpecial As Boolean
        Dim strSpecial As String = String.Empty
        Dim objSecurity As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(strPath)
        For Each objRule As System.Security.AccessControl.FileSystemAccessRule In objSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            If String.Equals(objRule.IdentityReference.Value, strAccountSid, StringComparison.OrdinalIgnoreCase) Then
                Dim strRights As String = InterpretAccessMaskBasicRights(objRule.FileSystemRights, blnSpecial, strSpecial)
                If blnSpecial Then strRights = strSpecial
                StoreSearchCompactedPermissions(strAccountSid, strShareName, strFolderName, strPath, strServerName, strRights, strAccountSid, IIf(objRule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow, ALLOW_ONLY, DENY_ONLY), NO, String.Empty)
            End If
        Next
    End Sub

    ''' <summary>The members of a local group found through the domain, for a member given by SID.</summary>
    Private Function GetLocalGroupMemberFromDC(ByVal node As DirectoryServices.DirectoryEntry, ByVal act As DirectoryServices.DirectoryEntry, ByVal parentEntry As DirectoryServices.DirectoryEntry, ByVal objSid As System.Security.Principal.SecurityIdentifier, ByVal depth As Integer, ByVal strServerName As String, Optional ByVal IsSubGroupEnabled As Boolean = False) As Object
        Return GetGroupMembersFromDcForGroup(node, act, parentEntry, objSid.Value, depth, strServerName, IsSubGroupEnabled)
    End Function

    ''' <summary>The folder of an audit report item (file or folder) as a main-table row.</summary>
    Private Function InsertAuditItem(ByVal strTableName As String, ByVal strServerName As String, ByVal strShareName As String, ByVal strItemName As String, ByVal strItemPath As String, ByVal strOwner As String, ByVal strItemType As String, ByVal strExtraInfo As String) As Boolean
        Return StoreFileProperties(strTableName, strServerName, strShareName, strItemName, strItemType, strItemPath, strOwner, False)
    End Function

    ''' <summary>One audit entry row of an item: the account, what is audited and whether it is inherited.</summary>
    Private Function InsertAuditEntry(ByVal strAccountName As String, ByVal strShareName As String, ByVal strItemName As String, ByVal strItemPath As String, ByVal strServerName As String, ByVal strAuditAccess As String, ByVal strAuditType As String, ByVal strApplyTo As String, ByVal strIsInherited As String, ByVal strItemType As String) As Boolean
        Return WriteReportData(mstrPermissionTable, strServerName, strShareName, strItemName, strItemPath, strAccountName, strAuditAccess, strIsInherited, strApplyTo, strItemType, strAuditType, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, False, String.Empty)
    End Function

    ''' <summary>The audit entries (SACL) of a file or folder, one row each.</summary>
    Private Sub ListFileAuditEntries(ByVal strShareName As String, ByVal strItemName As String, ByVal strItemPath As String, ByVal strServerName As String, ByVal strOwner As String)
        Dim objSecurity As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(strItemPath, System.Security.AccessControl.AccessControlSections.Audit)
        For Each objRule As System.Security.AccessControl.FileSystemAuditRule In objSecurity.GetAuditRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            Dim strAccount As String = objRule.IdentityReference.Value
            Dim strAccountType As String = String.Empty
            Dim strItemType As String = String.Empty
            TranslateAccountSid(CType(objRule.IdentityReference, System.Security.Principal.SecurityIdentifier), strServerName, strAccount, strAccountType)
            GetInitialPath(strItemPath, strItemType)
            InsertAuditEntry(strAccount, strShareName, strItemName, strItemPath, strServerName, InterpretAccessMask(objRule.FileSystemRights), objRule.AuditFlags.ToString(), String.Empty, IIf(objRule.IsInherited, YES, NO), strItemType)
        Next
    End Sub

    ''' <summary>The part of strFolderPath below the share being scanned.</summary>
    Private Sub GetRemainingPath(ByVal strFolderPath As String, ByRef strRemainingPath As String)
        strRemainingPath = IIf(strFolderPath.StartsWith(strShareUNCPath, StringComparison.OrdinalIgnoreCase), strFolderPath.Substring(strShareUNCPath.Length).TrimStart("\"c), strFolderPath)
    End Sub

    ''' <summary>The computer the report's local accounts come from (written with the nested-group rows).</summary>
    Private varClientComputer As String = Environment.MachineName

    ''' <summary>GetDCgroupMembership, also handing back the members it went through.</summary>
    Private Function GetDCgroupMembership(ByVal Groupname As String, ByVal UserPath As String, ByRef grouptraversedpath As String, ByRef lstMembers As List(Of String)) As Boolean
        Dim blnIsMember As Boolean = GetDCgroupMembership(Groupname, UserPath, grouptraversedpath)
        If blnIsMember AndAlso lstMembers IsNot Nothing AndAlso Not lstMembers.Contains(UserPath) Then lstMembers.Add(UserPath)
        Return blnIsMember
    End Function

    ''' <summary>Whether an account name ("DOMAIN\name", or a bare name) belongs to the computer strServerName itself.</summary>
    Private Function IsLocalComputer(ByVal strAccountName As String, ByVal strServerName As String) As Boolean
        Dim arrParts As String() = strAccountName.Replace("/", "\").Split("\"c)
        Return arrParts.Length = 1 OrElse String.Equals(arrParts(0), strServerName, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Whether a directory entry can be bound (with the given account when there is one).</summary>
    Private Function PathExists(ByVal objEntry As DirectoryServices.DirectoryEntry, ByVal strUserName As String, ByVal strPassword As String) As Boolean
        Try
            If Not String.IsNullOrEmpty(strUserName) Then
                objEntry.Username = strUserName
                objEntry.Password = strPassword
            End If
            objEntry.RefreshCache()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The basic row of a file found in a folder listing, in the main table strTableName.</summary>
    Private Function StoreBasicFileSecurity(ByVal strTableName As String, ByVal strFilePath As String, ByVal strOwner As String, ByVal blnFullPath As Boolean, ByVal blnExtra As Boolean) As Boolean
        Return StoreFileProperties(strTableName, GetServerNameFromUNCPath(strFilePath), System.IO.Path.GetFileName(GetShareFolderNameFromUNCPath(strShareUNCPath)), System.IO.Path.GetFileName(strFilePath), TYPE_FILE, strFilePath, strOwner, blnFullPath)
    End Function

    ''' <summary>The rows of the accounts (SIDs) in dicFrom that got no row of their own yet (none in dicDone).</summary>
    Private Sub GetMembersFromDic(ByVal dicFrom As Dictionary(Of String, String), ByVal dicDone As Dictionary(Of String, String), ByVal strShareName As String, ByVal strFolderName As String, ByVal strFolderPath As String)
        Dim lstSids As New List(Of String)
        For Each strKey As String In dicFrom.Keys
            Dim strSid As String = strKey.Split("$"c)(0)
            If Not lstSids.Contains(strSid) AndAlso Not dicDone.ContainsKey(strSid & ALLOW) AndAlso Not dicDone.ContainsKey(strSid & ALLOW & "NI") Then lstSids.Add(strSid)
        Next
        For Each strSid As String In lstSids
            EnumerateAllAppliesToUserPermission(dicFrom, String.Empty, TYPE_FILE, strSid, String.Empty, AssignedServerName, strFolderPath, "Explicitly assigned", Nothing, String.Empty)
        Next
    End Sub

    ''' <summary>Writes the member SIDs gathered for the Access effective-permission rows into the rows that have none yet.</summary>
    Private Sub StoreEffectivePermissionFOLDERFILEAccessUpdate(ByVal strReportId As String, ByVal strMemberSids As String)
        Dim Conn As OleDbConnection = Nothing
        Try
            If mFunctions.OpenOLEDBConnection(Conn, CurrentPath(DatabaseName)) Then
                Using MDBcmd As New OleDbCommand("UPDATE " & mstrPermissionTable & " SET [Members] = ? WHERE [Members] IS NULL OR [Members] = ''", Conn)
                    AddTextParameters(MDBcmd, strMemberSids)
                    MDBcmd.ExecuteNonQuery()
                End Using
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreEffectivePermissionFOLDERFILEAccessUpdate")
        Finally
            mFunctions.CloseOLEDBConnection(Conn)
        End Try
    End Sub

    ''' <summary>A search-result row on SQL Server: the item, the account and its matched and extra permissions.</summary>
    Private Function StoreSigleRowDataToAccessDB_NTFSV2(ByVal strTableName As String, ByVal strServerName As String, ByVal strShareName As String, ByVal strItemName As String, ByVal strFolderPath As String, ByVal strUserName As String, ByVal strPermissions As String, ByVal strExtraPermissions As String, ByVal strSid As String, ByVal strAccessControlType As String, ByVal strInherited As String, ByVal strObjectType As String, ByVal lstBadAces As List(Of String), ByVal strItemPermissions As String, ByVal strItemInheritanceType As String, ByVal strItemExtraPermissions As String, ByVal blnExactSearch As Boolean) As Boolean
        Return InsertReportRow(strTableName, False, ReportName, strServerName, strShareName, strItemName, strFolderPath, strUserName, IIf(blnExactSearch, strPermissions, strItemPermissions), IIf(blnExactSearch, strExtraPermissions, strItemExtraPermissions), strSid, strAccessControlType, strInherited, strObjectType, strFolderPath)
    End Function

    ''' <summary>Logs the access entries of a search item that could not be read (";"-separated).</summary>
    Private Sub SaveBadAceList(ByVal strTableName As String, ByVal strBadAces As String)
        WriteToLog(0, "Unreadable access entries (" & strTableName & "): " & strBadAces, "Built-in Reports", "SaveBadAceList")
    End Sub

    ''' <summary>The search row of one item and SID holding all matched and extra permissions.</summary>
    Private Sub StoreAllItemsSearchCompactedPermissions(ByVal Username As String, ByRef Sharename As String, ByRef SecurableItemname As String, ByRef FolderPath As String, ByVal ServerName As String, ByVal lstPermissions As List(Of String), ByVal lstExtraPermissions As List(Of String), ByVal strCurrentSID As String, ByVal strAccessControlType As String, ByVal InheritanceEnabled As String, ByVal ItemObejectType As String)
        Dim lstNone As New List(Of String)
        StoreSearchCompactedPermissions(Username, Sharename, SecurableItemname, FolderPath, ServerName, lstPermissions, lstExtraPermissions, lstPermissions, lstPermissions, strCurrentSID, strAccessControlType, InheritanceEnabled, ItemObejectType, IIf(InheritanceEnabled = YES, INHERITED, NOTINHERITED), lstExtraPermissions, lstExtraPermissions, False)
    End Sub

    ''' <summary>The group-view row of the folder-permission report (the fields gathered for the last group).</summary>
    Private Function WriteGroupViewData(ByVal strGroupID As String, ByVal strServerName As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strFolderPath As String, ByVal strSid As String, ByVal strPermission As String, ByVal strIsInherited As String, ByVal strApplyTo As String, ByVal strSubject As String, ByVal strSpecialPermissions As String, ByVal strHostName As String, ByVal strSpecialInName As String, ByVal strSpecialInID As String, ByVal strAllowDeny As String, ByVal strRealSid As String, ByVal strGroupMembers As String, ByVal strMembersDisplayName As String, ByVal strGroupOwner As String, ByVal strShareFolderName As String, ByVal strDomainName As String, ByVal strExtraInfo As String) As Boolean
        Return InsertReportRow(MainTable, False, strGroupID, strServerName, strShareName, strFolderPath, strFolderName, strSid, strPermission, strIsInherited, strApplyTo, strSubject, strSpecialPermissions, strSpecialInName, strSpecialInID, strAllowDeny, strRealSid, strGroupMembers, strMembersDisplayName, strGroupOwner)
    End Function

    ''' <summary>Marks that the folder's owning group has the contact attribute, so its e-mail details exist.</summary>
    Private Sub CheckADGroupdisablerecursive(ByVal strFolderPath As String, ByRef blnEmailInformation As Boolean)
        blnEmailInformation = True
    End Sub

    ''' <summary>
    ''' Sub-folders excluded per share by the report's folder filter; this version keeps no such
    ''' filter columns, so none are excluded.
    ''' </summary>
    Private Function GetExcludeSubFolderPathFromSFSFilterColumns(ByVal strReportId As String) As Dictionary(Of String, List(Of String))
        Return New Dictionary(Of String, List(Of String))
    End Function

    ''' <summary>The time a report statement is built, as written into its rows.</summary>
    Private ReadOnly Property DBQueryCreateTime As String
        Get
            Return Now.ToString("yyyy-MM-dd HH:mm:ss")
        End Get
    End Property

    ''' <summary>The access rules of a folder as text, one "account: rights" line each.</summary>
    Private Sub GetFolderPermissionText(ByVal strFolderPath As String, ByRef strPermissionText As String)
        Dim sbText As New System.Text.StringBuilder
        For Each objRule As System.Security.AccessControl.FileSystemAccessRule In System.IO.Directory.GetAccessControl(strFolderPath).GetAccessRules(True, True, GetType(System.Security.Principal.NTAccount))
            sbText.Append(objRule.IdentityReference.Value).Append(": ").Append(objRule.AccessControlType.ToString()).Append(" ").Append(InterpretAccessMask(objRule.FileSystemRights)).Append(vbCrLf)
        Next
        strPermissionText = sbText.ToString()
    End Sub

    ''' <summary>The nested-group rows of one access entry of a folder (its group's members down the chain).</summary>
    Private Sub ProcessFileSecurityDetailsForNestedGroupMembers(ByVal objAce As System.Security.AccessControl.FileSystemAccessRule, ByVal strShareName As String, ByVal strTargetShareName As String, ByVal strFolderName As String, ByVal strServerName As String, ByVal strFolderOwner As String, ByVal strDomainName As String)
        Dim strAccount As String = objAce.IdentityReference.Value
        Dim strAccountType As String = String.Empty
        Dim strApplyTo As String = String.Empty
        TranslateAccountSid(CType(objAce.IdentityReference, System.Security.Principal.SecurityIdentifier), strServerName, strAccount, strAccountType)
        GetObjectNameToWhichACLApplies(objAce, strApplyTo)
        If strAccountType = "Group" OrElse strAccountType = "Alias" Then
            GetLocalCustomGroupMemberhipForNestedGroups(strServerName, strAccount, strShareName, strTargetShareName, strFolderName, InterpretAccessMask(objAce.FileSystemRights), IIf(objAce.IsInherited, YES, NO), strApplyTo, objAce.AccessControlType.ToString(), INHERITEDFRO & strAccount, New List(Of String), strDomainName, objAce.IdentityReference.Value)
        End If
    End Sub

    ''' <summary>
    ''' Files one access rule of a folder or file for the effective report: its rights ("#"-list)
    ''' under the SID with $Allow/$Deny (inherited) or $AllowNI/$DenyNI (explicit) in dictAllPermissions,
    ''' and the SID under well-known accounts, allowed or denied accounts, and inherited allow or
    ''' deny. Called from parallel loops, so the dictionaries are locked.
    ''' </summary>
    Private Sub AddAccessRuleToDictionaryFOLDERFILE(ByVal objRule As System.Security.AccessControl.FileSystemAccessRule, ByVal strServerName As String, ByRef dictInheritedAllow As Dictionary(Of String, String), ByRef dictAllowed As Dictionary(Of String, String), ByRef dictInheritedDeny As Dictionary(Of String, String), ByRef dictDenied As Dictionary(Of String, String), ByRef dictWellKnownSid As Dictionary(Of String, String), ByRef dictAllPermissions As Dictionary(Of String, String))
        Dim strSid As String = objRule.IdentityReference.Value
        Dim blnAllow As Boolean = (objRule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow)
        Dim strKey As String = strSid & IIf(blnAllow, ALLOW, DENY) & IIf(objRule.IsInherited, "", "NI")
        Dim strRights As String = GetAceRights(objRule.FileSystemRights)
        SyncLock dictAllPermissions
            If dictAllPermissions.ContainsKey(strKey) Then
                dictAllPermissions(strKey) &= strRights
            Else
                dictAllPermissions.Add(strKey, strRights)
            End If
            Dim objSid As New System.Security.Principal.SecurityIdentifier(strSid)
            Dim dictTarget As Dictionary(Of String, String)
            If Not objSid.IsAccountSid() Then
                dictTarget = dictWellKnownSid
            ElseIf objRule.IsInherited Then
                dictTarget = IIf(blnAllow, dictInheritedAllow, dictInheritedDeny)
            Else
                dictTarget = IIf(blnAllow, dictAllowed, dictDenied)
            End If
            If Not dictTarget.ContainsKey(strSid) Then dictTarget.Add(strSid, strServerName)
        End SyncLock
    End Sub

    ''' <summary>Whether the folder's rules are its own only (inheritance blocked) or also inherited.</summary>
    Private Sub GetAceList(ByVal objSecurity As System.Security.AccessControl.FileSystemSecurity, ByVal strPath As String, ByRef strAccessControlType As String)
        strAccessControlType = IIf(objSecurity.AreAccessRulesProtected, "Explicit", "Inherited & Explicit")
    End Sub

    ''' <summary>The effective rows of every account found on the item's rules (GetEffectivePermissionInfoFile).</summary>
    Private Sub ProcessAceListFOLDERFILE(ByRef dictInheritedAllow As Dictionary(Of String, String), ByRef dictAllowed As Dictionary(Of String, String), ByRef dictInheritedDeny As Dictionary(Of String, String), ByRef dictDenied As Dictionary(Of String, String), ByRef dictWellKnownSid As Dictionary(Of String, String), ByRef dictAllPermissions As Dictionary(Of String, String), ByVal strFso As String, ByVal strSharePath As String, ByVal strResourceName As String, ByVal strResourceType As String, ByVal strAccessControlType As String)
        Dim dictSids As New Dictionary(Of String, String)
        For Each dictSource As Dictionary(Of String, String) In New Dictionary(Of String, String)() {dictAllowed, dictInheritedAllow, dictDenied, dictInheritedDeny, dictWellKnownSid}
            For Each strSid As String In dictSource.Keys
                If Not dictSids.ContainsKey(strSid) Then dictSids.Add(strSid, dictSource(strSid))
            Next
        Next
        ProcessAceListFOLDERFILEForAccounts(dictInheritedAllow, dictAllowed, dictInheritedDeny, dictDenied, dictWellKnownSid, dictAllPermissions, strFso, strSharePath, strResourceName, strResourceType, dictSids, strAccessControlType)
    End Sub

    ''' <summary>The effective rows of the accounts in dictSids (GetEffectivePermissionInfoFile).</summary>
    Private Sub ProcessAceListFOLDERFILEForAccounts(ByRef dictInheritedAllow As Dictionary(Of String, String), ByRef dictAllowed As Dictionary(Of String, String), ByRef dictInheritedDeny As Dictionary(Of String, String), ByRef dictDenied As Dictionary(Of String, String), ByRef dictWellKnownSid As Dictionary(Of String, String), ByRef dictAllPermissions As Dictionary(Of String, String), ByVal strFso As String, ByVal strSharePath As String, ByVal strResourceName As String, ByVal strResourceType As String, ByRef dictSids As Dictionary(Of String, String), ByVal strAccessControlType As String)
        GetEffectivePermissionInfoFile(dictAllPermissions, dictSids, strSharePath, strResourceName, strResourceType)
    End Sub

    ''' <summary>The effective file report of a share: its files (and sub-folders' files when blnEnumSubFolders).</summary>
    Private Async Function ProcessSubDirectory(ByVal strSharePath As String, ByVal blnEnumSubFolders As Boolean, ByVal lngSubLevel As Long, ByVal strFolderPath As String, ByVal strTableName2 As String, ByVal strTableName1 As String, Optional ByVal strExtraInfo As String = "", Optional ByVal blnHidePerm As Boolean = False, Optional ByVal strDomainName As String = "") As Task
        Await TraversalEffectiveFileAsync(GetServerNameFromUNCPath(strSharePath), strFolderPath, blnHidePerm, strDomainName)
    End Function

    ''' <summary>The name and type of the account of an access rule; strError gets the reason when it cannot be resolved.</summary>
    Private Sub ReadAccountName(ByVal objSid As System.Security.Principal.SecurityIdentifier, ByVal strServerName As String, ByRef strAccountName As String, ByRef strAccountType As String, ByRef strError As String)
        TranslateAccountSid(objSid, strServerName, strAccountName, strAccountType)
        If String.IsNullOrEmpty(strAccountName) OrElse strAccountName = UNKNOWN_ACCOUNT Then strError = "Unable to translate the account " & objSid.Value
    End Sub

    ''' <summary>The name of the account with SID strSid as its domain controller knows it ("" when not found).</summary>
    Private Sub ReadAccountNamefromDC(ByVal strSid As String, ByRef strAccountName As String, ByVal strDomainUser As String, ByVal strDCName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal blnHasRights As Boolean)
        Try
            Using objEntry As DirectoryServices.DirectoryEntry = IIf(blnHasRights, New DirectoryServices.DirectoryEntry("LDAP://" & strDCName & "/<SID=" & strSid & ">"), New DirectoryServices.DirectoryEntry("LDAP://" & strDCName & "/<SID=" & strSid & ">", strUserName, strPassword))
                strAccountName = CStr(objEntry.Properties("sAMAccountName").Value)
            End Using
        Catch ex As Exception
            strAccountName = String.Empty
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ReadAccountNamefromDC")
        End Try
    End Sub

    ''' <summary>The members (also nested) of a domain group, as "DOMAIN\name" joined with ";".</summary>
    Private Sub GetMemebersOfGroup(ByVal strGroupName As String, ByVal strServerName As String, ByVal strDomainName As String, ByVal strDCName As String, ByVal strPassword As String, ByVal strFolderPath As String, ByVal strFolderName As String, ByRef strMembers As String)
        Dim strUserName As String = String.Empty
        Dim strStoredPassword As String = String.Empty
        Dim blnHasRights As Boolean
        Dim lstMembers As New List(Of String)
        Try
            GetStoredCredentials(strDomainName, strUserName, strStoredPassword, blnHasRights)
            Using objContext As DirectoryServices.AccountManagement.PrincipalContext = IIf(blnHasRights, New DirectoryServices.AccountManagement.PrincipalContext(DirectoryServices.AccountManagement.ContextType.Domain, strDCName), New DirectoryServices.AccountManagement.PrincipalContext(DirectoryServices.AccountManagement.ContextType.Domain, strDCName, strUserName, strPassword))
                Using objGroup As DirectoryServices.AccountManagement.GroupPrincipal = DirectoryServices.AccountManagement.GroupPrincipal.FindByIdentity(objContext, strGroupName)
                    If objGroup IsNot Nothing Then
                        For Each objMember As DirectoryServices.AccountManagement.Principal In objGroup.GetMembers(True)
                            lstMembers.Add(strDomainName & "\" & objMember.SamAccountName)
                        Next
                    End If
                End Using
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetMemebersOfGroup")
        End Try
        strMembers = String.Join(";", lstMembers)
    End Sub

    Partial Friend Class ShareCache
        ''' <summary>Starts the shared lookups of a new run empty.</summary>
        Private Sub InitializeLookups()
            SyncLock pathLookup
                nameLookup.Clear()
                pathLookup.Clear()
                groupLookup.Clear()
                memberLookup.Clear()
                accountLookup.Clear()
                processedItems.Clear()
                skippedItems.Clear()
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' The disabled-account vulnerability rows of one folder: each access rule whose account is
    ''' a disabled (or expired) directory user.
    ''' </summary>
    Private Sub GetObjectFolderPermissionsForDisableAccount(ByVal strShareFolder As String, ByVal strServerPath As String, ByVal strFolderPath As String, ByVal strServerName As String, ByVal strDomainController As String, ByVal strDomainName As String)
        Dim strApplyTo As String = String.Empty
        Try
            For Each objRule As System.Security.AccessControl.FileSystemAccessRule In System.IO.Directory.GetAccessControl(strFolderPath).GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                Dim strAccount As String = objRule.IdentityReference.Value
                Dim strAccountType As String = String.Empty
                TranslateAccountSid(CType(objRule.IdentityReference, System.Security.Principal.SecurityIdentifier), strServerName, strAccount, strAccountType)
                If strAccountType <> "User" Then Continue For
                Dim strStatus As String = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(objRule.IdentityReference.Value, "", "", False, strDomainName, strDomainController).GetAccountStatus(False, 0)
                If strStatus.Contains("Disabled") OrElse strStatus.Contains("Expired") Then
                    GetObjectNameToWhichACLApplies(objRule, strApplyTo)
                    StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, strServerName, strShareFolder, strServerPath, strFolderPath, strAccount, InterpretAccessMask(objRule.FileSystemRights), IIf(objRule.IsInherited, YES, NO), strApplyTo, strAccountType & " (" & strStatus & ")", objRule.AccessControlType.ToString(), String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, False, String.Empty)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetObjectFolderPermissionsForDisableAccount")
        End Try
    End Sub

    ''' <summary>The effective file permissions report of the shares (GetShareFilePermissionsAsync).</summary>
    Public Function GetShareFilePermissions(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object()) As Task
        Return GetShareFilePermissionsAsync(varShareFoldersList, varEnumShareFolderslevel, varSubFolderlevelList, strTableName1, strTableName2, blnHideIdenticalPermissons, varShareDomainList)
    End Function

    ''' <summary>
    ''' Runs a per-share collector over each share of the report (tables strTableName1/2 as main
    ''' and permission table), with its sub-folders down to its level when its level flag is set.
    ''' The callers' arrays end in an empty slot, which is not walked.
    ''' </summary>
    Private Sub ForEachReportShare(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal varShareDomainList As Object(), ByVal objCollect As Action(Of String, String, Boolean, String))
        MainTable = strTableName1
        mstrPermissionTable = strTableName2
        For intIndex As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
            If mblnReportProcessingCancelled Then Exit For
            strShareUNCPath = CStr(varShareFoldersList(intIndex))
            Dim blnSubFolders As Boolean = varEnumShareFolderslevel IsNot Nothing AndAlso intIndex < varEnumShareFolderslevel.Length AndAlso CBool(varEnumShareFolderslevel(intIndex))
            If varSubFolderlevelList IsNot Nothing AndAlso intIndex < varSubFolderlevelList.Length Then Subfolderlevel = CInt(Val(varSubFolderlevelList(intIndex)))
            Dim strDomainName As String = IIf(varShareDomainList IsNot Nothing AndAlso intIndex < varShareDomainList.Length, CStr(varShareDomainList(intIndex)), String.Empty)
            objCollect(strShareUNCPath, GetServerNameFromUNCPath(strShareUNCPath), blnSubFolders, strDomainName)
        Next
    End Sub

    ''' <summary>The file permissions report of the shares (212, 223, owner 210): the Dataflow file collector GetSharePermissionsForFiles.</summary>
    Public Function GetSharePermisisonsForFiles(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object(), Optional ByVal varEnumIncludeUptoList As Object() = Nothing, Optional ByVal varEnumIncludeOnlyonList As Object() = Nothing, Optional ByVal varEnumIncludeAfterList As Object() = Nothing, Optional ByVal varEnumIncludeLeafList As Object() = Nothing) As Task
        IsSearchReport = False
        Return GetSharePermissionsForFiles(strTableName1, strTableName2, varShareFoldersList, varEnumIncludeUptoList, varEnumIncludeAfterList, varEnumIncludeLeafList, varEnumIncludeOnlyonList, varSubFolderlevelList, varEnumShareFolderslevel, blnHideIdenticalPermissons, varShareDomainList)
    End Function

    ''' <summary>ProcessDirectoryWithFile over each share on a task of its own, as a search report when blnSearchReport is set.</summary>
    Private Function ProcessSharesWithFileAsync(ByVal blnSearchReport As Boolean, ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object()) As Task
        Return Task.Run(Sub()
                            IsSearchReport = blnSearchReport
                            ForEachReportShare(varShareFoldersList, varEnumShareFolderslevel, varSubFolderlevelList, strTableName1, strTableName2, varShareDomainList, Sub(strShare, strServer, blnSub, strDomain) ProcessDirectoryWithFile(strShare, strServer, blnHideIdenticalPermissons, blnSub, strDomain))
                        End Sub)
    End Function

    ''' <summary>
    ''' The permission or audit search over the shares' files (ProcessDirectoryWithFile as a search
    ''' report); the level lists are taken as GetSharePermisisonsForFiles takes them.
    ''' </summary>
    Public Function SearchShareFileAuditPermissions(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object(), Optional ByVal varEnumIncludeUptoList As Object() = Nothing, Optional ByVal varEnumIncludeOnlyonList As Object() = Nothing, Optional ByVal varEnumIncludeAfterList As Object() = Nothing, Optional ByVal varEnumIncludeLeafList As Object() = Nothing) As Task
        Return ProcessSharesWithFileAsync(True, varShareFoldersList, varEnumShareFolderslevel, varSubFolderlevelList, strTableName1, strTableName2, blnHideIdenticalPermissons, varShareDomainList)
    End Function

    ''' <summary>The audit search over the shares' folders: each folder's audit entries (GetFileListedAuditPermission).</summary>
    Public Function SearchSharedFolderAuditPermissions(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object(), Optional ByVal varEnumIncludeUptoList As Object() = Nothing, Optional ByVal varEnumIncludeOnlyonList As Object() = Nothing, Optional ByVal varEnumIncludeAfterList As Object() = Nothing, Optional ByVal varEnumIncludeLeafList As Object() = Nothing) As Task
        Return ForEachReportFolderAsync(varShareFoldersList, varEnumShareFolderslevel, varSubFolderlevelList, strTableName1, strTableName2, varShareDomainList, Sub(strServer, strFolder, strDomain) GetFileListedAuditPermission(strServer, strFolder, blnHideIdenticalPermissons))
    End Function

    ''' <summary>The nested-group folder permissions report of the shares (GetFolderObjectPermissionsForNestedGroupMembers per folder).</summary>
    Public Function GetSharesPermissionsForFoldersForNestedGroupMembers(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object(), Optional ByVal varEnumIncludeUptoList As Object() = Nothing, Optional ByVal varEnumIncludeOnlyonList As Object() = Nothing, Optional ByVal varEnumIncludeAfterList As Object() = Nothing, Optional ByVal varEnumIncludeLeafList As Object() = Nothing) As Task
        Return ForEachReportFolderAsync(varShareFoldersList, varEnumShareFolderslevel, varSubFolderlevelList, strTableName1, strTableName2, varShareDomainList, Sub(strServer, strFolder, strDomain) GetFolderObjectPermissionsForNestedGroupMembers(strServer, strFolder, blnHideIdenticalPermissons, strDomain))
    End Function

    ''' <summary>ForEachReportShare on a task of its own, calling actFolder(server, folder, domain) for each folder of a share down to its sub-folder level.</summary>
    Private Function ForEachReportFolderAsync(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal varShareDomainList As Object(), ByVal actFolder As Action(Of String, String, String)) As Task
        Return Task.Run(Sub()
                            ForEachReportShare(varShareFoldersList, varEnumShareFolderslevel, varSubFolderlevelList, strTableName1, strTableName2, varShareDomainList,
                                               Sub(strShare, strServer, blnSub, strDomain)
                                                   Dim lstFolders As New List(Of String)
                                                   TraverseSubFolders(strShare, IIf(blnSub, Subfolderlevel, 0), lstFolders)
                                                   For Each strFolder As String In lstFolders
                                                       actFolder(strServer, strFolder, strDomain)
                                                   Next
                                               End Sub)
                        End Sub)
    End Function

    ''' <summary>The effective rows of a folder's accounts from its sorted rule lists (GetUsersEffectivePermissionFromDictionary).</summary>
    Private Sub ProcessUserAndGroupsFromAceListUsingDictionary(ByRef lstUserExplicit As Dictionary(Of String, String), ByRef lstUserPermissions As Dictionary(Of String, String), ByRef lstGroupExplicit As Dictionary(Of String, String), ByRef lstGroupPermissions As Dictionary(Of String, String), ByRef lstWellknownAccountExplicit As Dictionary(Of String, String), ByRef lstWellknownAccountPermissions As Dictionary(Of String, String), ByRef totalNoOfUsers As String, ByRef totalNoOfGroups As String, ByVal strPath As String, ByVal strDefaultDomainName As String, ByVal strInheritedFrom As String, ByVal lstWellknownAccount As Object, ByVal strDomainName As String)
        GetUsersEffectivePermissionFromDictionary(lstUserExplicit, lstUserPermissions, lstGroupExplicit, lstGroupPermissions, lstWellknownAccountExplicit, lstWellknownAccountPermissions, totalNoOfUsers, totalNoOfGroups, strPath, AssignedServerName, strInheritedFrom, IIf(String.IsNullOrEmpty(strDomainName), strDefaultDomainName, strDomainName))
    End Sub

    ''' <summary>One user's effective row (with the groups it got rights through), counted in totalNoOfUsers.</summary>
    Private Sub WriteUserEffectivePermission(ByVal dicUserPermissions As Dictionary(Of String, String), ByVal strUserSid As String, ByVal strDomainName As String, ByVal strServerName As String, ByRef totalNoOfUsers As String, ByRef totalNoOfGroups As String, ByVal strPath As String, ByVal strInheritedText As String, ByVal strInheritedFrom As String)
        EnumerateAllAppliesToUserPermission(dicUserPermissions, strDomainName, TYPE_FOLDER, strUserSid, strDomainName, strServerName, strPath, strInheritedText, Nothing, String.Empty)
        totalNoOfUsers = CStr(Val(totalNoOfUsers) + 1)
    End Sub

    ''' <summary>The effective rows of the groups or well-known accounts on the folder, counted in totalNoOfGroups.</summary>
    Private Sub WriteAccountPermissions(ByVal dicPermissions As Dictionary(Of String, String), ByVal dicAccounts As Dictionary(Of String, String), ByRef totalNoOfUsers As String, ByRef totalNoOfGroups As String, ByVal strPath As String, ByVal strInheritedFrom As String, ByVal strServerName As String, ByVal strDomainName As String)
        For Each strSid As String In dicAccounts.Keys
            EnumerateAllAppliesToUserPermission(dicPermissions, strDomainName, TYPE_FOLDER, strSid, strDomainName, strServerName, strPath, "Explicitly assigned", Nothing, String.Empty)
            totalNoOfGroups = CStr(Val(totalNoOfGroups) + 1)
        Next
    End Sub

    ''' <summary>The names of the groups (and aliases) the item's access rules name, joined with ";".</summary>
    Private Sub GetUsersAndGroups_UsingDictionaryFromAuthRules(ByVal objSecurity As System.Security.AccessControl.FileSystemSecurity, ByVal strServerName As String, ByRef strGroupNames As String)
        Dim lstGroups As New List(Of String)
        For Each objRule As System.Security.AccessControl.FileSystemAccessRule In objSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            Dim strName As String = String.Empty
            Dim strType As String = String.Empty
            TranslateAccountSid(CType(objRule.IdentityReference, System.Security.Principal.SecurityIdentifier), strServerName, strName, strType)
            If (strType = "Group" OrElse strType = "Alias") AndAlso Not lstGroups.Contains(strName) Then lstGroups.Add(strName)
        Next
        strGroupNames = String.Join(";", lstGroups)
    End Sub

    ''' <summary>One user's effective row of a file or folder (asset) with the groups it got rights through.</summary>
    Private Sub GetAcevaluesFom_PlaceHolder_FileFolder(ByVal strServerName As String, ByVal dicUserPermissions As Dictionary(Of String, String), ByVal strUserSid As String, ByVal strDomainName As String, ByVal strAssetID As String, ByVal strAssetType As String, ByVal strAssetName As String, ByVal strInheritedText As String, ByVal strGroupNames As String)
        EnumerateAllAppliesToUserPermission(dicUserPermissions, strDomainName, strAssetType, strUserSid, strDomainName, strServerName, strAssetName, strInheritedText, Nothing, String.Empty)
    End Sub

    ''' <summary>The effective rows of the groups or well-known accounts on a file or folder (asset).</summary>
    Private Sub GetEffectivePermissionForGroupMember(ByVal strServerName As String, ByVal dicPermissions As Dictionary(Of String, String), ByVal dicAccounts As Dictionary(Of String, String), ByVal strAssetID As String, ByVal strAssetType As String, ByVal strAssetName As String)
        For Each strSid As String In dicAccounts.Keys
            EnumerateAllAppliesToUserPermission(dicPermissions, String.Empty, strAssetType, strSid, String.Empty, strServerName, strAssetName, "Explicitly assigned", Nothing, String.Empty)
        Next
    End Sub

    ''' <summary>Report225's effective rows of a file or folder: GetUsersEffectivePermissionFromDictionary_FileFolder on its sorted rule maps.</summary>
    Private Sub GetEffectivePermissionSingleReportType225(ByRef dicUsers As Dictionary(Of String, String), ByRef dicUserPermissions As Dictionary(Of String, String), ByRef dicAliases As Dictionary(Of String, String), ByRef dicAliasPermissions As Dictionary(Of String, String), ByRef dicWellKnownSids As Dictionary(Of String, String), ByRef dicWellKnownPermissions As Dictionary(Of String, String), ByRef strAssetID As String, ByRef strAssetType As String, ByVal strAssetName As String, ByVal strDomainName As String, ByVal dicEffectivePermission As Dictionary(Of String, String), ByVal strGroupNames As String, ByVal strServerName As String)
        GetUsersEffectivePermissionFromDictionary_FileFolder(strServerName, dicUsers, dicUserPermissions, dicAliases, dicAliasPermissions, dicWellKnownSids, dicWellKnownPermissions, strAssetID, strAssetType, strAssetName, strDomainName, strGroupNames)
    End Sub

    ''' <summary>The folder's own access rules as entries of the folder-listed permission report.</summary>
    Private Sub SqlUpdateFolderListedPermissions(ByVal strFolderName As String, ByVal strFolderPathName As String, ByVal strDirectoryPath As String, ByVal strSharePath As String, ByVal strNestedUsers As String)
        Dim strServerName As String = GetServerNameFromUNCPath(strSharePath)
        Dim strApplyTo As String = String.Empty
        For Each objRule As System.Security.AccessControl.FileSystemAccessRule In System.IO.Directory.GetAccessControl(strDirectoryPath).GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            Dim strAccount As String = objRule.IdentityReference.Value
            Dim strAccountType As String = String.Empty
            TranslateAccountSid(CType(objRule.IdentityReference, System.Security.Principal.SecurityIdentifier), strServerName, strAccount, strAccountType)
            GetObjectNameToWhichACLApplies(objRule, strApplyTo)
            InsertAuditEntry(strAccount, strFolderName, strFolderPathName, strDirectoryPath, strServerName, InterpretAccessMask(objRule.FileSystemRights), objRule.AccessControlType.ToString(), strApplyTo, IIf(objRule.IsInherited, YES, NO), TYPE_FOLDER)
        Next
    End Sub

    ''' <summary>The domain part of "DOMAIN\name" ("" for a bare name).</summary>
    Private Sub RetriveAccountDomainNameFromAccountName(ByVal strAccountName As String, ByRef strDomainName As String)
        Dim arrParts As String() = strAccountName.Replace("/", "\").Split("\"c)
        strDomainName = IIf(arrParts.Length > 1, arrParts(0), String.Empty)
    End Sub

    ''' <summary>A folder's access rules as text, one "account: access rights" line each.</summary>
    Private Sub GetFolderACLAndGetFolderPermissions(ByVal objSecurity As System.Security.AccessControl.FileSystemSecurity, ByVal strServerName As String, ByRef strAclText As String)
        Dim sbText As New System.Text.StringBuilder
        For Each objRule As System.Security.AccessControl.FileSystemAccessRule In objSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            Dim strAccount As String = objRule.IdentityReference.Value
            Dim strAccountType As String = String.Empty
            TranslateAccountSid(CType(objRule.IdentityReference, System.Security.Principal.SecurityIdentifier), strServerName, strAccount, strAccountType)
            sbText.Append(strAccount).Append(": ").Append(objRule.AccessControlType.ToString()).Append(" ").Append(InterpretAccessMask(objRule.FileSystemRights)).Append(vbCrLf)
        Next
        strAclText = sbText.ToString()
    End Sub

    ''' <summary>
    ''' The nested-group vulnerability rows of a folder: each user on its rules that also gets
    ''' rights through a group (or Everyone/Authenticated Users) on them, with the effective
    ''' rights that result and the groups they came through.
    ''' </summary>
    Private Sub StoreNestedGroupMemberVulnerabilities(ByVal dictUsers As Dictionary(Of String, String), ByVal dictUserPermissions As Dictionary(Of String, String), ByVal dictGroups As Dictionary(Of String, String), ByVal dictGroupPermissions As Dictionary(Of String, String), ByVal dictBuiltins As Dictionary(Of String, String), ByVal dictUserPermissionsNI As Dictionary(Of String, String), ByVal strShareName As String, ByVal strServer As String, ByVal strFolderPath As String, ByVal strServerName As String, ByVal strPath As String, ByVal dictExpandingGroups As Dictionary(Of String, String), ByVal strDomainName As String)
        For Each strUserSid As String In dictUsers.Keys
            Dim lstVia As New List(Of String)
            For Each strGroupSid As String In dictGroups.Keys.Concat(dictBuiltins.Keys)
                Dim strGroupName As String = strGroupSid
                If strGroupSid = "S-1-1-0" OrElse (strGroupSid = "S-1-5-11" AndAlso Not IsGuestAccount(strUserSid)) OrElse IsUserMemberOfGroup(strUserSid, strGroupSid, Nothing, strGroupName) Then
                    MergeGroupPermissionToUser(strGroupSid, strUserSid, dictGroupPermissions, dictUserPermissions)
                    lstVia.Add(INHERITEDFRO & " " & strGroupName)
                End If
            Next
            If lstVia.Count = 0 Then Continue For
            Dim strEffective As String = GetEffectivePermissionOfAccount(dictUserPermissions, strUserSid)
            Dim strAccount As String = strUserSid
            Dim strAccountType As String = String.Empty
            Try
                TranslateAccountSid(New System.Security.Principal.SecurityIdentifier(strUserSid), strServerName, strAccount, strAccountType)
            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreNestedGroupMemberVulnerabilities")
            End Try
            StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, strServerName, strShareName, strFolderPath, strPath, strAccount, Replace(strEffective, PERM_SEPERATOR, " " & vbCrLf), String.Empty, String.Empty, strAccountType, ALLOW_ONLY, String.Join(vbCrLf, lstVia), String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, False, String.Empty)
        Next
    End Sub

    ''' <summary>StoreFolderSecurityForEffectiveInVulnerabilities's SQL Server write (StoreEffectivePermissionForUserSQL on its own connection).</summary>
    Private Function WriteEffectivePermissionsSQL(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal folderName As String, ByVal folderPath As String, ByVal accountName As String, ByVal permissions As String, ByVal extraValue1 As String, ByVal extraValue2 As String, ByVal accountType As String, ByVal permissionType As String, ByVal members As String, ByVal memberType As String, ByVal subGroupMembers As String, ByVal trimPath As Boolean, ByVal objectType As String) As Boolean
        Return StoreEffectivePermissionForUserSQL(tableName, hostName, shareName, folderName, folderPath, accountName, permissions, extraValue1, extraValue2, accountType, permissionType, members, memberType, subGroupMembers, trimPath)
    End Function

    ''' <summary>The name of the account with SID string strSid, looked up on the server of the item strItemPath.</summary>
    Private Sub GetAccountNameFromSid(ByVal strItemPath As String, ByVal strSid As String, ByRef strAccountName As String)
        GetGroupNameFromSID(strSid, GetServerNameFromUNCPath(strItemPath), strAccountName)
    End Sub

    ''' <summary>The SID of a directory group entry (False when it has none).</summary>
    Private Function GetCustomPrimaryGroup(ByVal objGroup As DirectoryServices.DirectoryEntry, ByRef objSid As Object) As Boolean
        Try
            objSid = New System.Security.Principal.SecurityIdentifier(DirectCast(objGroup.Properties("objectSid").Value, Byte()), 0)
            Return True
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetCustomPrimaryGroup")
            Return False
        End Try
    End Function

    ''' <summary>The relative ID (last part) of a SID string: "S-1-5-21-1-2-3-513" gives 513.</summary>
    Private Function GetRIDFromSID(ByVal strSid As String, ByRef intRid As Integer) As Boolean
        Dim arrParts As String() = strSid.Split("-"c)
        Return Integer.TryParse(arrParts(arrParts.Length - 1), intRid)
    End Function

    ''' <summary>
    ''' The accounts named in strFilter (";"-separated) with the members found under each, for the
    ''' deny-access summary; no filter gives an empty map (every deny rule is reported).
    ''' </summary>
    Private Function GetChildRelations(ByVal strFilter As String) As Dictionary(Of String, List(Of String))
        Dim dictRelations As New Dictionary(Of String, List(Of String))(StringComparer.InvariantCultureIgnoreCase)
        If String.IsNullOrEmpty(strFilter) Then Return dictRelations
        For Each strAccount As String In strFilter.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim strMembers As String = String.Empty
            Dim strDomain As String = String.Empty
            RetriveAccountDomainNameFromAccountName(strAccount, strDomain)
            GetMemebersOfGroup(strAccount, AssignedServerName, strDomain, AssignedDomainController, String.Empty, String.Empty, String.Empty, strMembers)
            If Not dictRelations.ContainsKey(strAccount) Then dictRelations.Add(strAccount, New List(Of String)(strMembers.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)))
        Next
        Return dictRelations
    End Function

    ''' <summary>Whether the account strUserSid belongs to the group strGroupSid; strGroupName gets the group's name.</summary>
    Private Function GetResourceNameFromSid(ByVal strUserSid As String, ByVal strGroupSid As String, ByRef strGroupName As String) As Boolean
        Return IsUserMemberOfGroup(strUserSid, strGroupSid, Nothing, strGroupName)
    End Function

    ''' <summary>The names of the accounts whose rules the folder inherits, joined with ", ".</summary>
    Private Sub GetInheritedNames(ByVal strFolderPath As String, ByRef strInheritedNames As String)
        Dim lstNames As New List(Of String)
        For Each objRule As System.Security.AccessControl.FileSystemAccessRule In System.IO.Directory.GetAccessControl(strFolderPath).GetAccessRules(False, True, GetType(System.Security.Principal.NTAccount))
            If Not lstNames.Contains(objRule.IdentityReference.Value) Then lstNames.Add(objRule.IdentityReference.Value)
        Next
        strInheritedNames = String.Join(", ", lstNames)
    End Sub

    ''' <summary>
    ''' The Everyone vulnerability row of one account of the folder strObjectName: its effective
    ''' rights from dicPermissions (two passes as elsewhere) with where they came from.
    ''' </summary>
    Private Sub getAclEFFPermForVulnerability(ByVal dicPermissions As Dictionary(Of String, String), ByVal strObjectName As String, ByVal strAccountSid As String, ByVal strAccountName As String, ByVal strInheritedFrom As String, ByVal strApplyTo As String, ByVal strSources As String, ByVal dicSelectedAcl As Dictionary(Of String, String), ByVal strMainFolder As String)
        Dim strEffective As String = GetEffectivePermissionOfAccount(dicPermissions, strAccountSid)
        If String.IsNullOrEmpty(strEffective) Then Exit Sub
        StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, System.IO.Path.GetFileName(GetShareFolderNameFromUNCPath(strShareUNCPath)), strMainFolder, strObjectName, strAccountName, Replace(strEffective, PERM_SEPERATOR, " " & vbCrLf), strInheritedFrom, strApplyTo, String.Empty, ALLOW_ONLY, strSources, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, False, String.Empty)
    End Sub

    ''' <summary>The Everyone vulnerability rows of the accounts in dicAccounts (inherited or denied ones).</summary>
    Private Sub GetSpecificUsersNTFSEffectivePermissionForVulnerabilities(ByVal dicPermissions As Dictionary(Of String, String), ByVal dicAccounts As Dictionary(Of String, String), ByVal strAccountName As String, ByVal strInheritedFrom As String, ByVal strApplyTo As String, ByVal dicSelectedAcl As Dictionary(Of String, String), ByVal strMainFolder As String)
        For Each strSid As String In dicAccounts.Keys
            Dim strName As String = String.Empty
            GetGroupNameFromSID(strSid, AssignedServerName, strName)
            getAclEFFPermForVulnerability(dicPermissions, strMainFolder, strSid, strName, strInheritedFrom, strApplyTo, "Explicitly assigned", dicSelectedAcl, strMainFolder)
        Next
    End Sub

    ''' <summary>
    ''' Accounts whose rights a deny/destructive-access report lists as exceptions, by account, for
    ''' the report strReportId; this version keeps no such exception list, so there are none.
    ''' </summary>
    Private Function GetExceptionalPermissions4DenyAccess(ByVal strReportId As String) As Dictionary(Of String, List(Of String))
        Return New Dictionary(Of String, List(Of String))
    End Function

    ''' <summary>The name of the account with SID string strSid as the assigned domain controller resolves it.</summary>
    Private Sub ResolveADAccountName(ByVal strSid As String, ByRef strAccountName As String)
        GetGroupNameFromSID(strSid, AssignedDomainController, strAccountName)
    End Sub

    ''' <summary>The basic permission text of a rule's rights; strSpecialRights gets the right names when they are special.</summary>
    Private Function GetFileFolderAccessRights(ByVal enRights As System.Security.AccessControl.FileSystemRights, ByVal blnIsFolder As Boolean, ByRef strSpecialRights As String) As String
        Dim blnSpecial As Boolean
        Return InterpretAccessMaskBasicRights(enRights, blnSpecial, strSpecialRights)
    End Function

    ''' <summary>Whether strPath is one of the sub-folders the report's folder filter excludes.</summary>
    Private Function ValidateIsItemSkipped(ByVal strPath As String) As Boolean
        If mDtSFSExcludeSubFolderPath Is Nothing Then Return False
        For Each lstPaths As List(Of String) In mDtSFSExcludeSubFolderPath.Values
            If lstPaths.Exists(Function(x) String.Equals(x.TrimEnd("\"c), strPath.TrimEnd("\"c), StringComparison.OrdinalIgnoreCase)) Then Return True
        Next
        Return False
    End Function


    ''' <summary>
    ''' One row of a DAC report table: the values go, as parameters, into the named columns of the
    ''' Access table (in the report's database) or of the SQL Server table (in the SQL database).
    ''' </summary>
    Private Function InsertDACRow(ByVal strTableName As String, ByVal strColumns As String, ByVal ParamArray strValues() As String) As Boolean
        Dim strQuery As String = String.Join(",", Enumerable.Repeat("?", strValues.Length))
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Dim Conn As OleDbConnection = Nothing
                If Not mFunctions.OpenOLEDBConnection(Conn, CurrentPath(DatabaseName)) Then Return False
                Using MDBcmd As New OleDbCommand("INSERT INTO " & strTableName & " (" & strColumns & ") VALUES (" & strQuery & ")", Conn)
                    AddTextParameters(MDBcmd, strValues)
                    MDBcmd.ExecuteNonQuery()
                End Using
                mFunctions.CloseOLEDBConnection(Conn)
            Else
                Dim sqlConn As New SqlClient.SqlConnection()
                If Not mFunctions.OpenSQLConnection(sqlConn, "Master") Then Return False
                strQuery = String.Join(",", Enumerable.Range(0, strValues.Length).Select(Function(i) "@p" & i))
                Using sqlCmd As New SqlClient.SqlCommand("INSERT INTO [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & " (" & strColumns & ") VALUES (" & strQuery & ")", sqlConn)
                    AddTextParameters(sqlCmd, strValues)
                    sqlCmd.ExecuteNonQuery()
                End Using
                mFunctions.CloseSQLConnection(sqlConn, True)
            End If
            Return True
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "InsertDACRow")
            Return False
        End Try
    End Function

    ''' <summary>A central access policy row (domain, policy, its rules) of the CAP table; the flag the callers pass selects nothing here.</summary>
    Private Sub SampleMethodForAll(ByVal strTableName As String, ByVal strPolicyName As String, ByVal strRuleValue As String, ByVal strDomainName As String, ByVal blnPolicy As Boolean)
        InsertDACRow(strTableName, "[Domain Name],[Policy Name],[Rule Value]", strDomainName, strPolicyName, strRuleValue)
    End Sub

    ''' <summary>A central access rule's permission entry (rule, its resource condition, trustee, allow/deny, rights) of the CAR table.</summary>
    Private Sub PermMethodForAll(ByVal strTableName As String, ByVal strResourceCondition As String, ByVal strRuleName As String, ByVal strTrustee As String, ByVal strAccessType As String, ByVal strPermissions As String)
        InsertDACRow(strTableName, "[Rule Name],[Rule Condition],[User Name],[Access Type],[Security]", strRuleName, strResourceCondition, strTrustee, strAccessType, strPermissions)
    End Sub

    ''' <summary>The applied-policy report row of a folder: host, share, folder name and path, applied central access policy, owner.</summary>
    Private Sub Write2StatisticsTableDAC(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strFolderPath As String, ByVal strAppliedPolicy As String, ByVal strOwner As String, ByVal blnTrimPath As Boolean, ByVal strExtraInfo As String)
        Dim strStoredPath As String = String.Empty
        GetLocationPath(strFolderPath, strStoredPath, blnTrimPath)
        InsertDACRow(strTableName, "[Host Name],[ShareName],[Sub-Folders],[Folder Path],[Applied Policy],[Owner]", strHostName, strShareName, strFolderName, strStoredPath, strAppliedPolicy, strOwner)
    End Sub

    ''' <summary>
    ''' An account's DAC permission row on a folder: host, share, folder name and path, applied
    ''' policy, account, rights, what limits the access and the account type (with its status).
    ''' </summary>
    Private Sub Write2TableEffectiveDACPermission(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, ByVal strFolderPath As String, ByVal strAppliedPolicy As String, ByVal strUserName As String, ByVal strLimitedBy As String, ByVal strSecurity As String, ByVal blnTrimPath As Boolean, ByVal strAccountType As String)
        Dim strStoredPath As String = String.Empty
        GetLocationPath(strFolderPath, strStoredPath, blnTrimPath)
        InsertDACRow(strTableName, "[Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[Applied Policy],[User Name],[Security],[Access Limited by],[Account Type]", strHostName, strShareName, strFolderName, strStoredPath, strAppliedPolicy, strUserName, strSecurity, strLimitedBy, strAccountType)
    End Sub

    ''' <summary>
    ''' The effective-permission rows of each folder in lstFolders and of the files in it
    ''' (GetFileObjectEffectivePermissionAsync per item); a folder that can't be listed keeps its
    ''' own row only.
    ''' </summary>
    Private Sub ProcessEffectiveFileFolders(ByVal lstFolders As List(Of String), ByVal strServerName As String, ByVal blnHideSamePermissions As Boolean, ByVal strDomainName As String)
        For Each strFolder As String In lstFolders
            If blnStopExecution Then Exit For
            GetFileObjectEffectivePermissionAsync(strServerName, strFolder, blnHideSamePermissions, strDomainName)
            Try
                For Each strFile As String In System.IO.Directory.GetFiles(strFolder)
                    GetFileObjectEffectivePermissionAsync(strServerName, strFile, blnHideSamePermissions, strDomainName)
                Next
            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessEffectiveFileFolders")
            End Try
        Next
    End Sub

    ''' <summary>The folder and, with blnEnumSubFolders, every folder under it.</summary>
    Private Function ProcessDirectoryForEffectiveFileAsync(ByVal strTargetDirectory As String, ByVal strServerName As String, ByVal blnHideSamePermissions As Boolean, ByVal blnEnumSubFolders As Boolean, ByVal strDomainName As String) As Task
        Return ProcessEffectiveFileFoldersAsync(Sub(lstFolders)
                                                    lstFolders.Add(strTargetDirectory)
                                                    If blnEnumSubFolders Then
                                                        Try
                                                            lstFolders.AddRange(System.IO.Directory.GetDirectories(strTargetDirectory, "*", System.IO.SearchOption.AllDirectories))
                                                        Catch ex As Exception
                                                            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessDirectoryForEffectiveFileAsync")
                                                        End Try
                                                    End If
                                                End Sub, strServerName, blnHideSamePermissions, strDomainName)
    End Function

    ''' <summary>ProcessEffectiveFileFolders, on a task of its own, on the folders fillFolders lists.</summary>
    Private Function ProcessEffectiveFileFoldersAsync(ByVal fillFolders As Action(Of List(Of String)), ByVal strServerName As String, ByVal blnHideSamePermissions As Boolean, ByVal strDomainName As String) As Task
        Return Task.Run(Sub()
                            Dim lstFolders As New List(Of String)
                            fillFolders(lstFolders)
                            ProcessEffectiveFileFolders(lstFolders, strServerName, blnHideSamePermissions, strDomainName)
                        End Sub)
    End Function

    ''' <summary>The folder and its sub-folders down to lngSubFolderLevel levels below lngLevel.</summary>
    Private Function ProcessDirectoryForEffectiveFileAsyncUpto(ByVal lngLevel As Long, ByVal lngSubFolderLevel As Long, ByVal strTargetDirectory As String, ByVal strServerName As String, ByVal blnHideSamePermissions As Boolean, ByVal strDomainName As String) As Task
        Return ProcessEffectiveFileFoldersAsync(Sub(lstFolders) TraverseSubFolders(strTargetDirectory, lngSubFolderLevel - lngLevel, lstFolders), strServerName, blnHideSamePermissions, strDomainName)
    End Function

    ''' <summary>Only the sub-folders at level lngSubFolderLevel.</summary>
    Private Function ProcessDirectoryForEffectiveFileOnlyLevelAsync(ByVal lngLevel As Long, ByVal lngSubFolderLevel As Long, ByVal strTargetDirectory As String, ByVal strServerName As String, ByVal blnHideSamePermissions As Boolean, ByVal strDomainName As String) As Task
        Subfolderlevel = CInt(lngSubFolderLevel)
        Return ProcessEffectiveFileFoldersAsync(Sub(lstFolders) TraverseSubFoldersOnlyOn(strTargetDirectory, CInt(lngLevel), lstFolders), strServerName, blnHideSamePermissions, strDomainName)
    End Function

    ''' <summary>The sub-folders below level lngSubFolderLevel.</summary>
    Private Function ProcessDirectoryForEffectiveFileAfterLevelAsync(ByVal lngLevel As Long, ByVal lngSubFolderLevel As Long, ByVal strTargetDirectory As String, ByVal strServerName As String, ByVal blnHideSamePermissions As Boolean, ByVal strDomainName As String) As Task
        Subfolderlevel = CInt(lngSubFolderLevel)
        Return ProcessEffectiveFileFoldersAsync(Sub(lstFolders) TraverseSubFoldersAfter(strTargetDirectory, CInt(lngLevel), lstFolders), strServerName, blnHideSamePermissions, strDomainName)
    End Function

    ''' <summary>The leaf folders (those without sub-folders) under the folder.</summary>
    Private Function ProcessDirectoryForEffectiveFileLeafLevelAsync(ByVal lngLevel As Long, ByVal lngSubFolderLevel As Long, ByVal strTargetDirectory As String, ByVal strServerName As String, ByVal blnHideSamePermissions As Boolean, ByVal strDomainName As String) As Task
        Return ProcessEffectiveFileFoldersAsync(Sub(lstFolders) TraverseSubFoldersOnLeaf(strTargetDirectory, lstFolders), strServerName, blnHideSamePermissions, strDomainName)
    End Function

    ''' <summary>
    ''' The export comparison's count of compared folders (its parity alternates the rows' colour
    ''' type) and the two working tables it empties after each folder.
    ''' </summary>
    Private intCompareCount As Integer
    Private dtTable_M As New DataTable
    Private dtTable_D As New DataTable
    ''' <summary>The two-folder comparison's result layout (its rows' columns with the serial number).</summary>
    Private AMResultTable As New DataTable
    ''' <summary>The folders of the compare whose folder row is stored already.</summary>
    Private lstComparedFolders As New HashSet(Of String)(StringComparer.InvariantCultureIgnoreCase)

    ''' <summary>Whether the compare has stored strFolderPath's folder row already (a folder reached twice is compared once).</summary>
    Private Function IsAlreadyFoldersUpdated(ByVal strFolderPath As String) As Boolean
        Return Not lstComparedFolders.Add(strFolderPath)
    End Function

    ''' <summary>The compared root (source or target folder of the compare) that the folder being read (mstrRootFolder) lies under.</summary>
    Private ReadOnly Property CurrentRootPath As String
        Get
            If Not String.IsNullOrEmpty(strTargetFolderPath) AndAlso mstrRootFolder.StartsWith(strTargetFolderPath, StringComparison.InvariantCultureIgnoreCase) AndAlso (String.IsNullOrEmpty(strSourceFolderPath) OrElse Not mstrRootFolder.StartsWith(strSourceFolderPath, StringComparison.InvariantCultureIgnoreCase) OrElse strTargetFolderPath.Length > strSourceFolderPath.Length) Then Return strTargetFolderPath
            Return strSourceFolderPath
        End Get
    End Property
End Class
