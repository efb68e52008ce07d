' Scans shared folders and records each folder plus every access rule granted or denied to the
' Everyone account. VulnerabilitiesSharesForEveryOne walks the per-share arrays and sets the
' shared scan flags. It then hands each share to GetVulnerabilitiesSubFolderForEveryOne, which
' resolves a domain controller, records the share root and builds a list of subfolders.
' GetFolderObjectPermissionsForEveryOne stores each folder row and calls
' VulnerabilitiesACEListForEveryOne, which rereads the ACL and stores one row per Everyone rule in
' strMainTable2. Stopping is cooperative: any non-blank txtStatus text sets blnStopEffective,
' which ends the share loop. txtStatus and lisExcludeEffectiveInheritance must be assigned before
' a scan starts.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

#Region "Variables"
    ''' <summary>
    ''' Cleared to empty for every share. Passed to AccountObjectStatus only when blnByCredential is
    ''' False.
    ''' </summary>
    Private strEffectiveUser As String
    Private strEffectivePassword As String
    ''' <summary>
    ''' Set to True by the folder and ACE routines when they see text in txtStatus. The share loop
    ''' checks it before each share and exits once it is set.
    ''' </summary>
    Private blnStopEffective As Boolean
    ''' <summary>
    ''' Cleared when each folder's ACE listing starts and after every rule, so it must never be
    ''' Nothing while a scan runs.
    ''' </summary>
    Private lisExcludeEffectiveInheritance As List(Of Object)
    ''' <summary>
    ''' Despite the name, this holds the current share's full UNC path. It is the root of the
    ''' subfolder listing and the value each listed folder is compared against, so the root is not
    ''' recorded twice.
    ''' </summary>
    Private strEffectiveServer As String
    ''' <summary>
    ''' Set to the folder whose ACL is being listed, for other members of the class to read.
    ''' </summary>
    Private strEffectiveFolderName As String
    Private strMainTable As String
    ''' <summary>
    ''' Name of the table that receives the ACE rows and the ACE error rows. Folder rows go to
    ''' MainTable instead.
    ''' </summary>
    Private strMainTable2 As String
    ''' <summary>
    ''' Serves as a stop signal: any non-blank text means stop. It is checked before each listed
    ''' folder and at the start of each ACE listing.
    ''' </summary>
    Private txtStatus As TextBox
    ''' <summary>
    ''' When True, account status lookups are made with empty user and password strings instead of
    ''' strEffectiveUser and strEffectivePassword.
    ''' </summary>
    Private blnByCredential As Boolean

#End Region

