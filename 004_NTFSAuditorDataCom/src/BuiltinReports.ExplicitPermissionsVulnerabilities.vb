Imports NTFSSecurityManagementSuiteCommon
Imports NTFSAuditorBaseClasses
Imports System.IO
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class BuiltinReports

#Region "                        MODULE MEMBERS (Variables and other Declarations) "
    Dim strCurrentTrusteName As String
    Dim strCurrentTrusteDomainName As String
    Dim blnStopExecution As Boolean
    Dim strShareUNCPath As String
    Dim mstrTableName1 As String
    Dim mstrTableName2 As String
    Dim txtStopStatus As TextBox
    Dim mstrReportTableName As String
    Dim mDtSFSExcludeSubFolderPath As Dictionary(Of String, List(Of String))
#End Region

    Private Function StoreBasicFolderSecurity(ByVal strTable As String, ByVal strHostName As String, ByVal strShare As String, ByVal strFolder As String, ByVal strFolderPath As String, ByVal strUser As String, ByVal strSecurity As String, ByVal strInherit As String, ByVal strApplyto As String, ByVal strColumn1 As String, ByVal strColumn2 As String, ByVal ShortFolderPath As String, ByVal strColumn3 As String, ByVal blnTruncateError As Boolean) As Boolean

        Dim mblnSuccess As Boolean = False
        Dim mdtBasicFolderSec As Object = Nothing

        Dim mcnBasicFolderSec As Object = Nothing
        Dim mstrSQLStatement As String = String.Empty
        Dim ValidFolderPath As String = String.Empty
        Try
            'While saving a record in the table, Access based savings shows 
            'the validated path and that path is not accepted 
            'as the primary key length is just 256 characters. So we need to trim the path
            'before using the Add method
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GetLocationPath(strFolderPath, ValidFolderPath, blnTruncateError)
                'check whether valid path length is greater than 240 and the datasource is Access based
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If blnTruncateError = True Then
                        If ValidFolderPath.Length > 240 Then
                            ValidFolderPath = CreateTrimmedPath(ValidFolderPath)
                        End If
                    End If
                End If
                If mGlob.OpenConnection(mcnBasicFolderSec, Me.CurrentPath(DatabaseName)) Then
                    mstrSQLStatement = "SELECT * FROM " & strTable & " Where 1=2"

                    If mGlob.OpenRecordSet(mdtBasicFolderSec, mstrSQLStatement, mcnBasicFolderSec, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient) Then
                        'Add a new record in the recordset
                        mdtBasicFolderSec.AddNew()

                        'Update in the recordset
                        mdtBasicFolderSec("Host Name") = strHostName
                        mdtBasicFolderSec("SecShareName") = strShare
                        mdtBasicFolderSec("SecFolderName") = strFolder
                        mdtBasicFolderSec("SecFolderPath") = ValidFolderPath
                        mdtBasicFolderSec("User Name") = strUser
                        mdtBasicFolderSec("Security") = strColumn2 & " - " & strSecurity
                        mdtBasicFolderSec("Inherited") = strInherit
                        mdtBasicFolderSec("Apply To") = strApplyto
                        mdtBasicFolderSec("Access Type") = strColumn2
                        mdtBasicFolderSec("Account Type") = strColumn1
                        mdtBasicFolderSec("FullFolderPath") = strFolderPath

                        If Err.Number <> 0 Then
                            mblnSuccess = False
                            mdtBasicFolderSec.CancelUpdate()
                            Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity-Storedata")

                        End If
                        mdtBasicFolderSec.Update()
                        mblnSuccess = True
                    End If

                    mGlob.CloseRecordset(mdtBasicFolderSec, True)
                End If
                mGlob.CloseConnection(mcnBasicFolderSec)
            Else
                mblnSuccess = StoreBasicFolderSecurityDetailsSQL(strTable, strHostName, strShare, strFolder, strFolderPath, strUser, strSecurity, strInherit, strApplyto, strColumn1, strColumn2, ShortFolderPath, strColumn3, blnTruncateError)
            End If


        Catch ex As Exception
            If mdtBasicFolderSec IsNot Nothing Then mGlob.CloseRecordset(mdtBasicFolderSec, True)
            If mcnBasicFolderSec IsNot Nothing Then mGlob.CloseConnection(mcnBasicFolderSec)
            Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity")
        Finally
            mcnBasicFolderSec = Nothing
            mdtBasicFolderSec = Nothing
            ValidFolderPath = Nothing
        End Try


        Return mblnSuccess
    End Function

    Private Function StoreBasicFolderSecurityDetailsSQL(ByVal strTable As String, ByVal strHostName As String, ByVal strShare As String, ByVal strFolder As String, ByVal strFolderPath As String, ByVal strUser As String, ByVal strSecurity As String, ByVal strInherit As String, ByVal strApplyto As String, ByVal strColumn1 As String, ByVal strColumn2 As String, ByVal ShortFolderPath As String, ByVal strColumn3 As String, ByVal blnTruncateError As Boolean) As Boolean

        Dim mblnSuccess As Boolean = False
        Dim mcnBasicFolderSec As New SqlClient.SqlConnection
        Dim mstrSQLStatement As String = String.Empty
        Dim ValidFolderPath As String = String.Empty
        Dim mstrInsertStatement As String = String.Empty
        Dim mcmdtBasicFolderSec As SqlClient.SqlCommand
        Try
            GetLocationPath(strFolderPath, ValidFolderPath, blnTruncateError)
            mstrSQLStatement = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTable & " Where 1=2"
            If OpenSQLConnection(mcnBasicFolderSec, ADConnectionManager.GetSQLDBName()) Then
                'SQL based report
                'Insert into [database name].dbo.[table name] values( )
                mstrInsertStatement = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTable & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security] ,[Inherited],[Apply To]) values (@HostName,@ShareName,@FolderName,@FolderPath,@UserName,@Security,@Inherited,@ApplyTo )"


                'Use the SQLCommand and execute the Non query for saving the data
                mcmdtBasicFolderSec = New SqlCommand(mstrInsertStatement, mcnBasicFolderSec)
                AddTextParameter(mcmdtBasicFolderSec, "@HostName", strHostName)
                AddTextParameter(mcmdtBasicFolderSec, "@ShareName", strShare)
                AddTextParameter(mcmdtBasicFolderSec, "@FolderName", strFolder)
                AddTextParameter(mcmdtBasicFolderSec, "@FolderPath", ValidFolderPath)
                AddTextParameter(mcmdtBasicFolderSec, "@UserName", strUser)
                AddTextParameter(mcmdtBasicFolderSec, "@Security", strSecurity)
                AddTextParameter(mcmdtBasicFolderSec, "@Inherited", strInherit)
                AddTextParameter(mcmdtBasicFolderSec, "@ApplyTo", strApplyto)
                mcmdtBasicFolderSec.ExecuteNonQuery()

                If Err.Number <> 0 Then
                    mblnSuccess = False
                    mcmdtBasicFolderSec.Cancel()

                    Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecurityDetailsSQL")
                End If
                mblnSuccess = True
            End If
            CloseSQLConnection(mcnBasicFolderSec, True)

        Catch ex As Exception
            Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecurityDetailsSQL")
        Finally
            If mcmdtBasicFolderSec IsNot Nothing Then mcmdtBasicFolderSec.Dispose()
            If mcnBasicFolderSec IsNot Nothing Then mcnBasicFolderSec.Dispose()
            mcnBasicFolderSec = Nothing
            mcmdtBasicFolderSec = Nothing
            ValidFolderPath = Nothing
        End Try


        Return mblnSuccess
    End Function

