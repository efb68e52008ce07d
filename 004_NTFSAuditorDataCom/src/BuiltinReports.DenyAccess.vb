' Scans shared folders and their sub-folders and records the Deny entries in each folder's access
' control list as report rows. VulnerabiltiesSharesForEffectiveAccess walks the list of shares and
' loads per-share options into class fields. SetInformationForEffectiveAccessFolders resolves the
' domain controller and builds the folder list. GetFolderObjectPermissionsForDenyAccess stores
' each folder's properties. GetDenyAccessSidDetails turns each Deny rule into one or more rows,
' and may expand groups into their members through a cache table. The class fields carry the
' current server, domain, member list and a stop flag between these methods, so they must run in
' this order.
Imports NTFSSecurityManagementSuiteCommon
Imports System.IO
Imports System.Security.Principal
Imports System.Text
Imports System.Security.AccessControl
Partial Public Class BuiltinReports
    ''' <summary>
    ''' Domain controller name handed to AccountObjectStatus when default credentials are not in
    ''' use; it is cleared whenever the server or the domain being scanned changes.
    ''' </summary>
    Dim strDomainController As String
    ''' <summary>
    ''' Stop flag for the scan: it is set once txtdirectoryAccount holds non-blank text. The share
    ''' loop then exits, and the folder loops return early.
    ''' </summary>
    Dim blnAssignedDomainController As Boolean
    ''' <summary>
    ''' Holds the members of the group behind the current Deny rule; it is cleared at the start of
    ''' each folder and after each rule so that members never carry over to the next rule.
    ''' </summary>
    Dim myArrayList As List(Of Object)
    ''' <summary>
    ''' Receives the account name just before GetMemberInformation runs, so that the account being
    ''' expanded is available in a class field during that call.
    ''' </summary>
    Dim strValidatedAccountName As String
    ''' <summary>
    ''' Cache of group membership rows keyed by ServerName and UserName; its columns are created on
    ''' first use in GetDenyAccessSidDetails.
    ''' </summary>
    Dim dtSidHT As DataTable
    Dim colDenylist As DataColumn
    ''' <summary>
    ''' Root folder of the share being processed; the sub-folder loops compare against it so that
    ''' the root is not scanned twice.
    ''' </summary>
    Dim strEffectiveAccessFolderPath As String
    Dim strDenyAccessFolderPath As String
    Dim strMyTargetTable As String
    ''' <summary>
    ''' Name of the table that receives the per-rule ACE rows; it is set from the second table name
    ''' passed to VulnerabiltiesSharesForEffectiveAccess.
    ''' </summary>
    Dim strMyTargetTable2 As String
    ''' <summary>
    ''' Text box whose text is checked before each sub-folder and at the start of each folder's rule
    ''' scan; any non-blank text stops the scan.
    ''' </summary>
    Dim txtdirectoryAccount As System.Windows.Forms.TextBox
    Dim isValidatorDefaultCredentialsSupplied As Boolean
    ''' <summary>
    ''' Filter handed to GetChildRelations each time a share is started.
    ''' </summary>
    Dim strMemberFilterString As String
    ''' <summary>
    ''' Account names whose Deny rules are reported; when the dictionary is empty, every Deny rule
    ''' is reported. It is refreshed for each share.
    ''' </summary>
    Dim objDescendentMemberHT As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Reads the ACL and owner of one folder, stores its folder row, and then hands the folder to
    ''' GetDenyAccessSidDetails. On failure it stores an error row that carries the exception text
    ''' when error details are enabled. strStartPath receives the server name from
    ''' SetInformationForEffectiveAccessFolders.
    ''' </summary>
    Private Sub GetFolderObjectPermissionsForDenyAccess(ByVal strStartPath As String, ByVal strValidatePath As String, ByVal IncludeSubDirectory As Boolean,
                                                ByVal strDomainName As String)
        Dim objDirectorySecuritys As DirectorySecurity = Nothing
        Dim objAuthorizationRuleCollections As AuthorizationRuleCollection = Nothing
        Dim strServerSharePath As String = String.Empty
        Dim strshareName As String = String.Empty
        Dim strsharedfolder As String = String.Empty
        Dim strAccountName As String = String.Empty
        Dim strAccountStatus As String = String.Empty
        Dim strAccountDomain As String = String.Empty
        Dim strObjectType As String = String.Empty
        Dim strPermission As String = String.Empty
        Dim strExecutableFileStatus As String = String.Empty
        Dim strFileAuditStatus As String = String.Empty

        Try
            ' Path.GetFileName keeps only the text after the last separator, so a value ending in
            ' \docs becomes docs.
            strshareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strshareName = System.IO.Path.GetFileName(strshareName)

            ' The remaining-path text filled in here is used only by the error row, where it takes
            ' the same slot as the container path in the normal ACE rows.
            Call GetRemainingPath(strValidatePath, strFileAuditStatus)
            ' When the folder is the share root itself, the share UNC path is used directly;
            ' otherwise the path is rebuilt from the folder's own UNC path with a leading double
            ' backslash.
            If String.Equals(strShareUNCPath, strValidatePath) Then
                strServerSharePath = strShareUNCPath
                strsharedfolder = GetShareFolderNameFromUNCPath(strValidatePath)
                strsharedfolder = System.IO.Path.GetFileName(strsharedfolder)
            Else
                strServerSharePath = GetShareFolderNameFromUNCPath(strValidatePath)
                strServerSharePath = System.IO.Path.GetDirectoryName(strServerSharePath)
                strServerSharePath = "\\" & strServerSharePath
                strsharedfolder = GetShareFolderNameFromUNCPath(strValidatePath)
                strsharedfolder = System.IO.Path.GetFileName(strsharedfolder)
            End If
            ' Listing the sub-folders here forces an access failure on a folder to raise an
            ' exception early. The Catch block then records that failure as an error row. The
            ' listing result itself is discarded.
            If IncludeErrorDetails AndAlso Not File.Exists(strValidatePath) Then
                Dim f = IO.Directory.GetDirectories(strValidatePath)
            End If

            ' An unreadable or over-long path throws here, and the exception sends control to the
            ' error-row handling below.
            objDirectorySecuritys = Directory.GetAccessControl(strValidatePath)
            ' When ExcludeInheritance is set, only explicit rules are read here, as in
            ' GetDenyAccessSidDetails.
            If ExcludeInheritance Then
                objAuthorizationRuleCollections = objDirectorySecuritys.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                objAuthorizationRuleCollections = objDirectorySecuritys.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If

            ' strExecutableFileStatus is handed to GetFolderOwner with the folder's security
            ' descriptor and then passed unchanged to both the folder row and the Deny-rule scan.
            GetFolderOwner(objDirectorySecuritys, strStartPath, strExecutableFileStatus)
            ' In non-interactive runs, each scanned path is also written to the open output stream
            ' and to the status file as a progress trace.
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(strValidatePath)
                Me.WriteToStatusFile(ValidatorInfo, strValidatePath)
            End If
            ' Deny rules are gathered only when the folder row was accepted, that is, when
            ' StoreFolderProperties returns True.
            If StoreFolderProperties(MainTable, strStartPath, strshareName, strsharedfolder, strValidatePath, strExecutableFileStatus, "", "", False) Then
                GetDenyAccessSidDetails(strshareName, strsharedfolder, strValidatePath, strStartPath, strExecutableFileStatus, strDomainName)
            End If
            Exit Sub
        Catch exception As Exception
            Dim ExceptionMessage As String

            ExceptionMessage = String.Empty
            ' Visual Basic fills the Err object when an exception is caught, so Err.Description
            ' supplies the message text that is appended to the error rows.
            If Err.Number <> 0 Then
                ExceptionMessage = Err.Description
                Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForDenyAccess")
            End If
            If IncludeErrorDetails Then
                If (Not String.IsNullOrEmpty(ExceptionMessage)) Then
                    ' For the MS Access back end, the standard long-path message is shortened. The
                    ' share name and folder name are cut to 200 characters and the path to 170
                    ' characters before the message is appended. For example, a 250-character
                    ' share name keeps its first 200 characters.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        If ExceptionMessage = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                            ExceptionMessage = "The specified path, file name, or both are too long."
                        End If
                        If strshareName.Length >= 200 Then
                            strshareName = strshareName.Substring(0, 200)
                        End If
                        If strsharedfolder.Length >= 200 Then
                            strsharedfolder = strsharedfolder.Substring(0, 200)
                        End If
                        If strValidatePath.Length >= 170 Then
                            strValidatePath = strValidatePath.Substring(0, 170)
                        End If
                    End If

                    ' The final True marks this as an error row; the account, object type, status
                    ' and permission fields are still empty here because the Try block never fills
                    ' them.
                    StoreFolderProperties(MainTable, strStartPath, strshareName & " <" & ExceptionMessage & "> ", strsharedfolder & " <" & ExceptionMessage & "> ", strValidatePath & " <" & ExceptionMessage & "> ", strExecutableFileStatus, "", strAccountName, True)

                    StoreACEDetailsForSecurityVulnerabilities(strMyTargetTable2, strStartPath, strshareName & " <" & ExceptionMessage & "> ", strsharedfolder & " <" & ExceptionMessage & "> ", strValidatePath & " <" & ExceptionMessage & "> ", strAccountName, strObjectType, strAccountStatus, strAccountDomain, strPermission, "", "", "", "", "", "", strFileAuditStatus, True, "")
                End If
            End If
            ' Clearing Err prevents later Err.Number checks from seeing this already handled
            ' failure.
            Err.Clear()
        Finally
            objDirectorySecuritys = Nothing
            objAuthorizationRuleCollections = Nothing
            strServerSharePath = Nothing
            strsharedfolder = Nothing
            strObjectType = Nothing
            strAccountDomain = Nothing
            strAccountStatus = Nothing
            strAccountName = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Scans one folder's rules and writes a row for each Deny rule. Each row holds the account
    ''' name, its type (and, for domain users, the account status), the rights text, the inherited
    ''' flag, the apply-to scope and, if requested, one row per group member. Group members come
    ''' from the dtSidHT cache when the server and account pair is already there; otherwise
    ''' GetMemberInformation is called. Any exception ends the scan of the remaining rules for this
    ''' folder and is logged.
    ''' </summary>
    Private Sub GetDenyAccessSidDetails(ByRef strshareName As String, ByRef strsharedfolder As String, ByRef strValidatePath As String, ByRef strStartPath As String, ByRef strExecutableFileStatus As String, ByRef strDomainName As String)

        Dim objFileSystemAccessRule As FileSystemAccessRule
        Dim strFileSystemRights As String = String.Empty
        Dim blnIsPermissionNamefound As Boolean = False
        Dim objDirectorySecuritys As DirectorySecurity = Nothing
        Dim objAuthorizationRuleCollections As AuthorizationRuleCollection = Nothing
        Dim objAccountObjectStatus As AccountObjectStatus = Nothing
        Dim objAccount As Object = Nothing
        Dim objdomainName As Object = Nothing
        Dim objContext As Object = Nothing
        Dim blnDomainControllerFound As Boolean
        Dim objOptions As Object = Nothing
        Dim blnDomainAssigned As Boolean = False
        Dim objAccountName As Object = Nothing
        Dim strActualAccountName As String = String.Empty
        Dim strActualDomainName As String = String.Empty
        Dim strApplyTo As String = String.Empty
        Dim strObjectType As String = String.Empty
        Dim strPermission As String = String.Empty
        Dim strOldPermission As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim objObjectType As NTFSSecurityManagementSuiteCommon.mGlob.ObjectType = Nothing
        Dim strInheritFrom As String = String.Empty
        Dim strIsInheritedFrom As String = String.Empty
        Dim blnIsRowExist As Boolean = False
        Dim drMemberdetails() As DataRow = Nothing
        Dim strMemberString As String
        Dim mystringbuilder1 As StringBuilder
        Dim mystringbuilder2 As New StringBuilder()
        Dim mystringbuilder3 As New StringBuilder()
        Dim strPermissionallegibility As String = String.Empty
        Dim strContainerPath As String = String.Empty
        Dim strTrusteeName As String = String.Empty
        Dim strDistinguishednameMember As String = String.Empty
        Dim strSubMemberType As String = String.Empty
        Dim strSubGroupMember As String = String.Empty

        ' The shared member list is emptied before any rule is read, so that stale members from
        ' the previous folder cannot be written against this folder's rules.
        myArrayList.Clear()
        Try
            strServerName = GetServerNameFromUNCPath(strValidatePath)
            ' AssignedServerName is also what VulnerabiltiesSharesForEffectiveAccess compares
            ' against to decide whether the cached domain settings must be reset, and it fills the
            ' server column of every row stored below.
            AssignedServerName = strServerName
            strDenyAccessFolderPath = strValidatePath
            objDirectorySecuritys = Directory.GetAccessControl(strValidatePath)
            ' Non-blank text here sets the stop flag, which ends the share and folder loops once
            ' control returns to them.
            If (Not String.IsNullOrEmpty(txtdirectoryAccount.Text.Trim())) Then
                blnAssignedDomainController = True
            End If
            GetRemainingPath(strValidatePath, strContainerPath)
            ' Inherited rules are read here only when ExcludeInheritance is off, as in the caller.
            objAuthorizationRuleCollections = objDirectorySecuritys.GetAccessRules(True, Not ExcludeInheritance, GetType(SecurityIdentifier))
            strShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strShareFolderName = System.IO.Path.GetFileName(strShareFolderName)
            For Each objFileSystemAccessRule In objAuthorizationRuleCollections
                Dim strtemp As String = ""
                ' The type text that comes back in strActualDomainName (User, Group, Alias, Well
                ' Known Sid or another value) drives the object type, the status lookup and the
                ' member expansion below. The value returned in strtemp is discarded.
                TranslateAccountSid(objFileSystemAccessRule.IdentityReference, strServerName, strActualAccountName, strActualDomainName, strtemp)
                ' Only Deny rules produce rows; Allow rules are passed over.
                If objFileSystemAccessRule.AccessControlType = AccessControlType.Deny Then
                    strPermission = DENY_ONLY
                    blnIsPermissionNamefound = False
                    ' When the rights map to named permissions, blnIsPermissionNamefound comes
                    ' back True and strOldPermission holds those names separated by #; the flag is
                    ' reset first so that a previous rule's result does not leak in.
                    strFileSystemRights = InterpretAccessMaskBasicRights(objFileSystemAccessRule.FileSystemRights, blnIsPermissionNamefound, strOldPermission)
                    strApplyTo = GetApplyTo(objFileSystemAccessRule.InheritanceFlags, objFileSystemAccessRule.PropagationFlags, strValidatePath)
                    If objFileSystemAccessRule.IsInherited = True Then
                        strIsInheritedFrom = YES
                    Else
                        strIsInheritedFrom = NO
                    End If

                    ' Alias and Group both map to the Group object type, which is the type used
                    ' for the membership lookup.
                    If strActualDomainName = "Alias" Or strActualDomainName = "Group" Then
                        strObjectType = "Group"
                        objObjectType = mGlob.ObjectType.Group
                    ElseIf strActualDomainName = "User" Then
                        strObjectType = "User"
                        objObjectType = mGlob.ObjectType.User
                    ElseIf strActualDomainName = "Well Known Sid" Then
                        strObjectType = "Well Known Sid"
                        objObjectType = mGlob.ObjectType.WellKnownSid
                    Else
                        strObjectType = strActualDomainName
                    End If
                    ' For user accounts, the domain controller is resolved again for each rule
                    ' whenever a domain name was given. An empty result is logged as a warning,
                    ' and the account status is skipped unless a controller is already assigned.
                    If strActualDomainName = "User" Then
                        If (Not String.IsNullOrEmpty(strDomainName)) Then
                            AssignedDomainController = GetDomainController(strDomainName, objdomainName, objContext, blnDomainControllerFound,
                                                               objOptions, blnDomainAssigned, objAccount, objAccountName)
                            If AssignedDomainController = String.Empty Then
                                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "VulnerabilitiesACEListForDenyAccess")
                            End If
                        End If
                        If (Not String.IsNullOrEmpty(AssignedDomainController)) Then
                            Call GetUserADsPath(strActualAccountName, strTrusteeName)

                            If (Not String.IsNullOrEmpty(strTrusteeName)) Then
                                ' With default credentials, the status object gets empty server
                                ' and user values; otherwise it uses the stored controller and
                                ' user name.
                                If isValidatorDefaultCredentialsSupplied Then
                                    objAccountObjectStatus = New AccountObjectStatus(strTrusteeName, "", "", False, Nothing, Nothing)
                                Else
                                    objAccountObjectStatus = New AccountObjectStatus(strTrusteeName, strDomainController, strUserName, False, Nothing, Nothing)
                                End If
                                strObjectType = objAccountObjectStatus.GetAccountStatus(False, 0)
                                ' The status text is wrapped in parentheses after the type, for
                                ' example status text S gives User (S), and an empty status gives
                                ' User (Active).
                                If (Not String.IsNullOrEmpty(strObjectType)) Then
                                    strObjectType = strActualDomainName & " (" & strObjectType & ")"
                                Else
                                    strObjectType = strActualDomainName & " (Active)"
                                End If
                            End If

                        End If


                    End If
                    ' Member expansion applies only to Group and Alias accounts that resolved to a
                    ' known name, and only when IncludeMember is on.
                    If Me.IncludeMember And Not strActualAccountName = UNKNOWN_ACCOUNT Then
                        If strActualDomainName = "Group" Or strActualDomainName = "Alias" Then
                            ' Each column is added only if missing, so repeated calls leave the
                            ' cache schema unchanged. Because the columns are added in the order
                            ' ServerName, UserName, Members, MemberType, SubGroupMembers, indices
                            ' 2, 3 and 4 read below are Members, MemberType and SubGroupMembers.
                            If (Not dtSidHT.Columns.Contains("ServerName")) Then
                                colDenylist = New DataColumn()
                                colDenylist.ColumnName = "ServerName"
                                colDenylist.DataType = System.Type.GetType("System.String")
                                dtSidHT.Columns.Add(colDenylist)

                            End If
                            If (Not dtSidHT.Columns.Contains("UserName")) Then
                                colDenylist = New DataColumn()
                                colDenylist.ColumnName = "UserName"
                                colDenylist.DataType = System.Type.GetType("System.String")
                                dtSidHT.Columns.Add(colDenylist)

                            End If
                            If (Not dtSidHT.Columns.Contains("Members")) Then
                                colDenylist = New DataColumn()
                                colDenylist.ColumnName = "Members"
                                colDenylist.DataType = System.Type.GetType("System.String")
                                dtSidHT.Columns.Add(colDenylist)

                            End If
                            If (Not dtSidHT.Columns.Contains("MemberType")) Then
                                colDenylist = New DataColumn()
                                colDenylist.ColumnName = "MemberType"
                                colDenylist.DataType = System.Type.GetType("System.String")
                                dtSidHT.Columns.Add(colDenylist)

                            End If
                            If (Not dtSidHT.Columns.Contains("SubGroupMembers")) Then
                                colDenylist = New DataColumn()
                                colDenylist.ColumnName = "SubGroupMembers"
                                colDenylist.DataType = System.Type.GetType("System.String")
                                dtSidHT.Columns.Add(colDenylist)

                            End If
                            If dtSidHT.Rows.Count > 0 Then

                                ' Single quotes are doubled for the DataTable filter syntax, so an
                                ' account named O'Neil becomes O''Neil inside the filter.
                                strMemberString = "ServerName ='" & Replace(strServerName, "'", "''") & "' And " & " UserName = '" & Replace(strActualAccountName, "'", "''") & "'"

                                drMemberdetails = dtSidHT.Select(strMemberString)

                                If drMemberdetails.Length > 0 Then
                                    blnIsRowExist = True
                                Else
                                    blnIsRowExist = False
                                End If

                            End If
                            ' A cache hit replays the stored member rows through
                            ' WriteGroupMembersToList instead of querying the directory again.
                            If blnIsRowExist Then
                                Dim i As Integer
                                For i = 0 To (drMemberdetails.Length - 1)
                                    WriteGroupMembersToList(CStr(drMemberdetails(i).Item(2)), CStr(drMemberdetails(i).Item(3)), CStr(drMemberdetails(i).Item(4)))
                                Next

                            Else

                                strValidatedAccountName = strActualAccountName
                                ' The list is cleared right before the directory lookup, so the
                                ' members read further down come only from this account.
                                myArrayList.Clear()
                                Call GetMemberInformation(objObjectType, strActualAccountName, AssignedServerName)
                            End If

                        End If
                    End If

                    If Not Me.IncludeMember Then

                        mystringbuilder3.Clear()
                        mystringbuilder3.Append("Option not selected")
                    End If


                    ' An unknown account reports its own name text as the object type.
                    If String.Equals(strActualAccountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                        strObjectType = strActualAccountName
                    End If
                    mystringbuilder1 = New StringBuilder()

                    ' The rights text is built with one entry per line, each followed by a space.
                    ' For example, strOldPermission Read#Write# splits into Read, Write and an
                    ' empty item; the empty item is skipped, which gives two lines. The stored
                    ' rows take this untrimmed text, while strPermissionallegibility holds a
                    ' trimmed copy.
                    If Not blnIsPermissionNamefound Then

                        If (Not String.IsNullOrEmpty(mystringbuilder1.ToString())) Then

                            mystringbuilder1.Append(strFileSystemRights).Append(" ").Append(vbNewLine)
                        Else
                            mystringbuilder1.Append(strFileSystemRights).Append(" ").Append(vbNewLine)
                        End If
                    Else

                        Dim strOldPermission1 As String() = Split(strOldPermission, "#")
                        Dim i1 As String
                        For Each i1 In strOldPermission1
                            If Not String.IsNullOrEmpty(i1) Then

                                If (Not String.IsNullOrEmpty(mystringbuilder1.ToString())) Then

                                    mystringbuilder1.Append(i1).Append(" ").Append(vbNewLine)
                                Else
                                    mystringbuilder1.Append(i1).Append(" ").Append(vbNewLine)
                                End If

                            End If

                        Next
                    End If
                    strPermissionallegibility = mystringbuilder1.ToString()
                    strPermissionallegibility = strPermissionallegibility.Trim()
                    ' When the descendant dictionary has keys, a rule is stored only if its
                    ' account matches a key, ignoring case. It is stored at most once because of
                    ' the Exit For. With keys {Sales}, the account sales is stored and the account
                    ' HR is not. An empty dictionary stores every Deny rule.
                    If objDescendentMemberHT.Count > 0 Then
                        For Each objDistinguishedname In objDescendentMemberHT.Keys
                            If String.Equals(objDistinguishedname, strActualAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                                If IncludeMember Then
                                    If myArrayList.Count > 0 Then
                                        ' Each member of the expanded group yields its own row
                                        ' carrying the member name, type and sub-group; with no
                                        ' members, one row with empty member fields is written.
                                        For Each objMember In myArrayList

                                            strDistinguishednameMember = objMember.Members
                                            strSubMemberType = objMember.Type
                                            strSubGroupMember = objMember.SubGroup
                                            StoreACEDetailsForSecurityVulnerabilities(strMyTargetTable2, AssignedServerName, strShareFolderName, strsharedfolder, strValidatePath, strActualAccountName, mystringbuilder1.ToString(), strIsInheritedFrom, strApplyTo, strObjectType, strPermission, strInheritFrom, mystringbuilder2.ToString(), strDistinguishednameMember.ToString(), strSubMemberType.ToString(), strSubGroupMember.ToString(), strContainerPath, False, "")
                                        Next
                                    Else
                                        StoreACEDetailsForSecurityVulnerabilities(strMyTargetTable2, AssignedServerName, strShareFolderName, strsharedfolder, strValidatePath, strActualAccountName, mystringbuilder1.ToString(), strIsInheritedFrom, strApplyTo, strObjectType, strPermission, strInheritFrom, mystringbuilder2.ToString(), strDistinguishednameMember.ToString(), strSubMemberType.ToString(), strSubGroupMember.ToString(), strContainerPath, False, "")
                                    End If

                                Else
                                    StoreACEDetailsForSecurityVulnerabilities(strMyTargetTable2, AssignedServerName, strShareFolderName, strsharedfolder, strValidatePath, strActualAccountName, mystringbuilder1.ToString(), strIsInheritedFrom, strApplyTo, strObjectType, strPermission, strInheritFrom, mystringbuilder2.ToString(), strDistinguishednameMember.ToString(), strSubMemberType.ToString(), strSubGroupMember.ToString(), strContainerPath, False, "")

                                End If
                                Exit For
                            End If
                        Next
                    Else
                        If IncludeMember Then
                            If myArrayList.Count > 0 Then
                                For Each objMember In myArrayList
                                    strDistinguishednameMember = objMember.Members
                                    strSubMemberType = objMember.Type
                                    strSubGroupMember = objMember.SubGroup
                                    StoreACEDetailsForSecurityVulnerabilities(strMyTargetTable2, AssignedServerName, strShareFolderName, strsharedfolder, strValidatePath, strActualAccountName, mystringbuilder1.ToString(), strIsInheritedFrom, strApplyTo, strObjectType, strPermission, strInheritFrom, mystringbuilder2.ToString(), strDistinguishednameMember.ToString(), strSubMemberType.ToString(), strSubGroupMember.ToString(), strContainerPath, False, "")

                                Next
                            Else
                                StoreACEDetailsForSecurityVulnerabilities(strMyTargetTable2, AssignedServerName, strShareFolderName, strsharedfolder, strValidatePath, strActualAccountName, mystringbuilder1.ToString(), strIsInheritedFrom, strApplyTo, strObjectType, strPermission, strInheritFrom, mystringbuilder2.ToString(), strDistinguishednameMember.ToString(), strSubMemberType.ToString(), strSubGroupMember.ToString(), strContainerPath, False, "")

                            End If
                        Else
                            StoreACEDetailsForSecurityVulnerabilities(strMyTargetTable2, AssignedServerName, strShareFolderName, strsharedfolder, strValidatePath, strActualAccountName, mystringbuilder1.ToString(), strIsInheritedFrom, strApplyTo, strObjectType, strPermission, strInheritFrom, mystringbuilder2.ToString(), strDistinguishednameMember.ToString(), strSubMemberType.ToString(), strSubGroupMember.ToString(), strContainerPath, False, "")
                        End If
                    End If

                    ' The member list and member fields are reset so that the next Deny rule
                    ' starts without the previous group's members.
                    myArrayList.Clear()
                    strDistinguishednameMember = String.Empty
                    strSubMemberType = String.Empty
                    strSubGroupMember = String.Empty

                End If
            Next

            Exit Sub
        Catch exception As Exception

            ' A failure on any rule stops the loop for this folder; the rules already stored stay
            ' in the table.
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesACEListForDenyAccess")

        Finally
            objDirectorySecuritys = Nothing
            objAuthorizationRuleCollections = Nothing
            strActualDomainName = Nothing
            strActualAccountName = Nothing
            strServerName = Nothing
            strOldPermission = Nothing
            strFileSystemRights = Nothing
            strDistinguishednameMember = Nothing
            strSubMemberType = Nothing
            strSubGroupMember = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' The loop index runs from 0 to one less than the array's upper bound. For an array with upper
    ''' bound 3, it visits indices 0, 1 and 2.
    ''' </summary>
    Public Sub VulnerabiltiesSharesForEffectiveAccess(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object,
                                                      ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object,
                                                      ByVal varEnumIncludeUptoList() As Object, ByVal varEnumIncludeOnlyonList() As Object, ByVal varEnumIncludeAfterList() As Object, ByVal varEnumIncludeLeafList() As Object)

        '******************************************************************** 
        'Procedure Name	: VulnerabiltiesSharesForEffectiveAccess()
        'Inputs         :  varShareFoldersList() As Object,varEnumShareFolderslevel() As Object,varSubFolderlevelList() As Object,strTableName1 As String,
        '                  strTableName2 As String,blnHideIdenticalPermissons As Boolean,varShareDomainList() As Object,
        '                  varEnumIncludeUptoList() As Object, varEnumIncludeOnlyonList() As Object, varEnumIncludeAfterList() As Object, varEnumIncludeLeafList() As Object
        'Action         : Finds VulnerabiltiesSharesForEffectiveAccess
        'Returns        : Nothing
        'Discription    : Finds effective access information of the file and folder ,gets shares . Then objects with specified sub-folder level .
        '*********************************************************************
        Dim strServerNameList As String = String.Empty

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            strMyTargetTable = strTableName1
            strMyTargetTable2 = strTableName2
            ' The shared DatabaseName field is set to a fixed file name before any rows are
            ' stored.
            DatabaseName = "NTFSSASV.ark"
            Dim count As Integer

            For count = 0 To (varShareFoldersList.GetUpperBound(0) - 1)
                ' Once the stop flag is set, the remaining shares are skipped.
                If Not blnAssignedDomainController Then
                    strServerNameList = GetServerNameFromUNCPath(CType(varShareFoldersList(count), String))
                    ' When the server changes, String.Compare (case-sensitive) finds a difference
                    ' and the cached controller, server, domain and user values are cleared. This
                    ' lets the next folder resolve them again.
                    If String.Compare(strServerNameList, AssignedServerName) <> 0 Then
                        AssignedDomainController = String.Empty
                        AssignedServerName = String.Empty
                        AssignedDomainName = String.Empty
                        strDomainController = String.Empty
                        strUserName = String.Empty
                    End If

                    ' The per-share range options are copied into class fields, which
                    ' SetInformationForEffectiveAccessFolders reads to choose how sub-folders are
                    ' collected.
                    IncludeUpto = CBool(varEnumIncludeUptoList(count))
                    IncludeAfter = CBool(varEnumIncludeAfterList(count))
                    IncludeLeaf = CBool(varEnumIncludeLeafList(count))
                    IncludeOnlyon = CBool(varEnumIncludeOnlyonList(count))
                    Subfolderlevel = CInt(varSubFolderlevelList(count))
                    objDescendentMemberHT = GetChildRelations(strMemberFilterString)

                    ' The share-level flag becomes IncludeSubFolders and the sub-folder level is
                    ' passed as a Long.
                    SetInformationForEffectiveAccessFolders(strServerNameList, CType(varShareFoldersList(count), String), CBool(varEnumShareFolderslevel(count)), CLng(varSubFolderlevelList(count)), blnHideIdenticalPermissons, CType(varShareDomainList(count), String))
                Else
                    Exit For
                End If
            Next


        Catch exception As Exception

            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabiltiesSharesForEffectiveAccess")

        End Try
    End Sub

    ''' <summary>
    ''' IncludeSubFolders with level 0 and no leaf option traverses the whole tree. A non-zero level
    ''' or the leaf option collects folders by level. Any other combination scans only the root.
    ''' strList is created empty for each call, so with no range option set, only the root is
    ''' processed.
    ''' </summary>
    Private Sub SetInformationForEffectiveAccessFolders(ByVal strServerNameList As String, ByVal strValidatingPath As String, ByVal IncludeSubFolders As Boolean, ByVal lngSubFolderLevel As Long, ByVal blnHideIdenticalPermissions As Boolean, ByVal strDomainName As String)

        '******************************************************************** 
        'Procedure Name	: SetInformationForEffectiveAccessFolders
        'Inputs         : strServerNameList,strValidatingPath,IncludeSubFolders,lngSubFolderLevel,blnHideIdenticalPermissions,strDomainName As String
        'Action         : Gets permissions of the folder 
        'Returns        : Nothing
        'Discription    : Assigns values to the variables .
        '*********************************************************************
        Dim blnDomainAssigned As Boolean = False
        Dim blnDomainControllerFound As Boolean
        Dim blnDomainNameSame As Boolean = False
        Dim objContext As Object = Nothing
        Dim objOptions As Object = Nothing
        Dim objAccount As Object = Nothing
        Dim strList As New List(Of String)
        Dim objDomainName As Object = Nothing
        Dim objAccountName As Object = Nothing
        Dim strEachList As String

        Try
            strEffectiveAccessFolderPath = strValidatingPath
            ' A domain that matches the previous one, ignoring case, skips the controller lookup
            ' and keeps the controller that was already assigned. For example, corp followed by
            ' CORP is not looked up again.
            If Not String.IsNullOrEmpty(AssignedDomainName) Then
                If (String.Equals(strDomainName, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase)) Then
                    blnDomainNameSame = True
                End If
            End If
            AssignedDomainName = strDomainName
            ' The controller and user name used for status lookups are cleared for each share,
            ' even when the domain is unchanged.
            strDomainController = String.Empty
            strUserName = String.Empty
            If (Not String.IsNullOrEmpty(strDomainName) AndAlso Not blnDomainNameSame) Then
                AssignedDomainController = GetDomainController(strDomainName, objDomainName, objContext, blnDomainControllerFound,
                                                objOptions, blnDomainAssigned, objAccount, objAccountName)
                If AssignedDomainController = String.Empty Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetVulnerabilitiesSubFolderForEffectiveAccess")
                End If
            End If

            Call ShowDetailedProgressTrack(strEffectiveAccessFolderPath, strEffectiveAccessFolderPath, "", False, False)
            ' The root folder is always scanned first, before any sub-folder list is built.
            Call GetFolderObjectPermissionsForDenyAccess(strServerNameList, strEffectiveAccessFolderPath, blnHideIdenticalPermissions, strDomainName)
            If IncludeFile Then
                If IncludeSubFolders And lngSubFolderLevel = 0 And IncludeLeaf = False Then
                    ' This variant of the traversal is used when files are included; the resulting
                    ' list may contain the root path, which the equality check below skips.
                    Call TraverseDirectoryWithFileForVulnerabilities(IncludeSubFolders, strEffectiveAccessFolderPath, strList)
                    For Each strEachList In strList
                        ' The stop check runs before each listed path; once text is present, the
                        ' stop flag is set and the method returns without scanning the remaining
                        ' paths.
                        If (Not String.IsNullOrEmpty(txtdirectoryAccount.Text.Trim())) Then
                            blnAssignedDomainController = True
                            Exit Sub
                        End If
                        Call ShowDetailedProgressTrack(strEffectiveAccessFolderPath, strEachList, "", False, False)
                        If Not String.Equals(strEachList, strEffectiveAccessFolderPath) Then
                            Call GetFolderObjectPermissionsForDenyAccess(strServerNameList, strEachList, blnHideIdenticalPermissions, strDomainName)
                        End If
                    Next

                ElseIf lngSubFolderLevel <> 0 Or IncludeLeaf = True Then
                    ' Only one range option is applied, checked in the order Upto, Onlyon, After,
                    ' Leaf; the first one that is set wins.
                    If IncludeUpto Then
                        Call ProcessSVFoldersUptoNLevels(strValidatingPath, 0, strList)
                    ElseIf IncludeOnlyon Then
                        Call ProcessSVFoldersOnlyNLevels(strValidatingPath, 0, strList)
                    ElseIf IncludeAfter Then
                        Call ProcessSVFolderAfterNLevles(strValidatingPath, 0, strList)
                    ElseIf IncludeLeaf Then
                        Call ProcessSVFolderLeafNLevels(strValidatingPath, strList)
                    End If
                    For Each strEachList In strList
                        If (Not String.IsNullOrEmpty(txtdirectoryAccount.Text.Trim())) Then
                            blnAssignedDomainController = True
                            Exit Sub
                        End If
                        Call ShowDetailedProgressTrack(strEffectiveAccessFolderPath, strEachList, "", False, False)
                        If Not String.Equals(strEachList, strEffectiveAccessFolderPath) Then
                            Call GetFolderObjectPermissionsForDenyAccess(strServerNameList, strEachList, blnHideIdenticalPermissions, strDomainName)
                        End If
                    Next

                End If
            Else
                If IncludeSubFolders And lngSubFolderLevel = 0 And IncludeLeaf = False Then
                    ' Without files, the folder-only traversal builds the list; the loop then
                    ' skips the root, which was already scanned above.
                    Call TraverseDirectoryForVulnerabilities(IncludeSubFolders, strEffectiveAccessFolderPath, strList)
                    For Each strEachList In strList
                        If (Not String.IsNullOrEmpty(txtdirectoryAccount.Text.Trim())) Then
                            blnAssignedDomainController = True
                            Exit Sub
                        End If

                        Call ShowDetailedProgressTrack(strEffectiveAccessFolderPath, strEachList, "", False, False)
                        If Not String.Equals(strEachList, strEffectiveAccessFolderPath) Then
                            Call GetFolderObjectPermissionsForDenyAccess(strServerNameList, strEachList, blnHideIdenticalPermissions, strDomainName)
                        End If
                    Next
                ElseIf lngSubFolderLevel <> 0 Or IncludeLeaf = True Then
                    ' Same range selection as in the file branch above: Upto, Onlyon, After, then
                    ' Leaf.
                    If IncludeUpto Then
                        Call ProcessSVFoldersUptoNLevels(strValidatingPath, 0, strList)
                    ElseIf IncludeOnlyon Then
                        Call ProcessSVFoldersOnlyNLevels(strValidatingPath, 0, strList)
                    ElseIf IncludeAfter Then
                        Call ProcessSVFolderAfterNLevles(strValidatingPath, 0, strList)
                    ElseIf IncludeLeaf Then
                        Call ProcessSVFolderLeafNLevels(strValidatingPath, strList)
                    End If

                    For Each strEachList In strList
                        If (Not String.IsNullOrEmpty(txtdirectoryAccount.Text.Trim())) Then
                            blnAssignedDomainController = True
                            Exit Sub
                        End If
                        Call ShowDetailedProgressTrack(strEffectiveAccessFolderPath, strEachList, "", False, False)
                        If Not String.Equals(strEachList, strEffectiveAccessFolderPath) Then
                            Call GetFolderObjectPermissionsForDenyAccess(strServerNameList, strEachList, blnHideIdenticalPermissions, strDomainName)
                        End If
                    Next
                End If
            End If
            Exit Sub
        Catch exception As Exception
            ' An access-denied error is logged with a fixed access-denied message instead of the
            ' exception text.
            If TypeOf exception Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetVulnerabilitiesSubFolderForEffectiveAccess")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetVulnerabilitiesSubFolderForEffectiveAccess")
            End If

        Finally

        End Try
    End Sub

End Class