#Region "Get Permissions on Share Folders for Everyone"

    ''' <summary>
    ''' getting vulnerabilities on all shared folders for  Everyone
    ''' </summary>
    ''' <param name="varShareFoldersList"></param>
    ''' <param name="varEnumShareFolderslevel"></param>
    ''' <param name="varSubFolderlevelList"></param>
    ''' <param name="strTableName1"></param>
    ''' <param name="strTableName2"></param>
    ''' <param name="blnHideIdenticalPermissons"></param>
    ''' <param name="varShareDomainList"></param>
    ''' <param name="varEnumIncludeUptoList"></param>
    ''' <param name="varEnumIncludeOnlyonList"></param>
    ''' <param name="varEnumIncludeAfterList"></param>
    ''' <param name="varEnumIncludeLeafList"></param>
    ''' <remarks></remarks>
    Public Sub VulnerabilitiesSharesForEveryOne(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object, varEnumIncludeUptoList() As Object, varEnumIncludeOnlyonList() As Object, varEnumIncludeAfterList() As Object, varEnumIncludeLeafList() As Object)
        Dim strServerName As String = String.Empty
        Try
            Cursor.Current = Cursors.Arrow
            strMainTable = strTableName1
            strMainTable2 = strTableName2
            ' The database file name is fixed before any share is processed, so every store call
            ' in this run targets the same file.
            DatabaseName = "NTFSSASV.ark"
            ' Every per-share array is read at the same index, so each must be at least as long as
            ' varShareFoldersList. 015 leaves the last slot of each array empty, so the loop stops
            ' one short of the upper bound.
            For intX As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' Once an inner routine has seen a stop request, no later share is started; the
                ' remaining entries of the arrays are simply skipped.
                If Not blnStopEffective Then
                    strServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(intX)))
                    strShareUNCPath = CStr(varShareFoldersList(intX))
                    ' These four flags and Subfolderlevel are shared state.
                    ' GetVulnerabilitiesSubFolderForEveryOne reads them to choose how subfolders
                    ' are listed, so they must be assigned here, before that call.
                    IncludeUpto = CBool(varEnumIncludeUptoList(intX))
                    IncludeAfter = CBool(varEnumIncludeAfterList(intX))

                    IncludeLeaf = CBool(varEnumIncludeLeafList(intX))
                    IncludeOnlyon = CBool(varEnumIncludeOnlyonList(intX))

                    Subfolderlevel = CInt(varSubFolderlevelList(intX))
                    ' The level is passed again as a Long. The nonzero test on this argument, not
                    ' on Subfolderlevel, decides between full traversal and level-limited listing.
                    GetVulnerabilitiesSubFolderForEveryOne(strServerName, CStr(varShareFoldersList(intX)), CBool(varEnumShareFolderslevel(intX)), CLng(varSubFolderlevelList(intX)), blnHideIdenticalPermissons, CStr(varShareDomainList(intX)))
                Else
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Any failure, such as an array shorter than varShareFoldersList or a value that can't
            ' be converted, abandons all remaining shares. The VB Err object carries the caught
            ' exception's number and text.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesSharesForEveryOne")
        End Try
    End Sub
    ''' <summary>
    ''' Method to get subfolder level vulnerabilities
    ''' </summary>
    ''' <param name="strServerName"></param>
    ''' <param name="strSharefolder"></param>
    ''' <param name="blnShareFoldersLevel"></param>
    ''' <param name="longSubFolderlevel"></param>
    ''' <param name="blnHideIdenticalPermissons"></param>
    ''' <param name="strDomainName"></param>
    ''' <remarks></remarks>
    Private Sub GetVulnerabilitiesSubFolderForEveryOne(ByVal strServerName As String, ByVal strSharefolder As String, ByVal blnShareFoldersLevel As Boolean, ByVal longSubFolderlevel As Long, ByVal blnHideIdenticalPermissons As Boolean, ByVal strDomainName As String)
        ' These locals exist only to be passed to GetDomainController; their values are not read
        ' afterwards.
        Dim blnDCFlag As Boolean
        Dim blnIsDC As Boolean
        Dim isDomainSame As Boolean
        Dim dcKind As DomainHelper.DomainInfo.DomainControllerKind
        Dim dcname As Object
        Dim samAccountType As Object
        ' Collects the folder paths to visit below the share. It stays empty when no traversal
        ' branch runs, and then only the share root is recorded.
        Dim dirTo As List(Of String) = New List(Of String)()
        Dim poPrincipalContext As Object = Nothing
        Dim conDetails As Object = Nothing
        blnDCFlag = False
        samAccountType = Nothing
        dcname = Nothing
        isDomainSame = False

        Try

            strEffectiveServer = strSharefolder
            ' The case-insensitive match against the previous share's domain skips the controller
            ' lookup. For example, shares in "CORP" then "corp" perform one lookup, not two.
            If Not String.IsNullOrEmpty(AssignedDomainName) AndAlso String.Equals(strDomainName, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                isDomainSame = True
            End If

            ' Assigned whether or not the lookup succeeds, so the next share compares against this
            ' domain. An empty domain name forces a lookup on the next share that has one.
            AssignedDomainName = strDomainName

            strEffectiveUser = ""
            strEffectivePassword = ""


            If Not [String].IsNullOrEmpty(strDomainName) AndAlso Not isDomainSame Then
                ' The result is kept in AssignedDomainController, which
                ' VulnerabilitiesACEListForEveryOne tests before resolving user accounts.
                AssignedDomainController = GetDomainController(strDomainName, poPrincipalContext, dcKind, blnIsDC, dcname, blnDCFlag, samAccountType, conDetails)

                ' A missing controller is only logged; the folders are still scanned and user
                ' status may simply be left unresolved.
                If AssignedDomainController = String.Empty Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetVulnerabilitiesSubFolderForEveryOne")
                End If
            End If
            ShowDetailedProgressTrack(strEffectiveServer, strEffectiveServer, "", False, False)

            ' The share root is always recorded first and on its own. The loops below therefore
            ' skip any listed entry equal to strEffectiveServer.
            GetFolderObjectPermissionsForEveryOne(strServerName, strEffectiveServer, blnHideIdenticalPermissons, strDomainName)

            ' code for folder
            If IncludeFile Then
                ' Full traversal runs only when share-level scanning is on, the level is 0 and
                ' leaf mode is off. For example, True, 0, False takes this branch, and False, 0,
                ' False records only the root. The operators are VB And, so all three terms are
                ' evaluated.
                If blnShareFoldersLevel And longSubFolderlevel = 0 And Not IncludeLeaf Then
                    'if the scan has to be done to all subfolders in all level and  shared folder enabled for scan
                    TraverseDirectoryWithFileForVulnerabilities(blnShareFoldersLevel, strEffectiveServer, dirTo)

                    ' The stop check runs before every folder. Returning with blnStopEffective set
                    ' also ends the share loop in the caller.
                    For Each strItem As String In dirTo
                        If Not [String].IsNullOrEmpty(txtStatus.Text.Trim()) Then
                            blnStopEffective = True
                            Return
                        End If
                        ' The string comparison just below is ordinal and case-sensitive. An entry
                        ' that differs from the root only in letter case is therefore recorded a
                        ' second time.
                        ShowDetailedProgressTrack(strEffectiveServer, strItem, "", False, False)
                        ' if server folder and shared folder are not same 
                        If Not String.Equals(strItem, strEffectiveServer) Then
                            ' code for get Share folder information like owner,permissions etc for First of all data items added to database
                            GetFolderObjectPermissionsForEveryOne(strServerName, strItem, blnHideIdenticalPermissons, strDomainName)

                        End If

                    Next

                ElseIf longSubFolderlevel <> 0 Or IncludeLeaf Then

                    ' The order of precedence is Upto, then Onlyon, then After, then Leaf. With
                    ' level 2 and both Upto and After set, only ProcessSVFoldersUptoNLevels runs.
                    ' If none is set, dirTo stays empty.
                    If IncludeUpto Then
                        ' Starts at depth 0 from the share path, which is the same string as
                        ' strEffectiveServer.
                        ProcessSVFoldersUptoNLevels(strSharefolder, 0, dirTo)
                    ElseIf IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(strSharefolder, 0, dirTo)
                    ElseIf IncludeAfter Then
                        ProcessSVFolderAfterNLevles(strSharefolder, 0, dirTo)
                    ElseIf IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(strSharefolder, dirTo)
                    End If
                    For Each strItem As String In dirTo
                        If Not [String].IsNullOrEmpty(txtStatus.Text.Trim()) Then
                            blnStopEffective = True
                            Return
                        End If
                        ShowDetailedProgressTrack(strEffectiveServer, strItem, "", False, False)

                        ' if server folder and shared folder are not same 
                        If Not String.Equals(strItem, strEffectiveServer) Then
                            ' code for get Share folder information like owner,permissions etc for First of all data items added to database
                            GetFolderObjectPermissionsForEveryOne(strServerName, strItem, blnHideIdenticalPermissons, strDomainName)

                        End If
                    Next

                End If
            Else
                ' Same decision as in the IncludeFile branch. Only the full-depth call differs:
                ' here it is TraverseDirectoryForVulnerabilities instead of
                ' TraverseDirectoryWithFileForVulnerabilities.
                If blnShareFoldersLevel And longSubFolderlevel = 0 And Not IncludeLeaf Then
                    'if the scan has tobe done to all subfolders in all level and scan shared folder not enabled for scan
                    TraverseDirectoryForVulnerabilities(blnShareFoldersLevel, strEffectiveServer, dirTo)

                    For Each strItem As String In dirTo
                        If Not [String].IsNullOrEmpty(txtStatus.Text.Trim()) Then
                            blnStopEffective = True
                            Return
                        End If
                        ShowDetailedProgressTrack(strEffectiveServer, strItem, "", False, False)

                        ' if server folder and shared folder are not same 
                        If Not String.Equals(strItem, strEffectiveServer) Then
                            ' code for get Share folder information like owner,permissions etc for First of all data items added to database
                            GetFolderObjectPermissionsForEveryOne(strServerName, strItem, blnHideIdenticalPermissons, strDomainName)
                        End If

                    Next
                ElseIf longSubFolderlevel <> 0 Or IncludeLeaf Then

                    If IncludeUpto Then
                        ProcessSVFoldersUptoNLevels(strSharefolder, 0, dirTo)
                    ElseIf IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(strSharefolder, 0, dirTo)
                    ElseIf IncludeAfter Then
                        ProcessSVFolderAfterNLevles(strSharefolder, 0, dirTo)
                    ElseIf IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(strSharefolder, dirTo)
                    End If

                    For Each strItem As String In dirTo
                        If Not [String].IsNullOrEmpty(txtStatus.Text.Trim()) Then
                            blnStopEffective = True
                            Return
                        End If
                        ShowDetailedProgressTrack(strEffectiveServer, strItem, "", False, False)

                        ' if server folder and shared folder are not same 
                        If Not String.Equals(strItem, strEffectiveServer) Then
                            ' code for get Share folder information like owner,permissions etc for First of all data items added to database
                            GetFolderObjectPermissionsForEveryOne(strServerName, strItem, blnHideIdenticalPermissons, strDomainName)
                        End If
                    Next
                End If
            End If

            Return
        Catch ex As Exception
            ' An access-denied error is logged with a fixed message. All other errors keep their own
            ' description.
            If TypeOf ex Is UnauthorizedAccessException Then
                ' An access error anywhere, including in the traversal routines, ends this share
                ' only. The loop in VulnerabilitiesSharesForEveryOne then moves on to the next
                ' share.
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetVulnerabilitiesSubFolderForEveryOne")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetVulnerabilitiesSubFolderForEveryOne")
            End If

            Return
        End Try

    End Sub
    ''' <summary>
    ''' Method to log a folder and get its vulnerabilities for everyone
    ''' </summary>
    ''' <param name="strServerName"></param>
    ''' <param name="strFolderPath"></param>
    ''' <param name="blnHideIdenticalPermissons"></param>
    ''' <param name="strDomainName"></param>
    ''' <remarks></remarks>
    Private Sub GetFolderObjectPermissionsForEveryOne(ByVal strServerName As String, ByVal strFolderPath As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal strDomainName As String)
        Dim aiceAccessRules As AuthorizationRuleCollection
        Dim folderAcl As DirectorySecurity = Nothing
        aiceAccessRules = Nothing
        Dim strAccessType, strApplyTo, strOwner, strInheritedFrom, strFolderName As String
        Dim strParentFolder As String = String.Empty
        Dim strShareName As String = String.Empty
        strFolderName = String.Empty
        Dim strAccountType As String
        Dim strAcaName As String = String.Empty
        strInheritedFrom = String.Empty
        strApplyTo = String.Empty
        strAccessType = String.Empty
        strAccountType = String.Empty
        strOwner = String.Empty
        Dim arySubFolders As String()
        Dim strErrorMessage As String
        Try
            ' The share name comes from the field strShareUNCPath, set by the share loop, not from
            ' strFolderPath. Every folder of one share therefore carries the same share name.
            strShareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strShareName = Path.GetFileName(strShareName)
            ' For the share root, the parent is the share path itself. For a subfolder,
            ' Path.GetDirectoryName drops the last segment and "\\" is put back in front to form a
            ' UNC path.
            If String.Equals(strShareUNCPath, strFolderPath) Then
                strParentFolder = strShareUNCPath
                strFolderName = GetShareFolderNameFromUNCPath(strFolderPath)
                strFolderName = Path.GetFileName(strFolderName)
            Else
                strParentFolder = GetShareFolderNameFromUNCPath(strFolderPath)
                strParentFolder = Path.GetDirectoryName(strParentFolder)
                strParentFolder = "\\" & strParentFolder
                strFolderName = GetShareFolderNameFromUNCPath(strFolderPath)
                strFolderName = Path.GetFileName(strFolderName)
            End If
            ' The listing's result is not kept. Its effect is that a folder whose contents can't
            ' be read throws here, before any row is stored, and the catch block then writes rows
            ' tagged with the error text.
            If IncludeErrorDetails AndAlso Not File.Exists(strFolderPath) Then
                arySubFolders = Directory.GetDirectories(strFolderPath)
            End If
            folderAcl = Directory.GetAccessControl(strFolderPath)
            ' True, False returns only explicit rules. True, True adds inherited ones.
            If ExcludeInheritance Then
                aiceAccessRules = folderAcl.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                aiceAccessRules = folderAcl.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If
            ' The owner found here goes into the folder row and is also handed to the ACE listing.
            GetFolderOwner(folderAcl, strServerName, strOwner)
            ' Non-interactive runs write each folder path to the validator stream and the status
            ' file as a progress trail.
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(strFolderPath)
                WriteToStatusFile(ValidatorInfo, strFolderPath)
            End If
            ' ACE rows are written only when the folder row was stored, so no ACE row exists
            ' without its folder row.
            If StoreFolderProperties(MainTable, strServerName, strShareName, strFolderName, strFolderPath, strOwner, "", "", False) Then
                VulnerabilitiesACEListForEveryOne(strShareName, strFolderName, strFolderPath, strServerName, strOwner, strDomainName)
            End If
            Return
        Catch ex As Exception
            strErrorMessage = String.Empty
            ' The VB Err object mirrors the caught exception. A zero number leaves strErrorMessage
            ' empty, and then no error rows are written.
            If Err.Number <> 0 Then
                strErrorMessage = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForEveryOne")
            End If
            If IncludeErrorDetails AndAlso Not String.IsNullOrEmpty(strErrorMessage) Then
                ' For an Access back end, the text is shortened before the error suffix is added.
                ' The long .NET path message becomes its first sentence, names are cut to 200
                ' characters and the path to 170. A 300-character path is stored as its first 170
                ' characters plus " <message> ".
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If strErrorMessage = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        strErrorMessage = "The specified path, file name, or both are too long."
                    End If
                    If strShareName.Length >= 200 Then
                        strShareName = strShareName.Substring(0, 200)
                    End If
                    If strFolderName.Length >= 200 Then
                        strFolderName = strFolderName.Substring(0, 200)
                    End If
                    If strFolderPath.Length >= 170 Then
                        strFolderPath = strFolderPath.Substring(0, 170)
                    End If
                End If
                ' One folder row and one ACE row are written with the error flag True. Every field
                ' carries the " <message> " suffix, and the account and rights fields stay empty.
                StoreFolderProperties(MainTable, strServerName, strShareName & " <" & strErrorMessage & "> ", strFolderName & " <" & strErrorMessage & "> ", strFolderPath & " <" & strErrorMessage & "> ", strOwner, "", strAcaName, True)
                StoreACEDetailsForSecurityVulnerabilities(strMainTable2, strServerName, strShareName & " <" & strErrorMessage & "> ", strFolderName & " <" & strErrorMessage & "> ", strFolderPath & " <" & strErrorMessage & "> ", strAcaName, strAccessType, strInheritedFrom, strApplyTo, strAccountType, "", "", "", "", "", "", True, "")
            End If
            Return
        Finally
            ' Clears the locals however the method exits.
            folderAcl = Nothing
            aiceAccessRules = Nothing
            strParentFolder = Nothing
            strFolderName = Nothing
            strAccessType = Nothing
            strApplyTo = Nothing
            strInheritedFrom = Nothing
            strAcaName = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Method to log the Everyone access entries of a folder
    ''' </summary>
    ''' <param name="strShareName"></param>
    ''' <param name="strFolderName"></param>
    ''' <param name="strFolderPath"></param>
    ''' <param name="strServerName"></param>
    ''' <param name="strOwner"></param>
    ''' <param name="strDomainName"></param>
    ''' <remarks></remarks>
    Private Sub VulnerabilitiesACEListForEveryOne(ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByRef strServerName As String, ByRef strOwner As String, ByRef strDomainName As String)
        Dim blnDCFlag As Boolean
        Dim blnIsDC As Boolean
        Dim blnCheck As Boolean
        Dim dcKind As DomainHelper.DomainInfo.DomainControllerKind
        Dim objaccountstatus As AccountObjectStatus
        Dim aiceAccessRules As AuthorizationRuleCollection
        Dim dcname As Object
        Dim folderAcl As DirectorySecurity = Nothing
        aiceAccessRules = Nothing
        Dim samAccountType As Object
        Dim poPrincipalContext As Object
        Dim shvulnerabilityCounter, userADDes, userType, strApplyTo As String
        Dim sbPermissiontype, sbGroupperm As StringBuilder
        Dim shvulnerabilityGroup, strInheritedFrom, strUserperm, strWellknownperm, strVulnerabilityITEMS, strShareFolderName2008 As String
        Dim byUserName As String = String.Empty
        Dim strAccountName As String = String.Empty
        Dim additonalInfo, strFolderServerName, strfolderinherit As String
        Dim strAceaccountSid As String = String.Empty
        strFolderServerName = String.Empty
        shvulnerabilityGroup = String.Empty
        shvulnerabilityCounter = String.Empty
        blnCheck = False
        strApplyTo = String.Empty
        strShareFolderName2008 = String.Empty
        strInheritedFrom = String.Empty
        userADDes = String.Empty
        userType = String.Empty
        sbPermissiontype = New StringBuilder
        strVulnerabilityITEMS = String.Empty
        objaccountstatus = Nothing
        blnDCFlag = False
        samAccountType = Nothing
        dcname = Nothing
        Dim conDetails As Object = Nothing
        strUserperm = String.Empty
        strWellknownperm = String.Empty
        additonalInfo = String.Empty
        sbGroupperm = New StringBuilder
        ' This runs before the Try, so a Nothing list throws into the caller's catch block. That
        ' block logs the failure and may write error rows for this folder.
        lisExcludeEffectiveInheritance.Clear()
        strfolderinherit = ""

        Try
            ' A stop request raised between folders is honoured here too, before the ACL is read.
            If Not [String].IsNullOrEmpty(txtStatus.Text.Trim()) Then
                blnStopEffective = True
                Return
            End If

            ' The server name taken from the folder path replaces the strServerName argument as
            ' the server column of every ACE row written below.
            strFolderServerName = GetServerNameFromUNCPath(strFolderPath)
            AssignedServerName = strFolderServerName
            strEffectiveFolderName = strFolderPath
            folderAcl = Directory.GetAccessControl(strFolderPath)
            ' strfolderinherit is passed to GetInheritedNames here and is later stored with each
            ' ACE row of this folder.
            GetInheritedNames(strFolderPath, strfolderinherit)
            ' Inherited rules are read here only when ExcludeInheritance is off, as in the caller.
            aiceAccessRules = folderAcl.GetAccessRules(True, Not ExcludeInheritance, GetType(SecurityIdentifier))
            ' Derived exactly as the share name is derived in
            ' GetFolderObjectPermissionsForEveryOne.
            strShareFolderName2008 = GetShareFolderNameFromUNCPath(strShareUNCPath)

            strShareFolderName2008 = Path.GetFileName(strShareFolderName2008)
            ' Rules from a DirectorySecurity are FileSystemAccessRule objects, so this cast holds
            ' for every item.
            For Each acrAccrule As FileSystemAccessRule In aiceAccessRules

                ' strAccountName and byUserName are read after this call. byUserName holds the
                ' account kind text that the tests below match.
                TranslateAccountSid(acrAccrule.IdentityReference, strFolderServerName, strAccountName, byUserName, "")

                ' The name test is case-insensitive. Rules for any other account write nothing,
                ' but the per-rule resets at the end of the loop still run.
                If String.Equals(strAccountName, "Everyone", StringComparison.InvariantCultureIgnoreCase) Then

                    ' blnCheck is reset for each rule. InterpretAccessMaskBasicRights then decides
                    ' whether its returned text or the "#"-separated group in shvulnerabilityGroup
                    ' describes the rights.
                    blnCheck = False
                    shvulnerabilityCounter = InterpretAccessMaskBasicRights(acrAccrule.FileSystemRights, blnCheck, shvulnerabilityGroup)
                    ' GetApplyTo turns the rule's inheritance and propagation flags into the
                    ' apply-to text.
                    strApplyTo = GetApplyTo(acrAccrule.InheritanceFlags, acrAccrule.PropagationFlags, strFolderPath)
                    If acrAccrule.IsInherited Then
                        strInheritedFrom = YES
                    Else
                        strInheritedFrom = NO
                    End If
                    If acrAccrule.AccessControlType = AccessControlType.Allow Then
                        userADDes = ALLOW_ONLY
                    Else
                        userADDes = DENY_ONLY
                    End If
                    ' "Alias" and "Group" are both reported as Group. A kind not listed here
                    ' leaves userType with the value it had from the previous rule.
                    If byUserName = "Alias" Or byUserName = "Group" Then
                        userType = "Group"
                    ElseIf byUserName = "User" Then

                        userType = "User"
                    ElseIf byUserName = "Well Known Sid" Then
                        userType = "Well Known Sid"
                    End If
                    ' For user accounts, the domain controller is looked up again for every such
                    ' rule, not reused from the share level.
                    If byUserName = "User" Then
                        If Not [String].IsNullOrEmpty(strDomainName) Then
                            AssignedDomainController = GetDomainController(strDomainName, poPrincipalContext, dcKind, blnIsDC, dcname, blnDCFlag, samAccountType, conDetails)
                            If AssignedDomainController = String.Empty Then
                                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "VulnerabilitiesACEListForEveryOne")
                            End If
                        End If
                        If Not String.IsNullOrEmpty(AssignedDomainController) Then
                            GetSidFromAccountName(strAccountName, strAceaccountSid)
                            ' The status suffix is added only when a SID was found. For example,
                            ' status "X" gives "User (X)", and an empty status gives "User
                            ' (Active)".
                            If Not String.IsNullOrEmpty(strAceaccountSid) Then
                                If blnByCredential Then
                                    objaccountstatus = New AccountObjectStatus(strAceaccountSid, "", "", False, Nothing, Nothing)
                                Else
                                    objaccountstatus = New AccountObjectStatus(strAceaccountSid, strEffectiveUser, strEffectivePassword, False, Nothing, Nothing)
                                End If
                                userType = objaccountstatus.GetAccountStatus(False, 0)

                                If Not String.IsNullOrEmpty(userType) Then
                                    userType = byUserName & " (" & userType & ")"
                                Else
                                    userType = byUserName & " (Active)"

                                End If
                            End If
                        End If
                    End If

                    If Not IncludeMember Then
                        sbGroupperm.Clear()
                        sbGroupperm.Append("Option not selected")
                    End If

                    If String.Equals(strAccountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then

                        userType = strAccountName
                    End If
                    Dim aryBacls As String()
                    Dim strbacl As String
                    Dim sb As New StringBuilder
                    ' Each right becomes one line ending in a space and CRLF. For example, a group
                    ' of "Read#Write#" yields "Read " and "Write " on two lines, and the empty
                    ' piece after the last "#" is dropped. Both arms of each inner If append the
                    ' same text.
                    If Not blnCheck Then
                        If Not String.IsNullOrEmpty(sb.ToString()) Then
                            sb.Append(shvulnerabilityCounter).Append(" ").Append(vbCrLf)
                        Else
                            sb.Append(shvulnerabilityCounter).Append(" ").Append(vbCrLf)
                        End If
                    Else
                        aryBacls = Split(shvulnerabilityGroup, "#")
                        For Each strbacl In aryBacls
                            If Not String.IsNullOrEmpty(strbacl) Then
                                If Not String.IsNullOrEmpty(sb.ToString()) Then
                                    sb.Append(strbacl).Append(" ").Append(vbCrLf)
                                Else
                                    sb.Append(strbacl).Append(" ").Append(vbCrLf)
                                End If
                            End If
                        Next
                    End If

                    ' One row per Everyone rule, written with the error flag False. The fields for
                    ' other accounts and for extra details are passed as the empty values set
                    ' above.
                    StoreACEDetailsForSecurityVulnerabilities(strMainTable2, AssignedServerName, strShareFolderName2008, strFolderName, strFolderPath, strAccountName, sb.ToString(), strInheritedFrom, strApplyTo, userType, userADDes, strVulnerabilityITEMS, sbPermissiontype.ToString(), strUserperm.ToString(), strWellknownperm.ToString(), additonalInfo.ToString(), strfolderinherit, False, "")

                End If
                ' Reset after every rule, matched or not, so nothing carries over to the next
                ' rule.
                lisExcludeEffectiveInheritance.Clear()
                strUserperm = String.Empty
                strWellknownperm = String.Empty
                additonalInfo = String.Empty

            Next

            Return
        Catch ex As Exception
            ' A failure here is only logged. The folder row already stored by the caller is kept
            ' without its ACE rows.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesACEListForEveryOne")
            Return
        Finally
            folderAcl = Nothing
            aiceAccessRules = Nothing
            byUserName = Nothing
            strAccountName = Nothing
            strFolderServerName = Nothing
            shvulnerabilityGroup = Nothing
            shvulnerabilityCounter = Nothing
            strUserperm = Nothing
            strWellknownperm = Nothing
            additonalInfo = Nothing
        End Try
    End Sub

#End Region

#Region "Get Effective Permissions on AD SPN USER or Group or ACL"

    ''' <summary>
    ''' Method to get permissions on allow column 
    ''' </summary>
    ''' <param name="arysAllowEXPLIST"></param>
    ''' <param name="arysAllowSid"></param>
    ''' <param name="arysAllowINHLIST"></param>
    ''' <param name="arysAllowINHSID"></param>
    ''' <param name="arysDenyEXPLIST"></param>
    ''' <param name="arysDenySID"></param>
    ''' <param name="strAceaccountname"></param>
    ''' <param name="strInheritedFrom"></param>
    ''' <param name="strApplyTo"></param>
    ''' <param name="strServername"></param>
    ''' <param name="strMainFolder"></param>
    ''' <param name="arysSelectedAcl"></param>
    ''' <param name="strObjectName"></param>
    ''' <remarks></remarks>
    Private Sub GetSpecificUsersEffectivePermissionForVulnerabilities(ByRef arysAllowEXPLIST As Dictionary(Of String, String), ByRef arysAllowSid As Dictionary(Of String, String), ByRef arysAllowINHLIST As Dictionary(Of String, String), ByRef arysAllowINHSID As Dictionary(Of String, String), ByRef arysDenyEXPLIST As Dictionary(Of String, String), ByRef arysDenySID As Dictionary(Of String, String), ByRef strAceaccountname As String, ByRef strInheritedFrom As String, ByVal strApplyTo As String, ByVal strServername As String, ByVal strMainFolder As String, ByRef arysSelectedAcl As Dictionary(Of String, String), ByVal strObjectName As String)
        Dim strResourceName As String = String.Empty
        Dim strListAllowType As New List(Of String)
        Dim sbInherit As New StringBuilder
        Dim StrAllow As String
        Try
            ' The first pass handles each explicitly allowed SID. Permissions of groups that grant
            ' it access are merged into that SID's entry in arysAllowSid before its effective
            ' permission is built.
            If arysAllowEXPLIST.Count > 0 Then
                For Each strAceaccountSid As String In arysAllowEXPLIST.Keys
                    If arysAllowINHLIST.Count > 0 Then
                        ' Inherited group permissions are merged only for SIDs present in
                        ' arysSelectedAcl. GetResourceNameFromSid must return True for a group to
                        ' be named and merged.
                        If arysSelectedAcl.ContainsKey(strAceaccountSid) Then
                            For Each strItem1 As String In arysAllowINHLIST.Keys
                                strResourceName = String.Empty
                                If GetResourceNameFromSid(strAceaccountSid, strItem1, strResourceName) Then
                                    strListAllowType.Add(strResourceName)
                                    MergeGroupPermissionToUser(strItem1, strAceaccountSid, arysAllowINHSID, arysAllowSid)
                                End If
                            Next
                        End If
                        ' The keys of the deny list are scanned for two well-known SIDs. S-1-5-11
                        ' (Authenticated Users) is merged and named for every non-guest account.
                        ' S-1-1-0 (Everyone) is merged for every account, but it is not added to
                        ' the list of names.
                        For Each astritem2 As String In arysDenyEXPLIST.Keys
                            If Not IsGuestAccount(strAceaccountSid) Then
                                If astritem2 = "S-1-5-11" Then
                                    strListAllowType.Add("Authenticated Users")
                                    MergeGroupPermissionToUser(astritem2, strAceaccountSid, arysDenySID, arysAllowSid)
                                End If
                            End If

                            If astritem2 = "S-1-1-0" Then
                                MergeGroupPermissionToUser(astritem2, strAceaccountSid, arysDenySID, arysAllowSid)
                            End If


                        Next
                    Else
                        ' The same well-known SID merge as above, run when there are no inherited
                        ' allow entries.
                        For Each astritem2 As String In arysDenyEXPLIST.Keys
                            If Not IsGuestAccount(strAceaccountSid) Then
                                If astritem2 = "S-1-5-11" Then
                                    strListAllowType.Add("Authenticated Users")
                                    MergeGroupPermissionToUser(astritem2, strAceaccountSid, arysDenySID, arysAllowSid)
                                End If
                            End If

                            If astritem2 = "S-1-1-0" Then
                                MergeGroupPermissionToUser(astritem2, strAceaccountSid, arysDenySID, arysAllowSid)
                            End If
                        Next
                    End If


                    ' Each collected name becomes one line made of INHERITEDFRO, a space and the
                    ' name, ending in CRLF. Both arms append the same line.
                    For Each asidItem As String In strListAllowType

                        If sbInherit.ToString() <> "" Then
                            sbInherit.Append(INHERITEDFRO).Append(Space(1)).Append(asidItem).Append(vbCrLf)

                        Else
                            sbInherit.Append(INHERITEDFRO).Append(Space(1)).Append(asidItem).Append(vbCrLf)

                        End If


                    Next

                    StrAllow = String.Empty
                    ' A SID whose value is not "NEXP" also gets the line "Explicitly assigned". A
                    ' missing key leaves StrAllow as Nothing, which is not "NEXP", so the line is
                    ' appended.
                    arysAllowEXPLIST.TryGetValue(strAceaccountSid, StrAllow)
                    If Not StrAllow = "NEXP" Then
                        sbInherit.Append("Explicitly assigned")
                    End If
                    ' Runs after the merges, so the effective permission it builds from
                    ' arysAllowSid already includes the group and well-known SID rights.
                    getAclEFFPermForVulnerability(arysAllowSid, strObjectName, strAceaccountSid, strAceaccountname, strInheritedFrom, strApplyTo, sbInherit.ToString(), arysSelectedAcl, strMainFolder)

                    ' Both collectors are reset for each SID, so no names or text leak into the
                    ' next SID's entry.
                    strListAllowType.Clear()
                    sbInherit.Length = 0

                Next
            End If
            ' Inherited allow entries, then explicit deny entries, are processed by the NTFS
            ' routine in that order, each with its SID map first and its list second.
            GetSpecificUsersNTFSEffectivePermissionForVulnerabilities(arysAllowINHSID, arysAllowINHLIST, strAceaccountname, strInheritedFrom, strApplyTo, arysSelectedAcl, strMainFolder)
            GetSpecificUsersNTFSEffectivePermissionForVulnerabilities(arysDenySID, arysDenyEXPLIST, strAceaccountname, strInheritedFrom, strApplyTo, arysSelectedAcl, strMainFolder)
            Return
        Catch ex As Exception
            ' A failure in any pass is only logged, and the passes not yet reached are skipped.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSpecificUsersEffectivePermissionForVulnerabilities")
            Return
        End Try
    End Sub

#End Region

End Class
