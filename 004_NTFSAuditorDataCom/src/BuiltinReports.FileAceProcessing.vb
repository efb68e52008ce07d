' Turns the NTFS access rules of files and folders into report rows and writes them to an Access
' database or a SQL Server table, chosen by ADConnectionManager.BackEndDatabase.
' ProcessFileAceList reads the ACL of one path and hands each rule to ProcessACE. ProcessACE
' resolves the account, its domain controller and its status, and formats the permission,
' apply-to, inheritance and allow/deny text. It then applies the option and disabled/expired
' filters, and either writes a row through StoreBasicFileSecurity or queues a group in
' mlstPendingGroups for later member expansion. Each Store method has an Access form that builds
' SQL text with Quotes and a SQL Server form that uses parameters. The methods share
' mdictDomainControllers (guarded by SyncLock), mdictMembershipAccounts, AssignedServerName and
' mstrCurrentFolder, which GetMemberShipInformation reads for its progress text.
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports read = System.IO.File
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

#Region "Public Constants for FAC"

#End Region

#Region "Member for GroupMember information"
#End Region

#Region "Store Basic File Properties"


    ''' <summary>
    ''' Writes one row describing a file or folder into the table named by GuidStr. For the Access
    ''' back end it builds the INSERT text here. For any other back end it passes every argument to
    ''' StoreBasicFilePropertiesSQL and returns that result. It returns True once the insert
    ''' finishes without an exception. Any exception is logged and gives False.
    ''' </summary>
    Private Function StoreBasicFileProperties(ByVal GuidStr As String, ByVal server As String, ByVal Share As String, ByVal FolderName As String, ByVal Foldertype As String, ByVal FolderPath As String, ByVal Owner As String, ByVal IsFolder As Boolean) As Boolean
        Dim objConnection As Object = Nothing, objCommand As Object = Nothing
        Dim StrSqlQuery As String
        Dim strDirectoryPath As String = String.Empty
        Dim strFilePath As String = String.Empty

        Try
            'To Store Data in to Database
            'If Database Type is Access
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                'To Store Data in to Database
                GetLocationPath(FolderPath, strFilePath, IsFolder)

                ' GetLocationPath has already derived strFilePath from FolderPath. When
                ' CurrentPath(DatabaseName) fails IsValidFileSize, DatabaseName is replaced by the
                ' result of SwapDatabase, so this insert and later Access inserts go to the
                ' returned database.
                If Not IsValidFileSize(CurrentPath(DatabaseName)) Then
                    DatabaseName = SwapDatabase(DatabaseName)
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Only folder paths longer than 240 characters are shortened by
                    ' CreateTrimmedPath, and only in the [Folder/File Path] column. File paths
                    ' pass through unchanged, and [Full Path] always receives the untrimmed
                    ' FolderPath. Example: a 260-character folder path is trimmed, while a
                    ' 260-character file path is stored whole.
                    If IsFolder AndAlso strFilePath.Length > 240 AndAlso strFilePath.Length > 240 Then
                        strFilePath = CreateTrimmedPath(strFilePath)
                    End If
                End If

                StrSqlQuery = String.Empty
                ' Each value passes through Quotes and is concatenated into the statement, pairing
                ' eight columns with eight values in the same order. SharePath is a class member,
                ' not an argument, so [Share Path] takes whatever it holds when this call runs.
                StrSqlQuery = "INSERT INTO " & GuidStr & "([Host Name],[Share Name],[Folder/File Name],[Folder/File Type],[Folder/File Path],[Owner],[Share Path],[Full Path]) " &
                                        "VALUES (" & Quotes(server) & "," & Quotes(Share) & "," & Quotes(FolderName) & "," & Quotes(Foldertype) & "," & Quotes(strFilePath) & "," & Quotes(Owner) & "," & Quotes(SharePath) & "," & Quotes(FolderPath) & ")"
                ' The statement runs against CurrentPath(DatabaseName), so it reflects any swap
                ' made just above.
                ExecuteSQL(CurrentPath(DatabaseName), StrSqlQuery, "StoreBasicFileProperties")
                StoreBasicFileProperties = True
            Else
                StoreBasicFileProperties = StoreBasicFilePropertiesSQL(GuidStr, server, Share, FolderName, Foldertype, FolderPath, Owner, IsFolder)
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description describe the caught exception for the log entry.
            StoreBasicFileProperties = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileProperties")
        Finally
            objConnection = Nothing
            objCommand = Nothing
            strFilePath = Nothing
        End Try
        Return StoreBasicFileProperties
    End Function

    ''' <summary>
    ''' SQL Server form of StoreBasicFileProperties. It opens a connection to the database named by
    ''' ADConnectionManager.GetSQLDBName, inserts one parameterized row into [database].dbo.GuidStr,
    ''' and closes the connection in Finally. Unlike the Access form it never trims the path. When
    ''' OpenSQLConnection returns False, nothing is written and the function returns the Boolean
    ''' default, False.
    ''' </summary>
    Private Function StoreBasicFilePropertiesSQL(ByVal GuidStr As String, ByVal server As String, ByVal Share As String, ByVal FolderName As String, ByVal Foldertype As String, ByVal FolderPath As String, ByVal Owner As String, ByVal IsFolder As Boolean) As Boolean
        Dim sConnection As New SqlConnection
        Dim sCommand As SqlClient.SqlCommand
        Dim StrSqlQuery As String
        Dim strDirectoryPath As String = String.Empty
        Dim strFilePath As String = String.Empty
        StrSqlQuery = String.Empty
        Try

            GetLocationPath(FolderPath, strFilePath, IsFolder)

            'To Store Data in to Database
            If OpenSQLConnection(sConnection, ADConnectionManager.GetSQLDBName) Then
                ' The database name is bracketed, but GuidStr is inserted as it stands, so it must
                ' already be a valid table name. The values travel as parameters, so apostrophes
                ' in names and paths need no escaping.
                StrSqlQuery = "Insert into [" & ADConnectionManager.GetSQLDBName & "].dbo." & GuidStr & "([Host Name],[Share Name],[Folder/File Name],[Folder/File Type],[Folder/File Path],[Owner],[Share Path],[Full Path]) values (@HostName,@ShareName,@FolderName,@FolderType,@FilePath,@Owner,@SharePath,@FullPath)"
                'Command Object
                sCommand = New SqlCommand(StrSqlQuery, sConnection)
                ' If(x, String.Empty) turns a Nothing argument into an empty string, so the column
                ' receives '' instead of a parameter with no value.
                sCommand.Parameters.AddWithValue("@HostName", If(server, String.Empty))
                sCommand.Parameters.AddWithValue("@ShareName", If(Share, String.Empty))
                sCommand.Parameters.AddWithValue("@FolderName", If(FolderName, String.Empty))
                sCommand.Parameters.AddWithValue("@FolderType", If(Foldertype, String.Empty))
                sCommand.Parameters.AddWithValue("@FilePath", If(strFilePath, String.Empty))
                sCommand.Parameters.AddWithValue("@Owner", If(Owner, String.Empty))
                ' SharePath comes from the class member here too, as in the Access form.
                sCommand.Parameters.AddWithValue("@SharePath", If(SharePath, String.Empty))
                sCommand.Parameters.AddWithValue("@FullPath", If(FolderPath, String.Empty))
                'Executing Query
                sCommand.ExecuteNonQuery()
                'Check Error in the Executing the Query
                If Err.Number <> 0 Then
                    'Storing Log for Error Occur
                    sCommand.Cancel()
                    StoreBasicFilePropertiesSQL = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFilePropertiesSQL-recorsetstore")

                End If
                ' Reached once ExecuteNonQuery returns without throwing; an exception jumps to
                ' Catch and gives False.
                StoreBasicFilePropertiesSQL = True
            End If
        Catch ex As Exception
            StoreBasicFilePropertiesSQL = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFilePropertiesSQL")
        Finally
            ' Runs on every path, including a failed open or a failed insert, so the connection is
            ' always handed back to CloseSQLConnection.
            CloseSQLConnection(sConnection, True)
            sConnection = Nothing
            sCommand = Nothing
            strFilePath = Nothing
        End Try
    End Function

#End Region

#Region "Store Basic File Security"

    ''' <summary>
    ''' Writes one permission row, one account's rule on one path, into the table named by GuidStr.
    ''' Access back ends get a concatenated INSERT here, and other back ends go to
    ''' StoreBasicFileSecuirtySQL. The result starts as False, so an exception, which is only
    ''' logged, returns False.
    ''' </summary>
    Private Function StoreBasicFileSecurity(ByVal GuidStr As String, ByVal server As String, ByVal Share As String, ByVal FolderName As String, ByVal FolderPath As String, ByVal UserName As String, ByVal Security As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal AccountType As String, ByVal AccessType As String, ByVal SID As String, ByVal MemberOf As String, ByVal Members As String, ByVal strObjectType As String, ByVal SubGroup As String, ByVal IsFolder As Boolean, Optional ByVal strReserved As String = "") As Boolean
        Dim objConnection As Object, objCommand As Object
        StoreBasicFileSecurity = False
        objConnection = Nothing
        objCommand = Nothing
        Dim strDirectoryPath As String = String.Empty
        Dim strFilePath As String = String.Empty
        Dim StrSqlQuery As String


        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GetLocationPath(FolderPath, strFilePath, IsFolder)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Same 240-character folder trimming as in StoreBasicFileProperties.
                    ' ProcessACE always passes IsFolder as False, so rows written from there keep
                    ' their full derived path.
                    If IsFolder AndAlso strFilePath.Length > 240 AndAlso strFilePath.Length > 240 Then
                        strFilePath = CreateTrimmedPath(strFilePath)
                    End If
                End If

                'TO store in Database
                StrSqlQuery = String.Empty
                ' Sixteen columns are paired in order with sixteen values: strObjectType fills
                ' [Member Type] and FolderPath fills [FullFolderPath]. Unlike
                ' StoreBasicFileProperties, no size check or database swap runs first, so the row
                ' goes to CurrentPath(DatabaseName) as it stands.
                StrSqlQuery = "INSERT INTO " & GuidStr & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User Name],[Security],[Inherited],[Apply To],[Access Type],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) " &
                                        "VALUES (" & Quotes(server) & "," & Quotes(Share) & "," & Quotes(FolderName) & "," & Quotes(strFilePath) & "," & Quotes(UserName) & "," & Quotes(Security) & "," & Quotes(Inherited) & "," & Quotes(ApplyTo) & "," & Quotes(AccessType) & "," & Quotes(SID) & "," & Quotes(AccountType) & "," & Quotes(MemberOf) & "," & Quotes(Members) & "," & Quotes(strObjectType) & "," & Quotes(SubGroup) & "," & Quotes(FolderPath) & ")"
                ExecuteSQL(CurrentPath(DatabaseName), StrSqlQuery, "StoreBasicFileSecurity")
                StoreBasicFileSecurity = True
            Else
                StoreBasicFileSecurity = StoreBasicFileSecuirtySQL(GuidStr, server, Share, FolderName, FolderPath, UserName, Security, Inherited, ApplyTo, AccountType, AccessType, SID, MemberOf, Members, strObjectType, SubGroup, IsFolder)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileSecuirty")
        Finally
            objConnection = Nothing
            objCommand = Nothing
            strDirectoryPath = Nothing
            strFilePath = Nothing
        End Try

    End Function

    ''' <summary>
    ''' SQL Server form of StoreBasicFileSecurity, following the same open, parameterize, execute
    ''' and close pattern as StoreBasicFilePropertiesSQL, with sixteen parameters. It returns False
    ''' when the connection cannot be opened or the insert throws, and True otherwise. The
    ''' connection is closed in Finally.
    ''' </summary>
    Private Function StoreBasicFileSecuirtySQL(ByVal GuidStr As String, ByVal server As String, ByVal Share As String, ByVal FolderName As String,
                                                       ByVal FolderPath As String, ByVal UserName As String, ByVal Security As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal AccountType As String, ByVal AccessType As String, ByVal SID As String, ByVal MemberOf As String, ByVal Members As String, ByVal strObjectType As String, ByVal SubGroup As String, ByVal IsFolder As Boolean) As Boolean

        Dim sConnection As SqlConnection
        Dim sCommand As SqlClient.SqlCommand
        StoreBasicFileSecuirtySQL = False
        sConnection = New SqlConnection
        Dim StrSqlQuery As String
        Dim strDirectoryPath As String = String.Empty
        Dim strFilePath As String = String.Empty
        StrSqlQuery = String.Empty

        Try
            GetLocationPath(FolderPath, strFilePath, IsFolder)

            'To check the connection state
            If OpenSQLConnection(sConnection, ADConnectionManager.GetSQLDBName) Then
                'To Store Data in to Database
                StrSqlQuery = "Insert into [" & ADConnectionManager.GetSQLDBName & "].dbo." & GuidStr & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User Name],[Security] ,[Inherited],[Apply To],[Access Type],[SID],[Account Type],[Member of],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) values (@HostName,@ShareName,@FolderName,@FilePath,@UserName,@Security,@Inherited,@ApplyTo,@AccessType,@SID,@AccountType,@MemberOf,@Members,@MemberType,@SubGroup,@FullPath)"
                'Command Object
                sCommand = New SqlCommand(StrSqlQuery, sConnection)
                sCommand.Parameters.AddWithValue("@HostName", If(server, String.Empty))
                sCommand.Parameters.AddWithValue("@ShareName", If(Share, String.Empty))
                sCommand.Parameters.AddWithValue("@FolderName", If(FolderName, String.Empty))
                ' @FilePath receives the path from GetLocationPath, while @FullPath at the end
                ' receives the original FolderPath; @MemberType takes the strObjectType argument.
                sCommand.Parameters.AddWithValue("@FilePath", If(strFilePath, String.Empty))
                sCommand.Parameters.AddWithValue("@UserName", If(UserName, String.Empty))
                sCommand.Parameters.AddWithValue("@Security", If(Security, String.Empty))
                sCommand.Parameters.AddWithValue("@Inherited", If(Inherited, String.Empty))
                sCommand.Parameters.AddWithValue("@ApplyTo", If(ApplyTo, String.Empty))
                sCommand.Parameters.AddWithValue("@AccessType", If(AccessType, String.Empty))
                sCommand.Parameters.AddWithValue("@SID", If(SID, String.Empty))
                sCommand.Parameters.AddWithValue("@AccountType", If(AccountType, String.Empty))
                sCommand.Parameters.AddWithValue("@MemberOf", If(MemberOf, String.Empty))
                sCommand.Parameters.AddWithValue("@Members", If(Members, String.Empty))
                sCommand.Parameters.AddWithValue("@MemberType", If(strObjectType, String.Empty))
                sCommand.Parameters.AddWithValue("@SubGroup", If(SubGroup, String.Empty))
                sCommand.Parameters.AddWithValue("@FullPath", If(FolderPath, String.Empty))
                'Executing Query
                sCommand.ExecuteNonQuery()
                'Check Error in the Executing the Query
                If Err.Number <> 0 Then
                    'Return False
                    StoreBasicFileSecuirtySQL = False
                    'Storing Log for Error Occur
                    sCommand.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileSecuirtySQL(Storedata)")

                End If
                ' Reached only when ExecuteNonQuery returned normally; exceptions leave the result
                ' at its initial False.
                StoreBasicFileSecuirtySQL = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFileSecuirtySQL")
        Finally
            CloseSQLConnection(sConnection, True)
            sConnection = Nothing
            sCommand = Nothing
            strDirectoryPath = Nothing
            strFilePath = Nothing
        End Try

    End Function
#End Region

#Region "ProcessFileAceList"
    ''' <summary>This Method is to process the permission for the file/Folder
    ''' </summary>
    Private Sub ProcessFileAceList(ByVal IsFolder As Boolean, ByVal ShareName As String, ByVal foldername As String, ByVal FolderPath As String, ByVal ServerName As String, ByVal defaultDomain As String)
        ' Reads the ACL of FolderPath with the directory or file API chosen by IsFolder and passes
        ' each rule to ProcessACE. Rules are requested with SecurityIdentifier identities, which
        ' ProcessACE relies on when it casts IdentityReference. If reading the ACL throws, for
        ' example on a missing path or denied access, the error is logged and this path produces
        ' no rows. ProcessACE catches its own errors, so one failing rule does not end the loop.
        Dim AllAces As System.Security.AccessControl.AuthorizationRuleCollection
        Dim clsSecurityDescriptor As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim objFileSecurity As System.Security.AccessControl.FileSecurity = Nothing
        AllAces = Nothing
        Dim ObjFileSystemAccessRule As FileSystemAccessRule
        Try
            'To get the ACL
            If IsFolder = True Then
                clsSecurityDescriptor = Directory.GetAccessControl(FolderPath)
                'To check insherited permissions has to be excluded from the Audit result
                If ExcludeInheritance = True Then
                    ' GetAccessRules(includeExplicit, includeInherited, targetType): with
                    ' ExcludeInheritance set, only rules placed directly on the folder are
                    ' returned; otherwise inherited rules are included as well.
                    AllAces = clsSecurityDescriptor.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Else
                    'If no need to exclue inherited permissions
                    AllAces = clsSecurityDescriptor.GetAccessRules(True, True, GetType(SecurityIdentifier))
                End If
            Else
                ' The class constant READ hides the file's read alias (System.IO.File), so File is named in full.
                objFileSecurity = System.IO.File.GetAccessControl(FolderPath)
                'To check insherited permissions has to be excluded from the Audit result
                If ExcludeInheritance = True Then
                    AllAces = objFileSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                Else
                    AllAces = objFileSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
                End If
            End If
            'To itarate all the ACE
            For Each ObjFileSystemAccessRule In AllAces
                ' Each rule produces at most one written row or one queued group entry.
                Call ProcessACE(ObjFileSystemAccessRule, ShareName, foldername, FolderPath, ServerName, defaultDomain)
            Next 'ACE Loop End Here
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetProcessFileAceList")
        Finally
            AllAces = Nothing
            clsSecurityDescriptor = Nothing
            objFileSecurity = Nothing
        End Try
    End Sub
#End Region

#Region "ProcessACE"
    ''' <summary>
    ''' Resolves the rule's account, picks its domain and domain controller, derives the account
    ''' status, and builds the permission, apply-to, inheritance and allow/deny text. It then
    ''' applies the disabled/expired filters and writes a row or queues a group. When
    ''' IncludeMembership is on, it also records the account in mdictMembershipAccounts for later
    ''' membership lookup. Any error is logged and the rule produces nothing.
    ''' </summary>
    Private Sub ProcessACE(ByVal ace As System.Security.AccessControl.FileSystemAccessRule, ByVal sharename As String, ByVal foldername As String, ByVal folderpath As String, ByVal servername As String, ByVal defaultDomain As String)
        Dim securityflag As Boolean
        Dim domainuser As String
        Dim HasRights As Boolean
        Dim objAccountObjstatus As AccountObjectStatus
        Dim objDomainDCInfo As DomainDCInfo
        Dim strWindowsAccountType, strAccessType, strAccountTypeSIDValue, strApplyTo As String
        Dim strMemberCSV, sbFileSecurityDescTemp As StringBuilder
        Dim objectType As mGlob.ObjectType
        Dim DCName, permission, strInherited, strObjectSIDCSV, Password As String
        Dim WindowsAccountType As String = String.Empty
        Dim strObjectSIDValue As String = String.Empty
        Dim strServerName As String = String.Empty
        permission = String.Empty
        strWindowsAccountType = String.Empty
        securityflag = False
        strApplyTo = String.Empty
        strAccessType = String.Empty
        strInherited = String.Empty
        strAccountTypeSIDValue = String.Empty
        sbFileSecurityDescTemp = New StringBuilder()
        strObjectSIDCSV = String.Empty
        domainuser = String.Empty
        Dim strObjectSidUnknownUser As String
        Dim obj As Object = Nothing
        strObjectSidUnknownUser = String.Empty
        objAccountObjstatus = Nothing
        strMemberCSV = New StringBuilder()
        DCName = ""
        Dim UserName As String = ""
        Password = ""
        objDomainDCInfo = Nothing
        Dim disableflag As Boolean = False
        Dim strExpressionNotPermitted As String

        Try
            strServerName = servername
            ' AssignedServerName and mstrCurrentFolder are shared fields overwritten for every ACE. mstrCurrentFolder is the
            ' path shown in the progress text of GetMemberShipInformation.
            AssignedServerName = strServerName
            mstrCurrentFolder = folderpath

            'To get account name , account type 
            strExpressionNotPermitted = String.Empty
            ' ReadAccountName returns strObjectSIDValue, WindowsAccountType and
            ' strExpressionNotPermitted through its arguments. The DirectCast holds because
            ' ProcessFileAceList asked for SecurityIdentifier identities.
            ReadAccountName(DirectCast(ace.IdentityReference, SecurityIdentifier), strServerName, strObjectSIDValue, WindowsAccountType, strExpressionNotPermitted)

            ' For users, the domain is the trimmed strExpressionNotPermitted unless it is empty or
            ' contains EVERYONE, BUILTIN, NT AUTHORITY or the server name. These Contains checks
            ' are case-sensitive. Every other account type uses defaultDomain. Example: on server
            ' FS01, "SALES " gives domainuser "SALES", while "FS01" gives defaultDomain.
            If WindowsAccountType = "User" Then
                If Not String.IsNullOrEmpty(strExpressionNotPermitted) And Not strExpressionNotPermitted.Contains("EVERYONE") And Not strExpressionNotPermitted.Contains("BUILTIN") And Not strExpressionNotPermitted.Contains("NT AUTHORITY") And Not strExpressionNotPermitted.Contains(strServerName) Then
                    domainuser = strExpressionNotPermitted.Trim()
                Else
                    domainuser = defaultDomain
                End If
            Else
                domainuser = defaultDomain
            End If

            ' Alias and Group both report as Group. A type matching none of the three branches
            ' leaves strAccountTypeSIDValue empty and objectType at its default value.
            If WindowsAccountType = "Alias" Or WindowsAccountType = "Group" Then
                strAccountTypeSIDValue = "Group"
                objectType = mGlob.ObjectType.Group
            ElseIf WindowsAccountType = "User" Then
                strAccountTypeSIDValue = "User"
                objectType = mGlob.ObjectType.User
            ElseIf WindowsAccountType = "Well Known Sid" Then
                strAccountTypeSIDValue = "Well Known Sid"
                objectType = mGlob.ObjectType.WellKnownSid
            End If
            'If the object is user, to check the disabled account
            If WindowsAccountType = "User" Then
                If Not String.IsNullOrEmpty(domainuser) Then

                    ' The keys are stored upper-cased but compared here ignoring case, so
                    ' "contoso" finds "CONTOSO". The lock is released after this search, so a
                    ' domain can be missed here and then added by another caller before the lock
                    ' is taken again.
                    SyncLock mdictDomainControllers
                    For Each objitem As KeyValuePair(Of String, DomainDCInfo) In mdictDomainControllers
                        If String.Equals(objitem.Key, domainuser, StringComparison.InvariantCultureIgnoreCase) Then
                            objDomainDCInfo = objitem.Value
                            Exit For
                        End If
                    Next
                    End SyncLock

                    ' A cached entry supplies the DC name, credentials and rights flag without
                    ' another lookup.
                    If (Not IsNothing(objDomainDCInfo)) Then
                        DCName = objDomainDCInfo.DCName
                        UserName = objDomainDCInfo.UserName
                        Password = objDomainDCInfo.Password
                        HasRights = objDomainDCInfo.IsHasRights
                    Else
                        SyncLock mdictDomainControllers
                            ' The lookup runs inside the lock, and only a successful result
                            ' (non-empty DCName) is cached under the upper-cased domain. A domain
                            ' whose controller is not found is therefore looked up and logged
                            ' again for every user rule in it.
                            Call GetDomainControllerInfo(domainuser, obj, DCName, UserName, Password, HasRights)
                            If DCName = String.Empty Then
                                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessFileAceList")
                            Else
                                If mdictDomainControllers.ContainsKey(domainuser.ToUpper()) = False Then
                                    mdictDomainControllers.Add(domainuser.ToUpper(), New DomainDCInfo With {.DomainName = domainuser, .DCName = DCName, .UserName = UserName, .Password = Password, .IsHasRights = HasRights})
                                End If
                            End If
                        End SyncLock

                    End If
                End If


                ' Status needs a DC. Without one, or when ReadAccountNamefromDC leaves
                ' strObjectSidUnknownUser empty, the account type stays plain "User".
                If Not String.IsNullOrEmpty(DCName) Then
                    ReadAccountNamefromDC(strObjectSIDValue, strObjectSidUnknownUser, domainuser, DCName, UserName, Password, HasRights)
                    If Not String.IsNullOrEmpty(strObjectSidUnknownUser) Then
                        ' With HasRights the status object gets empty credentials; without it, the
                        ' domain's stored user name and password are passed.
                        If HasRights = True Then
                            objAccountObjstatus = New AccountObjectStatus(strObjectSidUnknownUser, "", "", False, Nothing, Nothing)
                        Else
                            objAccountObjstatus = New AccountObjectStatus(strObjectSidUnknownUser, UserName, Password, False, Nothing, Nothing)
                        End If

                        strAccountTypeSIDValue = objAccountObjstatus.GetAccountStatus(False, 0)

                        ' Example: a status of "Disabled" gives "User (Disabled)", and an empty
                        ' status gives "User (Active)". These exact strings drive the
                        ' disabled/expired filter below.
                        If Not String.IsNullOrEmpty(strAccountTypeSIDValue) Then
                            strAccountTypeSIDValue = WindowsAccountType + " (" + strAccountTypeSIDValue + ")"
                        Else
                            strAccountTypeSIDValue = WindowsAccountType + " (" + "Active" + ")"
                        End If
                    End If

                End If
            End If

            'Get the Effective  permission for the object on the file
            strWindowsAccountType = InterpretAccessMaskBasicRights(ace.FileSystemRights, securityflag, permission)
            ' Both flag enums hold small values, so the conversion to Short for GetApplyTo cannot
            ' overflow.
            strApplyTo = CStr(GetApplyTo(CShort(ace.InheritanceFlags), CShort(ace.PropagationFlags), folderpath))
            If ace.IsInherited = True Then
                strInherited = YES
            Else
                strInherited = NO
            End If
            If ace.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                strAccessType = ALLOW_ONLY
            Else
                strAccessType = DENY_ONLY
            End If

            'To get group member information
            'If collect user member then only get the user information
            If (IncludeMembership = True) And (strObjectSIDValue <> UNKNOWN_ACCOUNT) Then
                sbFileSecurityDescTemp.Length = 0
                If Not mdictMembershipAccounts.ContainsKey(strObjectSIDValue) Then
                    mdictMembershipAccounts.Add(strObjectSIDValue, New MemberShipInformation With {.strSidValue = strObjectSIDValue, .strShareName = sharename, .objType = objectType, .ServerName = strServerName})
                End If

            End If

            ' When an option is off, its column gets "Option not selected" instead of data. With
            ' IncludeSID on, the SID column gets the raw SID string from the rule.
            If IncludeMembership = False Then
                sbFileSecurityDescTemp.Clear()
                sbFileSecurityDescTemp.Append("Option not selected")
            End If
            If IncludeSID = False Then
                strObjectSIDCSV = "Option not selected"
            Else
                strObjectSIDCSV = ace.IdentityReference.Value
            End If
            If IncludeMember = False Then
                strMemberCSV.Clear()
                strMemberCSV.Append("Option not selected")
            End If


            ' For an unknown account, the account-type column shows the unknown-account text
            ' instead of any status built above.
            If String.Equals(strObjectSIDValue, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                strAccountTypeSIDValue = strObjectSIDValue
            End If

            Dim permissionStringBuilder As New StringBuilder()
            ' Builds the Security text with one permission per line, each followed by a space and
            ' CRLF. Without securityflag, the single text from InterpretAccessMaskBasicRights is
            ' used. With it, permission is split on "#" and empty pieces are dropped. Example:
            ' "Read#Write#" gives "Read " + CRLF + "Write " + CRLF.
            If securityflag = False Then
                If Not String.IsNullOrEmpty(permissionStringBuilder.ToString()) Then
                    permissionStringBuilder.Append(strWindowsAccountType).Append(" ").Append(vbCrLf)
                Else
                    permissionStringBuilder.Append(strWindowsAccountType).Append(" ").Append(vbCrLf)
                End If
            Else
                Dim permissionValue As String() = Split(permission, "#")
                For Each item As String In permissionValue
                    If Not String.IsNullOrEmpty(item) Then
                        If Not String.IsNullOrEmpty(permissionStringBuilder.ToString()) Then
                            permissionStringBuilder.Append(item).Append(" ").Append(vbCrLf)
                        Else
                            permissionStringBuilder.Append(item).Append(" ").Append(vbCrLf)
                        End If
                    End If
                Next
            End If


            ' disableflag marks rules to omit. With DisabledAccounts on, it matches "User
            ' (Disabled)" and "User (Expired, Disabled)". With ExpiredAccounts on, it matches
            ' "User (Expired)" and "User (Expired, Disabled)". Only these exact strings match, so
            ' groups and active users are never omitted.
            If DisabledAccounts = True Or ExpiredAccounts = True Then
                disableflag = False
                If DisabledAccounts = True Then
                    If strAccountTypeSIDValue = "User (Disabled)" Then
                        disableflag = True
                    ElseIf strAccountTypeSIDValue = "User (Expired, Disabled)" Then
                        disableflag = True
                    End If
                End If
                If ExpiredAccounts = True Then
                    If strAccountTypeSIDValue = "User (Expired)" Then
                        disableflag = True
                    ElseIf strAccountTypeSIDValue = "User (Expired, Disabled)" Then
                        disableflag = True
                    End If
                End If

            End If


            'To get group member information
            If (IncludeMember = True) And (strObjectSIDValue <> UNKNOWN_ACCOUNT) Then
                ' With IncludeMember on, groups and aliases are not written here. They are queued
                ' in mlstPendingGroups with their computed fields and written once their members are expanded.
                ' Users and well-known SIDs are written at once with an empty Members column.
                If WindowsAccountType = "Group" Or WindowsAccountType = "Alias" Then
                    ' The queued entry carries every computed column plus the IncludeMembership
                    ' setting, so the group row can be written later without reading the ACL
                    ' again.
                    If disableflag = False Then
                        mlstPendingGroups.Add(New GroupMemeberInfo() With {.ServerName = servername, .strShareName = sharename, .strFolderName = foldername, .strFolderPath = folderpath, .strSidValue = strObjectSIDValue, .strPermission = permissionStringBuilder.ToString(), .strIsInherited = strInherited, .strApplyTo = strApplyTo, .strAccountType = strAccountTypeSIDValue, .strAccessType = strAccessType, .strObjectSIDValue = strObjectSIDCSV, .IncludegroupMembership = IncludeMembership, .objType = objectType})
                    End If

                Else
                    If disableflag = False Then
                        ' Rows go to the table named by mstrPermissionTable. AssignedServerName equals
                        ' servername here because it was set at the start of this method.
                        StoreBasicFileSecurity(mstrPermissionTable, AssignedServerName, sharename, foldername, folderpath, strObjectSIDValue, permissionStringBuilder.ToString(), strInherited, strApplyTo, strAccountTypeSIDValue, strAccessType, strObjectSIDCSV, sbFileSecurityDescTemp.ToString(), "", "", "", False, "")
                    End If

                End If
            Else
                If disableflag = False Then
                    ' Without IncludeMember, or for an unknown account, the Members column takes
                    ' strMemberCSV. That is "Option not selected" when the option is off, and
                    ' empty otherwise.
                    StoreBasicFileSecurity(mstrPermissionTable, AssignedServerName, sharename, foldername, folderpath, strObjectSIDValue, permissionStringBuilder.ToString(), strInherited, strApplyTo, strAccountTypeSIDValue, strAccessType, strObjectSIDCSV, sbFileSecurityDescTemp.ToString(), strMemberCSV.ToString(), "", "", False, "")
                End If
            End If

        Catch ex As Exception
            ' After logging, this rule's row is dropped and ProcessFileAceList moves on to the
            ' next rule.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ProcessFileAceList")
        Finally
        End Try
    End Sub


#End Region

#Region "Member Ship Information"

    ''' <param name="objType">Group or User</param>
    ''' <param name="strObjectName">Samaccount name of group or user need to find the Membership information</param>
    ''' <param name="strServerName">DC name or server name based on the ObjectType</param>
    ''' <remarks></remarks>
    Public Function GetMemberShipInformation(ByVal objType As mGlob.ObjectType, ByVal strObjectName As String, ByVal strServerName As String) As List(Of String)
        ' Users go either to the local builtin-group lookup or to the DC; non-local groups go to
        ' the DC. Well-known SIDs and local groups get an empty list, as does any error thrown
        ' before a lookup result is assigned.
        Dim GetMemberShip As New List(Of String)
        Try
            ' The progress text uses mstrCurrentFolder, which holds the folder of the rule
            ' ProcessACE handled most recently, not necessarily the folder where strObjectName was
            ' found.
            ShowDetailedProgressTrack(mstrRootFolder, "Enumerating group membership from " & strObjectName & " in " & Path.GetFileName(mstrCurrentFolder) & " folder", "", False, True)

            If objType = mGlob.ObjectType.User Then
                'To check whether the name is Local or Domain 
                If (IslocalMachineuser(strObjectName) = True) Then
                    GetMemberShip = GetBultinGroupMembers(strServerName, strObjectName)
                Else

                    GetMemberShip = GetMembershipForUserFromDC(strObjectName)
                End If
            ElseIf objType = mGlob.ObjectType.Group Then
                ' Local groups skip the lookup, so their membership list stays empty.
                If Not IsLocalGroupForMembership(strObjectName) Then
                    GetMemberShip = GetMembershipForGroupFromDC(strObjectName)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMemberShipInformation")
        End Try

        Return GetMemberShip
    End Function
#End Region

End Class
