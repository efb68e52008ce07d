' Turns file-system access masks into the permission labels used in reports, scans shared folders
' for a built-in report, and writes permission rows to the report database. The Interpret
' functions pass a mask through GetAceRights and then through GetBasicCategory or
' GetBasicCategorySpecial. Those two match the resulting '#'-terminated right list against fixed
' lists and flag any other list as special. SearchSharedFolderPermissions records the result table
' names in instance fields, then hands each share folder, or the folders chosen by sub-folder
' level, to the enumerators. The other methods store one object's rows, insert one permission row
' into an Access file or SQL Server database, or resolve filter accounts to SIDs and route them to
' the user, group or well-known permission search. Every method except
' SearchSharedFolderPermissions catches its own exceptions and logs them through WriteToLog.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Gets the basic permission label for a mask: GetAceRights turns the mask into a right list
    ''' and GetBasicCategory matches it. When nothing matches, the label is empty, blnIsSpecial is
    ''' True and SpecialPermissions holds the raw list. On an exception the empty string is
    ''' returned, and the ByRef arguments keep whatever was set before the failure.
    ''' </summary>
    Private Function InterpretAccessMaskBasicRights(ByVal AccessMask As FileSystemRights, ByRef blnIsSpecial As Boolean, ByRef SpecialPermissions As String) As String

        Dim SpecialProperties As String = String.Empty
        Dim rights As String = String.Empty
        Try
            rights = String.Empty
            If String.IsNullOrEmpty(rights) Then
                ' The label comes from exact string matching, so GetAceRights must emit the same
                ' right names, in the same order and each followed by '#', as the lists tested in
                ' GetBasicCategory.
                rights = GetAceRights(AccessMask)
                rights = GetBasicCategory(rights, blnIsSpecial, SpecialPermissions)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMaskBasicRights")
        End Try
        Return rights
    End Function

    ''' <summary>
    ''' Follows the same steps as InterpretAccessMaskBasicRights but uses GetBasicCategorySpecial. A
    ''' match therefore comes back as one or more '#'-terminated labels, with read plus write as two
    ''' labels, instead of a single name.
    ''' </summary>
    Private Function InterpretAccessMaskBasicRights_Special(ByVal AccessMask As FileSystemRights, ByRef blnIsSpecial As Boolean, ByRef SpecialPermissions As String) As String

        Dim SpecialProperties As String = String.Empty
        Dim rights As String = String.Empty
        Try
            rights = String.Empty
            If String.IsNullOrEmpty(rights) Then
                rights = GetAceRights(AccessMask)
                rights = GetBasicCategorySpecial(rights, blnIsSpecial, SpecialPermissions)
                ' A special mask always yields an empty label here, so callers must read
                ' SpecialPermissions to get the raw right list.
                If blnIsSpecial Then
                    rights = String.Empty
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMaskBasicRights_Special")
        End Try

        Return rights
    End Function

    ''' <summary>
    ''' Runs the same steps as InterpretAccessMaskBasicRights and then clears the label whenever the
    ''' mask is flagged special. Callers get either one basic label or an empty string, together
    ''' with the flag.
    ''' </summary>
    Private Function InterpretAccessMaskBasicRightsForDefaultreports(ByVal AccessMask As FileSystemRights, ByRef blnIsSpecial As Boolean, ByRef SpecialPermissions As String) As String

        Dim SpecialProperties As String = String.Empty
        Dim rights As String = String.Empty
        Try
            rights = String.Empty
            If String.IsNullOrEmpty(rights) Then
                rights = GetAceRights(AccessMask)
                rights = GetBasicCategory(rights, blnIsSpecial, SpecialPermissions)
                If blnIsSpecial Then
                    rights = String.Empty
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InterpretAccessMaskBasicRightsForDefaultreports")
        End Try
        Return rights
    End Function

    ''' <summary>
    ''' Maps a '#'-terminated right list to one basic permission name. The literals are all
    ''' distinct, so at most one test can match, and the order of the tests does not change the
    ''' result. blnIsSpecial is reset first. SpecialPermissions is written only for an unmatched
    ''' list, so on a match it keeps the caller's value.
    ''' </summary>
    Public Function GetBasicCategory(ByVal strAceRight As String, ByRef blnIsSpecial As Boolean, ByRef SpecialPermissions As String) As String
        Dim strBasicPermission As String = String.Empty
        Try
            blnIsSpecial = False
            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                strBasicPermission = READ
            End If
            If String.Equals(strAceRight, "Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#", StringComparison.InvariantCultureIgnoreCase) Then
                strBasicPermission = WRITE
            End If
            ' This test and the Full Control test call String.Equals without a comparison type,
            ' which is ordinal. The list must therefore match in case as well as content; the
            ' other tests ignore case.
            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#") Then
                strBasicPermission = READ_AND_WRITE
            End If
            ' The read-and-write list with 'Traverse Folder / Execute File#' in front gives
            ' 'Read,Write and Execute'. The read list with the same prefix gives the List Folder
            ' Contents label tested next.
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                strBasicPermission = "Read,Write and Execute"
            End If
            ' The short forms 'Read and ExecuteM#' and 'ModifyM#' are accepted here alongside the
            ' full lists. GetBasicCategorySpecial does not accept them.
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(strAceRight, "Read and ExecuteM#", StringComparison.InvariantCultureIgnoreCase) Then
                strBasicPermission = "Read and Execute (List Folder Contents)"
            End If
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(strAceRight, "ModifyM#", StringComparison.InvariantCultureIgnoreCase) Then
                strBasicPermission = "Modify"
            End If
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#Take Ownership#") Then
                strBasicPermission = "Full Control"
            End If

            ' Any unmatched list is special, including an empty or Nothing one. For example, the
            ' Modify list with 'Change Permissions#' added matches no test, so the label stays
            ' empty and the whole list goes back through SpecialPermissions.
            If String.IsNullOrEmpty(strBasicPermission) Then
                blnIsSpecial = True
                SpecialPermissions = strAceRight
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetBasicCategory")
        End Try
        Return strBasicPermission
    End Function

    ''' <summary>
    ''' Uses the same lists as GetBasicCategory but builds the result in a StringBuilder, appending
    ''' '#' after each label. Whether the list is special is decided by whether anything was
    ''' appended, not by StrBasicPermission.
    ''' </summary>
    Public Function GetBasicCategorySpecial(ByVal strAceRight As String, ByRef blnIsSpecial As Boolean, ByRef SpecialPermissions As String) As String

        Dim Result As New StringBuilder
        Dim StrBasicPermission As String = String.Empty
        Dim Delimeter As String = "#"

        Try
            blnIsSpecial = False

            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                StrBasicPermission = READ
                Result.Append(StrBasicPermission).Append(Delimeter)
            End If
            If String.Equals(strAceRight, "Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#", StringComparison.InvariantCultureIgnoreCase) Then
                StrBasicPermission = WRITE
                Result.Append(StrBasicPermission).Append(Delimeter)
            End If
            ' The read-and-write list is split into two labels: the result is the READ value, '#',
            ' the WRITE value, '#'. StrBasicPermission is set to READ_AND_WRITE, but that value is
            ' never returned.
            If String.Equals(strAceRight, "List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#") Then
                StrBasicPermission = READ_AND_WRITE
                Result.Append(READ).Append(Delimeter).Append(WRITE).Append(Delimeter)
            End If
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                StrBasicPermission = "Read,Write and Execute"
                Result.Append(StrBasicPermission).Append(Delimeter)
            End If
            ' The short forms 'Read and ExecuteM#' and 'ModifyM#' are not tested in this method,
            ' so they come back as special here.
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                StrBasicPermission = "Read and Execute (List Folder Contents)"
                Result.Append(StrBasicPermission).Append(Delimeter)
            End If
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete#Read Permissions#", StringComparison.InvariantCultureIgnoreCase) Then
                StrBasicPermission = "Modify"
                Result.Append(StrBasicPermission).Append(Delimeter)
            End If
            If String.Equals(strAceRight, "Traverse Folder / Execute File#List Folder / Read Data#Read Attributes#Read Extended Attributes#Create Files / Write Data#Create Folders / Append Data#Write Attributes#Write Extended Attributes#Delete Subfolders and Files#Delete#Read Permissions#Change Permissions#Take Ownership#") Then
                StrBasicPermission = "Full Control"
                Result.Append(StrBasicPermission).Append(Delimeter)
            End If

            ' At most one test can match, so a result that is not special holds one or two labels,
            ' each ending in '#'.
            If String.IsNullOrEmpty(Result.ToString) Then
                blnIsSpecial = True
                SpecialPermissions = strAceRight
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetBasicCategorySpecial")

        End Try
        ' If an exception occurred, the text appended before it is returned and blnIsSpecial stays
        ' False.
        Return Result.ToString
    End Function

    ''' <summary>
    ''' The whole scan runs through Task.Factory.StartNew, so the caller's thread is free while
    ''' folders are enumerated. The lists are used as 015 and 019 pass them (one entry per share,
    ''' as the other collectors take them); of the level flags only item 0 is read.
    ''' </summary>
    Public Async Function SearchSharedFolderPermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object, Optional ByVal varEnumIncludeUptoList() As Object = Nothing, Optional ByVal varEnumIncludeOnlyonList() As Object = Nothing, Optional ByVal varEnumIncludeAfterList() As Object = Nothing, Optional ByVal varEnumIncludeLeafList() As Object = Nothing) As Task
        ' The lambda has no Try block, so an exception inside it faults the task and is rethrown
        ' to the caller at this Await.
        Await Task.Factory.StartNew(
            Sub()
                ' Each optional list is taken as passed; a list given as Nothing stays Nothing and
                ' is handed on in that form.
                Dim shareFoldersList As Object()
                If varShareFoldersList IsNot Nothing Then
                    shareFoldersList = varShareFoldersList
                Else
                    shareFoldersList = Nothing
                End If

                Dim EnumShareFolderslevel As Object
                If varEnumShareFolderslevel IsNot Nothing Then
                    ' When the level array is not Nothing, it must hold at least one item, or
                    ' reading item 0 throws inside the task.
                    EnumShareFolderslevel = varEnumShareFolderslevel(0)
                Else
                    EnumShareFolderslevel = Nothing
                End If

                Dim subFolderlevelList As Object()
                If varSubFolderlevelList IsNot Nothing Then
                    subFolderlevelList = varSubFolderlevelList
                Else
                    subFolderlevelList = Nothing
                End If

                Dim strShareList As Object


                Dim shareDomainList As Object()
                If varShareDomainList IsNot Nothing Then
                    shareDomainList = varShareDomainList
                Else
                    shareDomainList = Nothing
                End If

                Dim EnumIncludeUptoList As Object()
                If varEnumIncludeUptoList IsNot Nothing Then
                    EnumIncludeUptoList = varEnumIncludeUptoList
                Else
                    EnumIncludeUptoList = Nothing
                End If

                Dim EnumIncludeOnlyonList As Object()
                If varEnumIncludeOnlyonList IsNot Nothing Then
                    EnumIncludeOnlyonList = varEnumIncludeOnlyonList
                Else
                    EnumIncludeOnlyonList = Nothing
                End If

                Dim EnumIncludeAfterList As Object()
                If varEnumIncludeAfterList IsNot Nothing Then
                    EnumIncludeAfterList = varEnumIncludeAfterList
                Else
                    EnumIncludeAfterList = Nothing
                End If

                Dim EnumIncludeLeafList As Object()
                If varEnumIncludeLeafList IsNot Nothing Then
                    EnumIncludeLeafList = varEnumIncludeLeafList
                Else
                    EnumIncludeLeafList = Nothing
                End If
                Dim s As Int32 = -1
                ' mstrPermissionTable is the table used for the "Same as parent" rows written by
                ' SearchSharedFolderObjectPermission. It is a field, so every scan on this
                ' instance shares it.
                mstrPermissionTable = strTableName1
                ' These are instance fields as well, so a second scan started on the same instance
                ' before this one ends overwrites them.
                SearchResultTableName = strTableName2
                mblnHideIdenticalPermissions = blnHideIdenticalPermissons
                Dim enumerator1 As String = String.Empty

                ' With no share folders, nothing is scanned and only the fields above are set.
                If shareFoldersList IsNot Nothing Then
                    ' If the sub-folder level list is missing or empty, each share folder is
                    ' expanded one at a time. Otherwise GetParentFolderPath resolves the whole
                    ' list at once, and only then are the include filters and domain list used.
                    If subFolderlevelList Is Nothing OrElse subFolderlevelList.Count = 0 Then

                        ' Each item must be a String that is not Nothing. An item of another type
                        ' fails the cast, and Nothing fails at EndsWith; either way the task ends
                        ' with that exception.
                        For Each shareFolder As String In shareFoldersList
                            enumerator1 = shareFolder
                            ' Both arms of this Select run the same steps, so the level value does
                            ' not change how a share folder is expanded in this loop.
                            Select Case EnumShareFolderslevel
                                Case IncludeOnly
                                    Select Case shareFolder.EndsWith(EndsWithWildcardCharacter)
                                        Case True
                                            Dim varlevel As WildcardLevel = New WildcardLevel
                                            ' WildcardProcessing splits the entry into a base
                                            ' folder and its wildcard character.
                                            varlevel = WildcardProcessing(shareFolder, False)
                                            Select Case varlevel.WildcardChar
                                                Case EndsWithWildcardCharacter
                                                    ' Folders are gathered from varlevel.BaseFolder,
                                                    ' with the wildcard flag True, only when the
                                                    ' wildcard character equals both
                                                    ' EndsWithWildcardCharacter and Asterisk. Any other
                                                    ' wildcard character skips the entry.
                                                    If String.Equals(varlevel.WildcardChar, Asterisk) Then
                                                        Dim processedFolersList As String() = GetAllFoldersForIncludeUpto(enumerator1, True, varlevel.BaseFolder)
                                                        If Not processedFolersList Is Nothing Then
                                                            EnumerateFolders(strTableName1, strTableName2, CLng(0), CLng(0), processedFolersList, True)
                                                        End If
                                                    End If
                                            End Select
                                        Case False
                                            ' Without a trailing wildcard, the entry itself is
                                            ' expanded with the flag False. A Nothing result skips
                                            ' the entry, and the loop moves on to the next share
                                            ' folder.
                                            Dim processedFolersList As String() = GetAllFoldersForIncludeUpto(enumerator1, False)
                                            If Not processedFolersList Is Nothing Then
                                                EnumerateFolders(strTableName1, strTableName2, CLng(0), CLng(0), processedFolersList, False)
                                            End If
                                    End Select
                                Case Else
                                    Select Case shareFolder.EndsWith(EndsWithWildcardCharacter)
                                        Case True
                                            Dim varlevel As WildcardLevel = New WildcardLevel
                                            varlevel = WildcardProcessing(shareFolder, False)
                                            Select Case varlevel.WildcardChar
                                                Case EndsWithWildcardCharacter
                                                    If String.Equals(varlevel.WildcardChar, Asterisk) Then
                                                        Dim processedFolersList As String() = GetAllFoldersForIncludeUpto(enumerator1, True, varlevel.BaseFolder)
                                                        If Not processedFolersList Is Nothing Then
                                                            EnumerateFolders(strTableName1, strTableName2, CLng(0), CLng(0), processedFolersList, True)
                                                        End If
                                                    End If
                                            End Select
                                        Case False
                                            Dim processedFolersList As String() = GetAllFoldersForIncludeUpto(enumerator1, False)
                                            If Not processedFolersList Is Nothing Then
                                                EnumerateFolders(strTableName1, strTableName2, CLng(0), CLng(0), processedFolersList, False)
                                            End If
                                    End Select

                            End Select

                        Next shareFolder

                    Else
                        Dim FoldersWithDesiredSubFolderLevel As String() = GetParentFolderPath(shareFoldersList, subFolderlevelList, EnumShareFolderslevel, s, True)
                        If Not FoldersWithDesiredSubFolderLevel Is Nothing Then
                            ' Both Long arguments are 0 and both flags are True. The four include
                            ' lists and the domain list reach the search only through this call.
                            SearchFileObjectPermissions(strTableName1, strTableName2, CLng(0), CLng(0), FoldersWithDesiredSubFolderLevel, True, True, EnumIncludeUptoList, EnumIncludeOnlyonList, EnumIncludeAfterList, EnumIncludeLeafList, shareDomainList)
                        End If
                    End If


                End If

                ' The field is assigned again once the scan ends, so it holds strTableName1 after
                ' the task, whatever the calls above stored in it.
                mstrPermissionTable = strTableName1
            End Sub)
    End Function

    ''' <summary>
    ''' Reads the ACL of one file or folder, works out its share name, local folder name and parent
    ''' path, and stores rows for it. blnHideIdenticalPermissons comes from the caller, not from the
    ''' mblnHideIdenticalPermissions field.
    ''' </summary>
    Private Sub SearchSharedFolderObjectPermission(ByVal SharePath As String, ByVal FileObjectpath As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal strModuleName As String)
        Dim FileObjectSecurity As FileSecurity = Nothing
        Dim AccessRules As AuthorizationRuleCollection = Nothing
        Dim Ace As Object = Nothing
        Dim AceQual As Object = Nothing
        Dim strAceType As String = String.Empty
        Dim strAceRight As String = String.Empty
        Dim strSpecialPermissions As String = String.Empty
        Dim strIsInherited As String = String.Empty
        Dim strHostandShare As String = String.Empty
        Dim StrShareLocalFolderName As String = String.Empty
        Dim strShareFOlderPath As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim strObjectType As String = String.Empty
        Dim strTrusteeSid As String = String.Empty
        Try
            Try
                ' GetAccessControl throws when the ACL cannot be read, for example with
                ' UnauthorizedAccessException. The catch below logs it, and nothing is stored for
                ' the object.
                FileObjectSecurity = System.IO.File.GetAccessControl(FileObjectpath)

                ' With ExcludeInheritance set, only explicit rules are read; otherwise inherited
                ' rules are read too. Identities come back as SecurityIdentifier values, not
                ' account names.
                If ExcludeInheritance Then
                    AccessRules = FileObjectSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
                Else
                    AccessRules = FileObjectSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                End If


                ' strSpecialPermissions and strObjectType are handed to these two calls and not
                ' set elsewhere in this method before use. If strObjectType stays empty, neither
                ' type branch below runs, the folder names stay empty, and the object is treated
                ' as a non-file when stored.
                GETALLPARENTFOLDERS(FileObjectSecurity, SharePath, strSpecialPermissions)
                GetInitialPath(FileObjectpath, strObjectType)

                ' The share name comes from the strShareUNCPath field, not from SharePath or
                ' FileObjectpath. Path.GetFileName keeps only its last segment.
                strShareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
                strShareName = Path.GetFileName(strShareName)
                If String.Equals(strObjectType, TYPE_FILE) Then
                    GetShareFolderNameFromUNCPathForFile(FileObjectpath, strShareFOlderPath)
                    StrShareLocalFolderName = Path.GetFileName(strShareFOlderPath)
                ElseIf String.Equals(strObjectType, TYPE_FOLDER) Then
                    ' This comparison is ordinal and case-sensitive, so a share root given in
                    ' different case takes the Else path.
                    If String.Equals(strShareUNCPath, FileObjectpath) Then
                        strShareFOlderPath = strShareUNCPath
                        StrShareLocalFolderName = GetShareFolderNameFromUNCPath(FileObjectpath)
                        StrShareLocalFolderName = Path.GetFileName(StrShareLocalFolderName)
                    Else
                        ' For a folder below the root, suppose GetShareFolderNameFromUNCPath
                        ' returns host\share\a\b. GetDirectoryName then gives host\share\a, the
                        ' prefix restores \\host\share\a, and the local folder name becomes b.
                        strShareFOlderPath = GetShareFolderNameFromUNCPath(FileObjectpath)
                        strShareFOlderPath = Path.GetDirectoryName(strShareFOlderPath)
                        strShareFOlderPath = "\\" & strShareFOlderPath
                        StrShareLocalFolderName = GetShareFolderNameFromUNCPath(FileObjectpath)
                        StrShareLocalFolderName = Path.GetFileName(StrShareLocalFolderName)
                    End If
                End If

                ' In non-interactive runs, each visited path is written to the validator stream
                ' and to the status file before anything is stored.
                If String.Equals(IsInteractive, "N") Then
                    ValidatorInfo.OpenStream.WriteLine(FileObjectpath)
                    Me.WriteToStatusFile(ValidatorInfo, FileObjectpath)
                End If

                ' When AllowOnlyNonsecurityAudit returns False, the object's properties are
                ' stored. Only if that store returns True is the object added to the folder lists,
                ' and any type other than TYPE_FILE goes to the parent-report list.
                If Not AllowOnlyNonsecurityAudit(FileObjectpath) Then

                    If StoreFileProperties(MainTable, SharePath, strShareName, StrShareLocalFolderName, strObjectType, FileObjectpath, strSpecialPermissions, False) Then

                        If strObjectType = TYPE_FILE Then
                            AddFileToFolders(strShareName, StrShareLocalFolderName, FileObjectpath, SharePath, strModuleName)
                        Else
                            AddFileToFolders_ToParentReport(strShareName, StrShareLocalFolderName, FileObjectpath, SharePath, strModuleName)
                        End If

                    End If
                Else

                    ' When AllowOnlyNonsecurityAudit returns True, no access rule is stored.
                    ' Unless hiding is requested, one row marks the object as identical to its
                    ' parent, with SAME_AS_PARENT for both type and SID, YES for inherited, and an
                    ' empty right string.
                    If Not blnHideIdenticalPermissons Then
                        strAceType = SAME_AS_PARENT
                        strTrusteeSid = SAME_AS_PARENT
                        strIsInherited = YES

                        ' The result of StoreFileProperties is not checked here, so the marker row
                        ' is written even when the property store returns False.
                        StoreFileProperties(MainTable, SharePath, strShareName, StrShareLocalFolderName, strObjectType, FileObjectpath, strSpecialPermissions, False)

                        Call StoreFolderSecurity(mstrPermissionTable, SharePath, strShareName, StrShareLocalFolderName, FileObjectpath, strTrusteeSid, strAceType, strIsInherited, strAceRight, strObjectType, "", "", "", False, "")

                    End If

                End If

            Catch ex As Exception
                ' An access-denied error is logged with a fixed "Access is denied" text instead of
                ' the exception message. Either way the error does not leave this method.
                If TypeOf ex Is UnauthorizedAccessException Then
                    WriteToLog(Err.Number, "Access is denied", "Built-in Reports", " SearchFileObjectPermission")

                Else
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", " SearchFileObjectPermission")


                End If
            End Try

        Finally
            FileObjectSecurity = Nothing
            AccessRules = Nothing
            strShareFOlderPath = Nothing
            StrShareLocalFolderName = Nothing
            strAceType = Nothing
            strAceRight = Nothing
            strIsInherited = Nothing
            strTrusteeSid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one permission row for the current report into the folder security table, using
    ''' Access or SQL Server syntax according to ADConnectionManager.BackEndDatabase. Any exception,
    ''' including one from the insert, is logged and not passed on to the caller.
    ''' </summary>
    Private Sub StoreSearchBasicPermission(ByVal strAccountName As String, ByRef strShareName As String, ByRef StrShareLocalFolderName As String, ByRef strFolderName As String, ByVal strHostName As String, ByVal strfinalPermission As String, ByVal strSID As String, ByVal straceType As String, ByVal strIsInherited As String, ByVal strObjectType As String)
        Dim blnIsSpecial As Boolean
        Dim Ace As Object
        Dim AceQual As Object
        Dim blnIsInheritedAce As Boolean
        Dim temp As Boolean = False
        Ace = Nothing
        AceQual = Nothing
        Dim strTempValue As String = String.Empty
        Dim strFolderPath As String = String.Empty
        blnIsSpecial = False
        blnIsInheritedAce = False
        Dim SQLQuery As String
        Dim Tablename As String
        Try
            ' GetLocationPath derives strFolderPath, which fills [SecFolder/FilePath]; the full
            ' name in strFolderName fills [FullFolderPath].
            GetLocationPath(strFolderName, strFolderPath, False)
            Tablename = FolderSecurityTable
            ' Brackets are stripped so the name can be wrapped exactly once in the statements
            ' below; for example, '[Security]' and 'Security' both end up as [Security].
            Tablename = Tablename.Replace("[", "").Trim
            Tablename = Tablename.Replace("]", "").Trim
            ' Only one trailing '#' is removed, so 'Read#Write#' is stored as 'Read#Write' and a
            ' value ending in '##' keeps one. A Nothing permission throws at EndsWith, and the row
            ' is skipped with a log entry.
            If strfinalPermission.EndsWith("#") Then
                strfinalPermission = strfinalPermission.Remove(strfinalPermission.Length - 1, 1).Trim
            End If
            ' For MS Access, the insert targets the PowerSearch.dat file under CurrentPath.
            ' Otherwise the table is qualified with the SQL Server database name and the dbo
            ' schema. Both statements list the same twelve columns in the same order, with each
            ' value passed through [Quotes].
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                SQLQuery = "INSERT INTO [" & Tablename & "]([TaskName],[Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Permissions],[SID],[Access Control Type],[Inherited],[Object Type],[FullFolderPath]) VALUES (" & [Quotes](ReportName) & "," & [Quotes](strHostName) & "," & [Quotes](strShareName) & "," & [Quotes](StrShareLocalFolderName) & "," & [Quotes](strFolderPath) & "," & [Quotes](strAccountName) & "," & [Quotes](strfinalPermission) & "," & [Quotes](strSID) & "," & [Quotes](straceType) & "," & [Quotes](strIsInherited) & "," & [Quotes](strObjectType) & "," & [Quotes](strFolderName) & ")"
                temp = ExecuteSQL(CurrentPath("PowerSearch.dat"), SQLQuery, "StoreSearchBasicPermission")
            Else
                SQLQuery = "Insert into [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & Tablename & "] ([TaskName],[Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Permissions],[SID],[Access Control Type],[Inherited],[Object Type],[FullFolderPath]) VALUES (" & [Quotes](ReportName) & "," & [Quotes](strHostName) & "," & [Quotes](strShareName) & "," & [Quotes](StrShareLocalFolderName) & "," & [Quotes](strFolderPath) & "," & [Quotes](strAccountName) & "," & [Quotes](strfinalPermission) & "," & [Quotes](strSID) & "," & [Quotes](straceType) & "," & [Quotes](strIsInherited) & "," & [Quotes](strObjectType) & "," & [Quotes](strFolderName) & ")"
                temp = ExecuteSQLNonQueryForNTFSDataCom(ADConnectionManager.GetSQLDBName, SQLQuery, "StoreSearchBasicPermission")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchBasicPermission")

        End Try
    End Sub

    ''' <summary>
    ''' For each account key in mdictFilterAccounts, resolves a SID, translates it back to a name
    ''' and type, and, if the name matches the key, searches the dictionaries for that type. Only
    ''' 'User', 'Group' or 'Alias', and 'Well Known Sid' are searched; other types are skipped.
    ''' </summary>
    Private Sub SearchForSpecificUsersPermissionFromDictionary(ByRef dictUserSid As Dictionary(Of String, String), ByRef dictUserPermissionList As Dictionary(Of String, String), ByRef dictUserSpecialPermissionList As Dictionary(Of String, String), ByRef groupsSid As Dictionary(Of String, String), ByRef paramGroupPermissionlist As Dictionary(Of String, String), ByRef paramGroupSpecialPermissionlist As Dictionary(Of String, String), ByRef wellknownSid As Dictionary(Of String, String), ByRef wellknownPermissionlist As Dictionary(Of String, String), ByRef wellknownSpecialPermissionlist As Dictionary(Of String, String), ByRef strHostandShare As String, ByRef paramSpecialDirectPermission As String, ByVal paramTrustee As String, ByVal AccountDomainName As String, ByVal paramResourceType As String, ByVal strTableName As String, ByVal paramIncludeDirect As Boolean, ByVal paramIncludeInherited As Boolean)
        Dim strTrusteeType As String = String.Empty
        Dim varSid As String = String.Empty
        Dim strTempAccount As String = String.Empty
        Dim strTempDomain As String = String.Empty
        Dim LsAccounts As New List(Of String)
        Dim LsPermission As New List(Of String)
        Dim ALLACCountSID As New StringBuilder
        Dim strTemp As String = String.Empty
        Try
            For Each TrusteeSid As String In mdictFilterAccounts.Keys
                ' These values are declared inside the loop, so a failed lookup never carries the
                ' previous account's SID, name or type into the next account.
                Dim strAccountSid As String = String.Empty
                Dim strAccountName As String = String.Empty
                Dim strAccounttype As String = String.Empty
                Dim strDomainName As String = String.Empty
                Dim LsAccountsIds As New List(Of String)
                Dim dummystr As String = String.Empty
                dummystr = TrusteeSid
                ' Every key comes from mdictFilterAccounts.Keys, so TryGetValue always finds it. A Nothing value
                ' stored for the key would throw at Count and end the loop.
                mdictFilterAccounts.TryGetValue(TrusteeSid, LsAccountsIds)
                ' Both modes try the first listed domain and then AccountDomainName. Interactive
                ' mode adds one more AccountDomainName lookup when NotExactAccount is set, which
                ' only has an effect when the account's list is empty. With an empty list, an
                ' interactive NotExactAccount run makes one lookup, while a non-interactive run
                ' makes none and logs the account as untranslated.
                If String.Equals(IsInteractive, "Y") Then
                    If LsAccountsIds.Count > 0 Then
                        If Not String.IsNullOrEmpty(LsAccountsIds(0).ToString) Then
                            strAccountSid = GetAccountSid(TrusteeSid, LsAccountsIds(0).ToString)
                        End If
                        If String.IsNullOrEmpty(strAccountSid) Then
                            strAccountSid = GetAccountSid(TrusteeSid, AccountDomainName)
                        End If
                    End If
                    If NotExactAccount = True Then
                        If String.IsNullOrEmpty(strAccountSid) Then
                            strAccountSid = GetAccountSid(TrusteeSid, AccountDomainName)
                        End If
                    End If
                Else
                    If LsAccountsIds.Count > 0 Then
                        If Not String.IsNullOrEmpty(LsAccountsIds(0).ToString) Then
                            strAccountSid = GetAccountSid(TrusteeSid, LsAccountsIds(0).ToString)
                        End If
                        If String.IsNullOrEmpty(strAccountSid) Then
                            strAccountSid = GetAccountSid(TrusteeSid, AccountDomainName)
                        End If
                    End If
                End If
                ' new SecurityIdentifier throws ArgumentException on a malformed SID string. The
                ' outer catch then logs it and ends the loop for all remaining accounts.
                If Not String.IsNullOrEmpty(strAccountSid) Then
                    Dim varResolvedAccount As New SecurityIdentifier(strAccountSid)
                    TranslateAccountSid(varResolvedAccount, AccountDomainName, strAccountName, strAccounttype, "")
                    If String.Equals(strAccountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                        ' An account whose SID resolves but translates to UNKNOWN_ACCOUNT is only
                        ' logged here; the name test below still decides whether it is searched.
                        WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & dummystr & Space(1) & "on" & Space(1) & AccountDomainName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
                    End If
                Else
                    WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & dummystr & Space(1) & "on" & Space(1) & AccountDomainName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
                End If

                ' The key must equal the name TranslateAccountSid returns, ignoring case. A key in
                ' any other form is never searched, even when its SID resolved, and an unresolved
                ' SID leaves the name empty so it fails this test.
                If String.Equals(dummystr, strAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                    Select Case strAccounttype
                        Case "User"
                            If dictUserSid.ContainsKey(strAccountSid) Then
                                ' If any of the three permission filter lists has entries, only
                                ' the matching permissions are searched. With all three empty,
                                ' every permission of the principal is searched, and IsBasic is
                                ' passed on.
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(dictUserPermissionList, dictUserSpecialPermissionList, SelectedAceTypes, strAccountSid, strAccountName, paramTrustee, strAccounttype, strHostandShare, paramSpecialDirectPermission, AccountDomainName, strTableName, paramIncludeDirect, paramIncludeInherited)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(dictUserPermissionList, dictUserSpecialPermissionList, SelectedAceTypes, strAccountSid, strAccountName, paramTrustee, strAccounttype, strHostandShare, paramSpecialDirectPermission, AccountDomainName, strTableName, IsBasic, paramIncludeDirect, paramIncludeInherited)
                                End If
                            End If
                        Case "Group", "Alias"
                            ' Groups and aliases share one pair of permission dictionaries, and
                            ' the SID must already be a key of groupsSid.
                            If groupsSid.ContainsKey(strAccountSid) Then
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(paramGroupPermissionlist, paramGroupSpecialPermissionlist, SelectedAceTypes, strAccountSid, strAccountName, paramTrustee, strAccounttype, strHostandShare, paramSpecialDirectPermission, AccountDomainName, strTableName, paramIncludeDirect, paramIncludeInherited)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(paramGroupPermissionlist, paramGroupSpecialPermissionlist, SelectedAceTypes, strAccountSid, strAccountName, paramTrustee, strAccounttype, strHostandShare, paramSpecialDirectPermission, AccountDomainName, strTableName, IsBasic, paramIncludeDirect, paramIncludeInherited)
                                End If
                            End If

                        Case "Well Known Sid"
                            ' Well-known SIDs are searched only when already present in
                            ' wellknownSid, using that dictionary's own permission lists.
                            If wellknownSid.ContainsKey(strAccountSid) Then
                                If BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                    SearchEntriesForPrincipalPermissions(wellknownPermissionlist, wellknownSpecialPermissionlist, SelectedAceTypes, strAccountSid, strAccountName, paramTrustee, strAccounttype, strHostandShare, paramSpecialDirectPermission, AccountDomainName, strTableName, paramIncludeDirect, paramIncludeInherited)
                                Else
                                    SearchEntriesForAllPrincipalPermissions(wellknownPermissionlist, wellknownSpecialPermissionlist, SelectedAceTypes, strAccountSid, strAccountName, paramTrustee, strAccounttype, strHostandShare, paramSpecialDirectPermission, AccountDomainName, strTableName, IsBasic, paramIncludeDirect, paramIncludeInherited)
                                End If
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
        Finally
            strTrusteeType = Nothing
            varSid = Nothing
            strTempDomain = Nothing
            strTempAccount = Nothing
        End Try
    End Sub

End Class
