' Produces the broken-inheritance share report. For each selected share it sets the scan options
' in shared fields and chooses which folders to examine. It passes each folder to
' GetFolderObjectPermissionsForBrokenInheritance, always starting with the share root. Rows are
' stored either in the Access file named by DatabaseName, through an ADO-style recordset, or, for
' any other back end, with a parameterized SQL Server insert. The account lookup reads one
' report's tblAccountsList rows into a dictionary keyed by account name.
' VulnerabilitiesSharesForBrokenInheritance must run first, because it sets DatabaseName and the
' Include flags and level that the later steps read.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports NTFSAuditorDataCom.NTFSAuditorDataComFunctions

Partial Public Class BuiltinReports
    ''' <summary>
    ''' Returns True only after a row has been added and Update has been called. An exception raised
    ''' before that point leaves the result False. For any back end other than Access, the same
    ''' values go to the SQL variant and its result is returned.
    ''' </summary>
    Private Function StoreBasicFolderSecurityForSecurityVulnerabilities(strTableName As String, strHostName As String, strShareName As String, strFolderName As String, strFullFolderPath As String, strUserName As String, strSecurity As String, strInherited As String, strApplyTo As String, strAccountType As String, strAccessType As String, strExtraInfo1 As String, strExtraInfo2 As String, strMembers As String, strMemberType As String, strSubGroupMembers As String, strObjectType As String, blnTrimPath As Boolean, Optional strOptional As [String] = "") As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnStored As Boolean = False
        Dim blnReturn As Boolean
        Dim strQuery As String = System.String.Empty
        Dim strFolderPath As String = System.String.Empty
        Try
            ' Only the Access back end is handled inline. Every other back-end value falls through
            ' to the SQL Server variant in the Else branch.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' strFolderPath is filled from the full path here. The full path itself is still
                ' saved unchanged in the FullFolderPath column.
                GetLocationPath(strFullFolderPath, strFolderPath, blnTrimPath)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If blnTrimPath = True Then
                        ' Applies only when trimming is requested. A 300-character path is
                        ' shortened by CreateTrimmedPath, while a path of exactly 240 characters
                        ' is kept as it is. The SQL variant makes no such cut.
                        If strFolderPath.Length > 240 Then strFolderPath = CreateTrimmedPath(strFolderPath)
                    End If
                End If
                ' DatabaseName is set by VulnerabilitiesSharesForBrokenInheritance, so CurrentPath
                ' resolves that file. If the connection cannot be opened, nothing is stored and
                ' the function returns False.
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenConnection(objConnection, CurrentPath(DatabaseName)) Then
                    ' The 1=2 filter matches no rows, so the recordset carries only the table's
                    ' columns and serves as an empty buffer for AddNew.
                    strQuery = "SELECT * FROM " & strTableName & " Where 1=2"
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordSet(objRecordset, strQuery, objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient) Then
                        ' Field names must match the table columns exactly, including the embedded
                        ' spaces and hyphen in names such as Host Name and Sub-Group Members.
                        objRecordset.AddNew()
                        objRecordset("Host Name") = strHostName
                        objRecordset("SecShareName") = strShareName
                        objRecordset("SecFolderName") = strFolderName
                        objRecordset("SecFolderPath") = strFolderPath
                        objRecordset("User Name") = strUserName
                        objRecordset("Security") = strSecurity
                        objRecordset("Inherited") = strInherited
                        objRecordset("Apply To") = strApplyTo
                        objRecordset("Access Type") = strAccessType
                        objRecordset("Account Type") = strAccountType
                        objRecordset("Members") = strMembers
                        objRecordset("Member Type") = strMemberType
                        objRecordset("Sub-Group Members") = strSubGroupMembers
                        objRecordset("Object Type") = strObjectType
                        ' FullFolderPath keeps the untrimmed input, while SecFolderPath holds the
                        ' derived path, which may have been shortened.
                        objRecordset("FullFolderPath") = strFullFolderPath
                        If Err.Number <> 0 Then
                            blnStored = False
                            objRecordset.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurityForSecurityVulnerabilities-Storedata")
                        End If
                        ' Update commits the buffered row. blnStored becomes True only if Update
                        ' returns without throwing.
                        objRecordset.Update()
                        blnStored = True
                    End If
                    ' The recordset is closed before the connection, and only inside the block
                    ' where the connection opened.
                    NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(objRecordset, True)
                End If
                NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(objConnection)
            Else
                ' Any non-Access back end, for example SQL Server, takes this path, and its
                ' Boolean result becomes this function's result.
                blnStored = StoreBasicFolderSecurityForSecurityVulnerabilitiesSQL(strTableName, strHostName, strShareName, strFolderName, strFullFolderPath, strUserName, strSecurity, strInherited, strApplyTo, strAccountType, strAccessType, strExtraInfo1, strExtraInfo2, strMembers, _
                strMemberType, _
                strSubGroupMembers, _
                strObjectType, blnTrimPath)
            End If
        Catch ex As Exception
            ' Cleanup closes only the objects that were created. blnStored keeps the value it had
            ' when the exception was raised, so a throw before Update gives False.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurityForSecurityVulnerabilities")
            If objRecordset IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(objRecordset, True)
            If objConnection IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(objConnection)
        Finally
            objConnection = Nothing
            objRecordset = Nothing
            strFolderPath = Nothing
        End Try
        blnReturn = blnStored
        Return blnReturn
    End Function
    ''' <summary>
    ''' Writes the same fifteen columns as the Access path, using one parameterized INSERT into the
    ''' table qualified by the configured SQL database name. Each call opens its own connection and
    ''' inserts a single row.
    ''' </summary>
    Private Function StoreBasicFolderSecurityForSecurityVulnerabilitiesSQL(strTableName As String, strHostName As String, strShareName As String, strFolderName As String, strFullFolderPath As String, strUserName As String, strSecurity As String, strInherited As String, strApplyTo As String, strAccountType As String, strAccessType As String, strExtraInfo1 As String, strExtraInfo2 As String, strMembers As String, strMemberType As String, strSubGroupMembers As String, strObjectType As String, blnTrimPath As Boolean) As Boolean
        Dim objConnection As SqlConnection = New SqlConnection()
        Dim objCommand As SqlCommand
        Dim blnStored As Boolean = False
        Dim blnReturn As Boolean
        Dim strInsertQuery As String = System.String.Empty
        Dim strSelectQuery As String = System.String.Empty
        Dim strFolderPath As String = System.String.Empty
        Try
            ' Unlike the Access path, no 240-character trim follows GetLocationPath, so
            ' SecFolderPath stores the derived path at full length.
            GetLocationPath(strFullFolderPath, strFolderPath, blnTrimPath)
            strSelectQuery = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & " Where 1=2"
            If mFunctions.OpenSQLConnection(objConnection, ADConnectionManager.GetSQLDBName()) Then
                ' The database and table names are concatenated into the statement text, while
                ' every column value goes through a named parameter.
                strInsertQuery = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security] ,[Inherited],[Apply To],[Access Type],[Account Type],[Members],[Member Type],[Sub-Group Members],[Object Type],[FullFolderPath]) values (@HostName,@SecShareName,@SecFolderName,@SecFolderPath,@UserName,@Security,@Inherited,@ApplyTo,@AccessType,@AccountType,@Members,@MemberType,@SubGroupMembers,@ObjectType,@FullFolderPath)"
                objCommand = New SqlCommand(strInsertQuery, objConnection)
                ' If(x, String.Empty) turns a Nothing argument into an empty string. ADO.NET does
                ' not send a parameter whose value is Nothing, so without this the insert would
                ' fail for a missing parameter.
                objCommand.Parameters.AddWithValue("@HostName", If(strHostName, String.Empty))
                objCommand.Parameters.AddWithValue("@SecShareName", If(strShareName, String.Empty))
                objCommand.Parameters.AddWithValue("@SecFolderName", If(strFolderName, String.Empty))
                objCommand.Parameters.AddWithValue("@SecFolderPath", If(strFolderPath, String.Empty))
                objCommand.Parameters.AddWithValue("@UserName", If(strUserName, String.Empty))
                objCommand.Parameters.AddWithValue("@Security", If(strSecurity, String.Empty))
                objCommand.Parameters.AddWithValue("@Inherited", If(strInherited, String.Empty))
                objCommand.Parameters.AddWithValue("@ApplyTo", If(strApplyTo, String.Empty))
                objCommand.Parameters.AddWithValue("@AccessType", If(strAccessType, String.Empty))
                objCommand.Parameters.AddWithValue("@AccountType", If(strAccountType, String.Empty))
                objCommand.Parameters.AddWithValue("@Members", If(strMembers, String.Empty))
                objCommand.Parameters.AddWithValue("@MemberType", If(strMemberType, String.Empty))
                objCommand.Parameters.AddWithValue("@SubGroupMembers", If(strSubGroupMembers, String.Empty))
                objCommand.Parameters.AddWithValue("@ObjectType", If(strObjectType, String.Empty))
                objCommand.Parameters.AddWithValue("@FullFolderPath", If(strFullFolderPath, String.Empty))
                objCommand.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    blnStored = False
                    objCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurityForSecurityVulnerabilitiesSQL")
                End If
                blnStored = True
            End If
            ' Closes the connection on the normal path. The Finally block disposes it on every
            ' path, including when an exception skipped this line.
            mFunctions.CloseSQLConnection(objConnection, True)
        Catch ex As Exception
            ' Logs any exception, such as a missing table or a failed connection step. If the
            ' exception comes before blnStored is set, the result stays False.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurityForSecurityVulnerabilitiesSQL")
        Finally
            If objConnection IsNot Nothing Then objConnection.Dispose()
            objConnection = Nothing
            objCommand = Nothing
            strFolderPath = Nothing
        End Try
        blnReturn = blnStored
        Return blnReturn
    End Function
    ''' <summary>
    ''' Maps each account name to a list holding the server name from the first row found for that
    ''' account in the given report. Later rows for an account already present are skipped, so every
    ''' list has exactly one entry. On an error, the entries read so far are returned. An unmatched
    ''' report, or a back end that is neither Access nor SQL Server, gives an empty dictionary.
    ''' </summary>
    Private Function GetAccountsForSecurityVulnerabilities(strReportID As String) As Dictionary(Of String, List(Of String))
        Dim dictAccounts As New Dictionary(Of String, List(Of String))
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strDatabase As String = System.String.Empty
        Dim strQuery As String
        Dim lstServers As List(Of String)
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The Access path opens a fixed file name rather than DatabaseName. After
                ' VulnerabilitiesSharesForBrokenInheritance has run, both refer to NTFSSASV.ark.
                strDatabase = CurrentPath("NTFSSASV.ark")
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenConnection(objConnection, strDatabase) Then
                    strQuery = "SELECT * FROM  [tblAccountsList] Where [ReportID]=" & mFunctions.Quotes(strReportID)
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordSet(objRecordset, strQuery, objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient) Then
                        While Not objRecordset.Eof
                            If Not dictAccounts.ContainsKey(objRecordset("Account Name").value) Then
                                lstServers = New List(Of String)
                                lstServers.Add(objRecordset("ServerName").value)
                                dictAccounts.Add(objRecordset("Account Name").value, lstServers)
                                lstServers = Nothing
                            End If
                            objRecordset.movenext()
                        End While
                    End If
                    NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(objRecordset, True)
                End If
                NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(objConnection)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strDatabase = ADConnectionManager.GetSQLDBName()
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenDBConnectionEx(objConnection, strDatabase) Then
                    ' The SQL Server table name is built from the configured table prefix,
                    ' BRTaskName and TimeStampName followed by tblAccountsList. Apart from that,
                    ' the row loop matches the Access one.
                    strQuery = "SELECT * FROM  [" & ADConnectionManager.GetSQLTablesName() + BRTaskName + TimeStampName + "tblAccountsList] Where [ReportID]=" & mFunctions.Quotes(strReportID)
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objConnection, objRecordset, strQuery) Then
                        While Not objRecordset.Eof
                            If Not dictAccounts.ContainsKey(objRecordset("Account Name").value) Then
                                lstServers = New List(Of String)
                                lstServers.Add(objRecordset("ServerName").value)
                                dictAccounts.Add(objRecordset("Account Name").value, lstServers)
                                lstServers = Nothing
                            End If
                            objRecordset.movenext()
                        End While
                    End If
                    NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordsetEx(objRecordset)
                End If
                NTFSSecurityManagementSuiteCommon.mGlob.CloseDBConnectionEx(objConnection)
            End If
        Catch ex As Exception
            ' Cleanup uses the close routines that match the active back end, and only for objects
            ' that were actually created.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetAccountsForSecurityVulnerabilities")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If objRecordset IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(objRecordset, True)
                If objConnection IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(objConnection)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If objRecordset IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordsetEx(objRecordset)
                If objConnection IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseDBConnectionEx(objConnection)
            End If
        End Try
        Return dictAccounts
    End Function
    ''' <summary>
    ''' Runs the report across the selected shares. The arrays are parallel, so index j in each one
    ''' holds a setting for the same share, and every array needs an entry at each index the loop
    ''' visits.
    ''' </summary>
    Public Sub VulnerabilitiesSharesForBrokenInheritance(varShareFoldersList() As Object, varEnumShareFolderslevel() As Object, varSubFolderlevelList() As Object, strTableName1 As String, strTableName2 As String, blnHideIdenticalPermissons As Boolean, varShareDomainList() As Object, varEnumIncludeUptoList() As Object, varEnumIncludeOnlyonList() As Object, varEnumIncludeAfterList() As Object, varEnumIncludeLeafList() As Object)
        Dim strServerName As String = String.Empty
        Dim j As Integer
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            ' The two table names are kept in module fields rather than passed down the call
            ' chain.
            mstrVulnerabilityMainTable = strTableName1
            mstrPermissionTable = strTableName2

            ' Sets the Access file name that StoreBasicFolderSecurityForSecurityVulnerabilities
            ' opens through CurrentPath(DatabaseName).
            DatabaseName = "NTFSSASV.ark"
            ' The loop ends at GetUpperBound(0) - 1, so the last slot is not visited. For an array
            ' with bounds 0 to 3, only shares 0, 1 and 2 are scanned.
            For j = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' mblnStopRequested is set by the scan when CancelTextBox holds text. Once it is set, no remaining
                ' share is processed.
                If mblnStopRequested = True Then
                    Exit For
                End If
                strServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(j)))
                ' The folder step reads the share root being scanned from strShareUNCPath.
                strShareUNCPath = CStr(varShareFoldersList(j))
                ' These shared flags and Subfolderlevel are overwritten for each share, and the
                ' folder walk reads them to decide how sub-folders are listed.
                IncludeUpto = CBool(varEnumIncludeUptoList(j))
                IncludeAfter = CBool(varEnumIncludeAfterList(j))
                IncludeLeaf = CBool(varEnumIncludeLeafList(j))
                IncludeOnlyon = CBool(varEnumIncludeOnlyonList(j))
                Subfolderlevel = CInt(varSubFolderlevelList(j))
                ' The level is passed again as a Long. A level of 0 together with the
                ' include-sub-folders flag selects a full recursive walk.
                GetVulnerabiltiesSubFolderForBrokenInheritance(strServerName, CStr(varShareFoldersList(j)), CBool(varEnumShareFolderslevel(j)), CLng(varSubFolderlevelList(j)), blnHideIdenticalPermissons, CStr(varShareDomainList(j)))
            Next
        Catch ex As Exception
            ' An exception here ends the loop, so no later share is scanned. An example is a value
            ' that CBool cannot convert. Errors inside the folder walk are caught there and never
            ' reach this handler.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "VulnerabilitiesSharesForBrokenInheritance")
        End Try
    End Sub
    ''' <summary>
    ''' Collects access entries for one share: the root first, then the folders chosen by the
    ''' sub-folder options. It stops early when CancelTextBox holds text.
    ''' </summary>
    Private Sub GetVulnerabiltiesSubFolderForBrokenInheritance(strServerName As String, strShareFolderPath As String, blnIncludeSubFolders As Boolean, lngSubFolderLevel As Long, blnHideIdenticalPermissions As Boolean, strDomainName As String)
        Dim blnDomainFound As Boolean = False
        Dim blnDomainFlag As Boolean
        Dim blnSameDomain As Boolean = False
        Dim udtDomainInfo As mVariables.ConMGRConnectionStatusEnum
        Dim objDomainSearcher As Object = Nothing
        Dim objDomainResult As Object = Nothing
        Dim lstFolders As List(Of String) = New List(Of String)()
        Dim objDomainEntry As Object
        Dim objDomainExtra As Object = Nothing
        Dim strFileFolder As String
        Dim strFileLevelFolder As String
        Dim strFolder As String
        Dim strLevelFolder As String
        Try
            mstrRootFolder = strShareFolderPath
            ' The domain-controller lookup is skipped when this share's domain matches the
            ' previous one, ignoring case. For example, CORP followed by corp reuses the
            ' AssignedDomainController found for the previous share.
            If Not String.IsNullOrEmpty(AssignedDomainName) AndAlso System.String.Equals(strDomainName, AssignedDomainName, System.StringComparison.InvariantCultureIgnoreCase) Then
                blnSameDomain = True
            End If
            ' The domain is recorded before any lookup so that the next share can compare against
            ' it. The domain credentials are reset to empty for every share.
            AssignedDomainName = strDomainName
            mstrDomainUserName = System.String.Empty
            mstrDomainPassword = System.String.Empty
            ' With an empty domain name no lookup runs, and AssignedDomainController keeps
            ' whatever value it already had.
            If Not String.IsNullOrEmpty(strDomainName) AndAlso Not blnSameDomain Then
                AssignedDomainController = GetDomainController(strDomainName, objDomainEntry, udtDomainInfo, blnDomainFlag, objDomainSearcher, blnDomainFound, objDomainResult, objDomainExtra)
                ' A failed lookup is only logged, and the share is still scanned.
                If AssignedDomainController = System.String.Empty Then WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetVulnerabiltiesSubFolderForBrokenInheritance")
            End If
            ' The share root is always processed first. The loops below skip any entry equal to
            ' mstrRootFolder, ordinal and case-sensitive, so the root is not stored twice.
            ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)
            GetFolderObjectPermissionsForBrokenInheritance(strServerName, mstrRootFolder, blnHideIdenticalPermissions, strDomainName)
            ' IncludeFile changes only which traversal builds the list for a full scan. The
            ' level-based helpers are identical in both branches.
            If IncludeFile = True Then
                ' Routing works as follows. With sub-folders requested, level 0 and leaf mode off,
                ' the full walk is used. A level such as 3, or leaf mode, uses the level helpers.
                ' Sub-folders off at level 0 without leaf mode reports only the root.
                If blnIncludeSubFolders And lngSubFolderLevel = 0 And IncludeLeaf = False Then
                    TraverseDirectoryWithFileForVulnerabilities(blnIncludeSubFolders, mstrRootFolder, lstFolders)
                    For Each strFileFolder In lstFolders
                        ' This is checked before every folder. Any non-blank text in CancelTextBox ends
                        ' this share and, through mblnStopRequested, the whole run.
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strFileFolder, "", False, False)
                        If Not String.Equals(strFileFolder, mstrRootFolder) Then GetFolderObjectPermissionsForBrokenInheritance(strServerName, strFileFolder, blnHideIdenticalPermissions, strDomainName)
                    Next
                ElseIf lngSubFolderLevel <> 0 Or IncludeLeaf = True Then
                    ' The first set flag wins, in the order Upto, Onlyon, After, Leaf. If the
                    ' level is non-zero but none of them is set, lstFolders stays empty and only
                    ' the root is reported.
                    If IncludeUpto = True Then
                        ProcessSVFoldersUptoNLevels(strShareFolderPath, 0, lstFolders)
                    ElseIf IncludeOnlyon = True Then
                        ProcessSVFoldersOnlyNLevels(strShareFolderPath, 0, lstFolders)
                    ElseIf IncludeAfter = True Then
                        ProcessSVFolderAfterNLevles(strShareFolderPath, 0, lstFolders)
                    ElseIf IncludeLeaf = True Then
                        ProcessSVFolderLeafNLevels(strShareFolderPath, lstFolders)
                    End If
                    For Each strFileLevelFolder In lstFolders
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strFileLevelFolder, "", False, False)
                        If Not String.Equals(strFileLevelFolder, mstrRootFolder) Then GetFolderObjectPermissionsForBrokenInheritance(strServerName, strFileLevelFolder, blnHideIdenticalPermissions, strDomainName)
                    Next
                End If
            Else
                ' Uses the same routing as the IncludeFile branch, except that
                ' TraverseDirectoryForVulnerabilities builds the list for the full walk.
                If blnIncludeSubFolders And lngSubFolderLevel = 0 And IncludeLeaf = False Then
                    TraverseDirectoryForVulnerabilities(blnIncludeSubFolders, mstrRootFolder, lstFolders)
                    For Each strFolder In lstFolders
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strFolder, "", False, False)
                        If Not String.Equals(strFolder, mstrRootFolder) Then GetFolderObjectPermissionsForBrokenInheritance(strServerName, strFolder, blnHideIdenticalPermissions, strDomainName)
                    Next
                ElseIf lngSubFolderLevel <> 0 Or IncludeLeaf = True Then
                    ' The same flag priority applies here: Upto, then Onlyon, then After, then
                    ' Leaf. A non-zero level with no flag set leaves the list empty.
                    If IncludeUpto = True Then
                        ProcessSVFoldersUptoNLevels(strShareFolderPath, 0, lstFolders)
                    ElseIf IncludeOnlyon = True Then
                        ProcessSVFoldersOnlyNLevels(strShareFolderPath, 0, lstFolders)
                    ElseIf IncludeAfter = True Then
                        ProcessSVFolderAfterNLevles(strShareFolderPath, 0, lstFolders)
                    ElseIf IncludeLeaf = True Then
                        ProcessSVFolderLeafNLevels(strShareFolderPath, lstFolders)
                    End If
                    For Each strLevelFolder In lstFolders
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strLevelFolder, "", False, False)
                        If Not String.Equals(strLevelFolder, mstrRootFolder) Then GetFolderObjectPermissionsForBrokenInheritance(strServerName, strLevelFolder, blnHideIdenticalPermissions, strDomainName)
                    Next
                End If
            End If
        Catch ex As Exception
            ' An access-denied error gets a fixed message, and every other error keeps its description.
            ' Either way this share is abandoned and the caller moves on to the next one.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetVulnerabiltiesSubFolderForBrokenInheritance")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetVulnerabiltiesSubFolderForBrokenInheritance")
            End If
        Finally
        End Try
    End Sub
End Class