#Region "Function GetPathNameFromUNCPath()"

    ''' <summary>
    ''' Function to return sharename from UNC path name
    ''' </summary>
    ''' <param name="ShareFolderUNCPath"></param>
    ''' <returns>Sharename</returns>
    ''' <remarks></remarks>
    Public Function GetPathNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim strShareName As String = String.Empty
        Try
            If ShareFolderUNCPath.StartsWith("\\") Then

                strShareName = ShareFolderUNCPath.Remove(0, 2)
                Dim ArrSharefolder() As String = Split(strShareName, "\")
                strShareName = ArrSharefolder(ArrSharefolder.Length - 1)

            End If
        Catch ex As Exception
            Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetServerNameFromUNCPath")
        End Try

        Return strShareName
    End Function

#End Region

#Region "Method GetEmailForADGroup"
    ''' <summary>
    ''' Gets the e-mail of the manager of the given AD group and saves it in the SOX permissions table
    ''' </summary>
    ''' <param name="strGroupName"></param>
    ''' <param name="strEmail"></param>
    ''' <remarks></remarks>

    Private Sub GetEmailForADGroup(ByVal strGroupName As String, ByVal strServerName As String, ByVal strDomain As String, ByVal strUser As String, ByVal strPass As String, ByVal strFolderPath As String, ByVal strFolderName As String, ByRef strEmail As String)
        Dim strDomainPath As String = ""
        Dim strColumn As String = "ManagedBy"
        Dim strMailAttribute As String = "mail"
        Dim strGivenNameAttribute As String = "givenName"
        Dim key As String = Nothing
        Dim blnEmailinfor As Boolean
        Dim dsSrchResult As DirectorySearcher = Nothing
        Dim objEntry As DirectoryEntry = Nothing
        Dim objGroupEntry As DirectoryEntry = Nothing
        Dim objManagerEntry As DirectoryEntry = Nothing
        Try
            key = strGroupName.Substring(strGroupName.LastIndexOf("\") + 1)
            Dim strgivenname As String
            Dim index As Integer = strGroupName.IndexOf("\")
            Dim arrDns As New List(Of String)
            Dim strManagerUserDn As String
            Dim dsSub As SearchResult
            Dim objInfoStruct As Object = Nothing
            arrDns = EnumerateDCsFromDomain(strDomain, strUser, strPass, objInfoStruct)
            strDomainPath = "LDAP://" & arrDns(0)

            objEntry = New DirectoryEntry(strDomainPath)
            objEntry.Username = strUser
            objEntry.Password = strPass

            dsSrchResult = New DirectorySearcher(objEntry)


            dsSrchResult.Filter = String.Format("(&(objectClass=group)(cn={0}))", EscapeLdapFilterValue(key))

            dsSrchResult.SearchRoot.AuthenticationType = AuthenticationTypes.Secure
            dsSrchResult.PropertiesToLoad.Clear()
            dsSrchResult.PropertiesToLoad.Add(strColumn)
            dsSrchResult.PropertiesToLoad.Add(strMailAttribute)
            dsSrchResult.PropertiesToLoad.Add(strGivenNameAttribute)
            dsSub = dsSrchResult.FindOne()

            strManagerUserDn = String.Empty
            strgivenname = String.Empty

            If Not dsSub Is Nothing Then

                If dsSub.Properties.Contains(strColumn) Then

                    CheckADGroupdisablerecursive(strFolderPath, blnEmailinfor)


                    If Not blnEmailinfor Then

                        objGroupEntry = New DirectoryEntry(dsSub.Path, strUser, strPass)
                        Dim objGroupCollection As System.DirectoryServices.PropertyCollection = objGroupEntry.Properties
                        strManagerUserDn = System.Convert.ToString(objGroupCollection.Item(strColumn).Value)

                        Dim objEntryColl As System.DirectoryServices.PropertyCollection
                        Dim strGroup As String = String.Empty

                        strGroup = "LDAP://" & arrDns(0) & "/" & strManagerUserDn
                        objManagerEntry = New DirectoryEntry(strGroup, strUser, strPass)
                        objEntryColl = objManagerEntry.Properties
                        strEmail = System.Convert.ToString(objEntryColl.Item(strMailAttribute).Value)
                        strgivenname = System.Convert.ToString(objEntryColl.Item(strGivenNameAttribute).Value)

                        If Not String.IsNullOrEmpty(strEmail) Then
                            SaveSOXPermissionsDetail(strFolderPath, strFolderName, key, strGroup, strEmail, strgivenname)
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetEmailForADGroup")
        Finally
            If dsSrchResult IsNot Nothing Then dsSrchResult.Dispose()
            If objManagerEntry IsNot Nothing Then objManagerEntry.Dispose()
            If objGroupEntry IsNot Nothing Then objGroupEntry.Dispose()
            If objEntry IsNot Nothing Then objEntry.Dispose()
        End Try

    End Sub

    Private Shared Function EscapeLdapFilterValue(ByVal strValue As String) As String
        If String.IsNullOrEmpty(strValue) Then
            Return strValue
        End If
        Return strValue.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function

    Private Sub SaveSOXPermissionsDetail(ByVal Filepath As String, ByVal Folder As String, ByVal strGroup As String, ByVal strPath As String, ByVal strmail As String, ByVal straccountType As String)
        Dim oTblIns As Object = Nothing
        Dim oCon As Object = Nothing
        Dim strSQL21 As String

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then 'ACCESS
                strSQL21 = "INSERT INTO [tblFolders-SOXPermissions] ([Folder Path],[Folder Name],[Group Name],[ManagedBy(Dn)],[E-mail], [FolderManager]) VALUES (" & Quotes(Filepath) & "," & Quotes(Folder) & "," & Quotes(strGroup) & "," & Quotes(strPath) & "," & Quotes(strmail) & ", " & Quotes(straccountType) & ")"


                Me.ExecuteSQL(Me.CurrentPath(DatabaseName), strSQL21, "SaveSOXPermissionsDetail")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strSQL21 = "Insert into [" & ADConnectionManager.GetSQLTablesName() & mstrReportTableName & TimeStampName & "tblFolders-SOXPermissions] ([Folder Path],[Folder Name],[Group Name],[ManagedBy(Dn)],[E-mail],[FolderManager]) Values(@FolderPath,@FolderName,@GroupName,@ManagedBy,@Email,@FolderManager)"
                Dim cnSOX As New SqlClient.SqlConnection
                Try
                If OpenSQLConnection(cnSOX, ADConnectionManager.GetSQLDBName()) Then
                    Using cmdSOX As New SqlCommand(strSQL21, cnSOX)
                        AddTextParameter(cmdSOX, "@FolderPath", Filepath)
                        AddTextParameter(cmdSOX, "@FolderName", Folder)
                        AddTextParameter(cmdSOX, "@GroupName", strGroup)
                        AddTextParameter(cmdSOX, "@ManagedBy", strPath)
                        AddTextParameter(cmdSOX, "@Email", strmail)
                        AddTextParameter(cmdSOX, "@FolderManager", straccountType)
                        cmdSOX.ExecuteNonQuery()
                    End Using
                    CloseSQLConnection(cnSOX, True)
                End If
                Finally
                    If cnSOX IsNot Nothing Then cnSOX.Dispose()
                End Try
            End If
        Catch ex As Exception
            Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SaveSOXPermissionsDetail")
        End Try


    End Sub
#End Region

#Region "Function GetVulnerabilitiesSharesForExplicitPermissions()"
    ''' <summary>
    ''' Function to Scan for explicit permission of shares based on the share path from UI
    ''' </summary>
    ''' <param name="strTableName1"></param>
    ''' <param name="strTableName2"></param>
    ''' <param name="blnHideIdenticalPermissons"></param>
    ''' <remarks></remarks>
    Public Sub VulnerabilitiesSharesForExplicitPermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object, ByVal varEnumIncludeUptoList() As Object, ByVal varEnumIncludeOnlyonList() As Object, ByVal varEnumIncludeAfterList() As Object, ByVal varEnumIncludeLeafList() As Object)
        Dim strHostName As String = String.Empty
        Dim ishareScanstart As Integer

        Try
            Cursor.Current = Cursors.Arrow
            mstrTableName1 = strTableName1
            mstrTableName2 = strTableName2

            'This function reads values from UI and call other related function
            DatabaseName = "NTFSSASV.ark"
            For ishareScanstart = 0 To varShareFoldersList.GetUpperBound(0) - 1
                If Me.blnStopExecution = False Then
                    strHostName = Me.GetServerNameFromUNCPath(CStr(varShareFoldersList(ishareScanstart)))
                    IncludeUpto = CBool(varEnumIncludeUptoList(ishareScanstart))
                    IncludeAfter = CBool(varEnumIncludeAfterList(ishareScanstart))
                    IncludeLeaf = CBool(varEnumIncludeLeafList(ishareScanstart))
                    IncludeOnlyon = CBool(varEnumIncludeOnlyonList(ishareScanstart))
                    Subfolderlevel = CInt(varSubFolderlevelList(ishareScanstart))

                    mDtSFSExcludeSubFolderPath = GetExcludeSubFolderPathFromSFSFilterColumns(ReportId)
                    Call VulnerbilitiesSharesForExplicitPermission(strHostName, CStr(varShareFoldersList(ishareScanstart)), CBool(varEnumShareFolderslevel(ishareScanstart)), CLng(varSubFolderlevelList(ishareScanstart)), blnHideIdenticalPermissons, CStr(varShareDomainList(ishareScanstart)))
                Else
                    Exit For
                End If

            Next ishareScanstart


        Catch ex As Exception
            Me.WriteToLog(Err.Number, ex.Message, "Built-in Reports", "VulnerabilitiesSharesForExplicitPermissions")
        End Try
    End Sub
#End Region

#Region "Function VulnerbilitiesSharesForExplicitPermission()"
    ''' <summary>
    ''' Function to Enumerates through all the Folder and check for vulnerabilities permission and store it in foldersecurity details table
    ''' </summary>
    ''' <param name="strHostName"></param>
    ''' <param name="strSecuredFolderpath"></param>
    ''' <param name="blnSubFolder"></param>
    ''' <param name="lngShareFolderlevel"></param>
    ''' <param name="blnHideIdenticalPermissons"></param>
    ''' <remarks></remarks>
    Private Sub VulnerbilitiesSharesForExplicitPermission(ByVal strHostName As String, ByVal strSecuredFolderpath As String, ByVal blnSubFolder As Boolean, ByVal lngShareFolderlevel As Long, ByVal blnHideIdenticalPermissons As Boolean, ByVal strEnvironment As String)
        Dim blnIsStandaloneDomain As Boolean
        Dim blnIsDomainUser As Boolean
        Dim blnGetADGroup As Boolean
        Dim enDisplayName As ADDeclarations.NameFormat
        Dim ADUserName As Object
        Dim ADPassword As Object
        Dim pathArray As New List(Of String)
        Dim varPrincipalName As Object
        Dim objInfoStruct As Object = Nothing
        blnIsStandaloneDomain = False
        ADPassword = Nothing
        ADUserName = Nothing
        blnGetADGroup = False

        Try
            strShareUNCPath = strSecuredFolderpath
            If Not String.IsNullOrEmpty(AssignedDomainName) Then
                If String.Equals(strEnvironment, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    blnGetADGroup = True
                End If
            End If

            AssignedDomainName = strEnvironment

            strCurrentTrusteName = String.Empty
            strCurrentTrusteDomainName = String.Empty

            If Not String.IsNullOrEmpty(strEnvironment) Then
                If Not blnGetADGroup Then
                    AssignedDomainController = GetDomainController(strEnvironment, varPrincipalName, enDisplayName, blnIsDomainUser, ADUserName, blnIsStandaloneDomain, ADPassword, objInfoStruct)
                    If AssignedDomainController = String.Empty Then
                        WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetVulnerabilitiesSubFolderForExplicitPermissions")
                    End If
                End If
            End If

            ShowDetailedProgressTrack(strShareUNCPath, strShareUNCPath, "", False, False)
            GetFolderObjectPermissionsForExplicitPermissions(strHostName, strShareUNCPath, blnHideIdenticalPermissons, strEnvironment)

            If IncludeFile Then
                If blnSubFolder And lngShareFolderlevel = 0 And Not IncludeLeaf Then
                    TraverseDirectoryWithFileForVulnerabilities(blnSubFolder, strShareUNCPath, pathArray)
                    For Each varpath1 As String In pathArray
                        If txtStopStatus IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtStopStatus.Text.Trim()) Then
                            blnStopExecution = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(strShareUNCPath, varpath1, "", False, False)
                        If Not String.Equals(varpath1, strShareUNCPath) Then
                            GetFolderObjectPermissionsForExplicitPermissions(strHostName, varpath1, blnHideIdenticalPermissons, strEnvironment)
                        End If
                    Next
                ElseIf Not (lngShareFolderlevel = 0) Or IncludeLeaf Then
                    If IncludeUpto Then
                        ProcessSVFoldersUptoNLevels(strSecuredFolderpath, 0, pathArray)
                    ElseIf IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(strSecuredFolderpath, 0, pathArray)
                    ElseIf IncludeAfter Then
                        ProcessSVFolderAfterNLevles(strSecuredFolderpath, 0, pathArray)
                    ElseIf IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(strSecuredFolderpath, pathArray)
                    End If
                    For Each varpath1 As String In pathArray
                        If txtStopStatus IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtStopStatus.Text.Trim()) Then
                            blnStopExecution = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(strShareUNCPath, varpath1, "", False, False)
                        If Not String.Equals(varpath1, strShareUNCPath) Then
                            GetFolderObjectPermissionsForExplicitPermissions(strHostName, varpath1, blnHideIdenticalPermissons, strEnvironment)
                        End If
                    Next
                End If
            ElseIf blnSubFolder And lngShareFolderlevel = 0 And Not IncludeLeaf Then
                TraverseDirectoryForVulnerabilities(blnSubFolder, strShareUNCPath, pathArray)
                For Each varpath1 As String In pathArray
                    If txtStopStatus IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtStopStatus.Text.Trim()) Then
                        blnStopExecution = True
                        Exit Sub
                    End If
                    ShowDetailedProgressTrack(strShareUNCPath, varpath1, "", False, False)
                    If Not String.Equals(varpath1, strShareUNCPath) Then
                        GetFolderObjectPermissionsForExplicitPermissions(strHostName, varpath1, blnHideIdenticalPermissons, strEnvironment)
                    End If
                Next
            ElseIf Not (lngShareFolderlevel = 0) Or IncludeLeaf Then
                If IncludeUpto Then
                    ProcessSVFoldersUptoNLevels(strSecuredFolderpath, 0, pathArray)
                ElseIf IncludeOnlyon Then
                    ProcessSVFoldersOnlyNLevels(strSecuredFolderpath, 0, pathArray)
                ElseIf IncludeAfter Then
                    ProcessSVFolderAfterNLevles(strSecuredFolderpath, 0, pathArray)
                ElseIf IncludeLeaf Then
                    ProcessSVFolderLeafNLevels(strSecuredFolderpath, pathArray)
                End If
                For Each varpath1 As String In pathArray
                    If txtStopStatus IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtStopStatus.Text.Trim()) Then
                        blnStopExecution = True
                        Exit Sub
                    End If
                    ShowDetailedProgressTrack(strShareUNCPath, varpath1, "", False, False)
                    If Not String.Equals(varpath1, strShareUNCPath) Then
                        GetFolderObjectPermissionsForExplicitPermissions(strHostName, varpath1, blnHideIdenticalPermissons, strEnvironment)
                    End If
                Next
            End If
        Catch ex As Exception
            If TypeOf ex Is UnauthorizedAccessException Then

                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetVulnerabilitiesSubFolderForExplicitPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetVulnerabilitiesSubFolderForExplicitPermissions")
            End If
        End Try

    End Sub

#End Region

#Region "GetFolderObjectPermissionsForExplicitPermissions - This function will do actual collection of data"
    ''' <summary>
    ''' Function to collect the NTFS Vulnerabilities permission for the given folder path
    ''' </summary>
    ''' <param name="strHostName"></param>
    ''' <param name="strCurrentFolder"></param>
    ''' <param name="blnHideIdenticalPermissons"></param>
    ''' <param name="strEnvironment"></param>
    ''' <remarks></remarks>
    Private Sub GetFolderObjectPermissionsForExplicitPermissions(ByVal strHostName As String, ByVal strCurrentFolder As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal strEnvironment As String)
        Dim tDirectorySecurity As DirectorySecurity = Nothing
        Dim FolderPermsCol As AuthorizationRuleCollection = Nothing
        Dim strTrimDirFolderPath As String = String.Empty
        Dim strTrimDirFolderName As String = String.Empty
        Dim strDirFolderName As String = String.Empty
        Dim strAccountName As String = String.Empty
        Dim strManagerUserDn As String = String.Empty
        Dim strGetGroupManger As String = String.Empty
        Dim strobjectManagerDN As String = String.Empty
        Dim strErrorDetails As String = String.Empty
        Dim strDirEnvironment As String = String.Empty
        Try
            strTrimDirFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strTrimDirFolderName = System.IO.Path.GetFileName(strTrimDirFolderName)


            If String.Equals(strShareUNCPath, strCurrentFolder) Then
                strTrimDirFolderPath = strShareUNCPath
                strDirFolderName = GetShareFolderNameFromUNCPath(strCurrentFolder)
                strDirFolderName = System.IO.Path.GetFileName(strDirFolderName)
            Else
                strTrimDirFolderPath = GetShareFolderNameFromUNCPath(strCurrentFolder)
                strTrimDirFolderPath = System.IO.Path.GetDirectoryName(strTrimDirFolderPath)
                strTrimDirFolderPath = "\\" & strTrimDirFolderPath

                strDirFolderName = GetShareFolderNameFromUNCPath(strCurrentFolder)
                strDirFolderName = System.IO.Path.GetFileName(strDirFolderName)

            End If

            Dim strError() As String
            If IncludeErrorDetails = True AndAlso Not File.Exists(strCurrentFolder) Then
                strError = Directory.GetDirectories(strCurrentFolder)
            End If

            tDirectorySecurity = System.IO.Directory.GetAccessControl(strCurrentFolder)
            ' its added for ignoring the inheritance
            If ExcludeInheritance Then
                FolderPermsCol = tDirectorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                FolderPermsCol = tDirectorySecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If
            GetFolderOwner(tDirectorySecurity, strHostName, strDirEnvironment)
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(strCurrentFolder)
                Me.WriteToStatusFile(ValidatorInfo, strCurrentFolder)
            End If


            If StoreFolderProperties(MainTable, strHostName, strTrimDirFolderName, strDirFolderName, strCurrentFolder, strDirEnvironment, "", "", False) Then
                GetProcessUserAndGroupFromAceList(strTrimDirFolderName, strDirFolderName, strCurrentFolder, strHostName, strDirEnvironment, strEnvironment)
            End If
            Exit Sub

        Catch ex As Exception
            Dim strErrorDesc As String = String.Empty
            If Err.Number <> 0 Then
                strErrorDesc = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForExplicitPermissions")
            End If
            If IncludeErrorDetails = True Then
                If Not String.IsNullOrEmpty(strErrorDesc) Then
                    'check for the database used
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        'if database is access
                        If strErrorDesc = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                            strErrorDesc = "The specified path, file name, or both are too long."
                        End If
                        If strTrimDirFolderName.Length >= 200 Then
                            strTrimDirFolderName = strTrimDirFolderName.Substring(0, 200)
                        End If
                        If strDirFolderName.Length >= 200 Then
                            strDirFolderName = strDirFolderName.Substring(0, 200)
                        End If
                        If strCurrentFolder.Length >= 170 Then
                            strCurrentFolder = strCurrentFolder.Substring(0, 170)
                        End If
                    End If
                    StoreFolderProperties(MainTable, strHostName, strTrimDirFolderName & " <" & strErrorDesc & "> ", strDirFolderName & " <" & strErrorDesc & "> ", strCurrentFolder & " <" & strErrorDesc & "> ", strDirEnvironment, "", strAccountName, True)

                    StoreACEDetailsForSecurityVulnerabilities(mstrTableName2, strHostName, strTrimDirFolderName & " <" & strErrorDesc & "> ", strDirFolderName & " <" & strErrorDesc & "> ", strCurrentFolder & " <" & strErrorDesc & "> ", strAccountName, strobjectManagerDN, strManagerUserDn, strGetGroupManger, strErrorDetails, "", "", "", "", "", "", "", True, "")
                End If
            End If

        Finally
            tDirectorySecurity = Nothing
            FolderPermsCol = Nothing
            strTrimDirFolderPath = Nothing
            strDirFolderName = Nothing
            strobjectManagerDN = Nothing
            strGetGroupManger = Nothing
            strManagerUserDn = Nothing
            strAccountName = Nothing
        End Try
    End Sub

#End Region

End Class
