' Validates the share paths chosen for a built-in report by walking each share to a set depth and
' handing every folder and file path it reaches to ValidateFolderPathPermissions, with a flag that
' is False for files. Callers pass parallel arrays of shares, enumerate flags, depths and domains.
' File validation either walks a whole tree through ValidateDirectoryWithFile or collects paths
' level by level with start and end filters, while folder validation recurses by depth. A cancel
' flag and an outer-folder path are shared across the walks, and each walker with its own Catch
' sets a ByRef status to True. Smaller helpers check a file-size limit, step a database name, test
' for basic permissions, route per-principal permission searches and split stored permission
' strings.
Imports System.IO
Imports System.Text

Partial Public Class BuiltinReports


#Region "Variable Declaration"

#Region "Private"

    ''' <summary>
    ''' Read before each folder or file step in the walks below; while it is True,
    ''' ValidateFolderLevels stops descending and ValidateDirectoryWithFile passes over the
    ''' remaining entries without validating them.
    ''' </summary>
    Private blnUserSearchCancel As Boolean
    ''' <summary>
    ''' Passed as the first argument to every ShowDetailedProgressTrack call, and in
    ''' ValidateFilePermissions any collected path equal to it is reported but not validated.
    ''' </summary>
    Private strSearchSubFolderLevelFilePathOfNTFSSecurity_outerFolder As String
    ''' <summary>
    ''' Both decision table names are overwritten at the start of each call to the share-level
    ''' validators, so they hold the names from the latest call.
    ''' </summary>
    Private strDecisionTable1 As String
    Private strDecisionTable2 As String

#End Region

#Region "Public"

#End Region

#End Region

#Region " Permission validation "


#Region "Validate File Permissions - Multiple Path"

#Region "Multi Threading"
    ''' <summary>
    ''' The four arrays are parallel: index i of each gives the share path, its enumerate-all flag,
    ''' its depth and its domain, and the server name is derived from each share's UNC path.
    ''' ValidateFilePermissions catches its own errors, so only a failing conversion or server-name
    ''' lookup reaches the Catch here, and that ends the loop for all later shares.
    ''' ValidiationStatus is only passed through: the callees below set it to True when they catch
    ''' an error, and nothing here sets it back to False.
    ''' </summary>
    Public Sub ValidateShareFilePermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object, ByRef ValidiationStatus As Boolean)
        Dim strServerName As String = String.Empty
        Try
            strDecisionTable1 = strTableName1
            strDecisionTable2 = strTableName2
            For index As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
                strServerName = GetServerNameFromUNCPath(CStr(varShareFoldersList(index)))

                ValidateFilePermissions(strServerName, CStr(varShareFoldersList(index)), CBool(varEnumShareFolderslevel(index)), CLng(varSubFolderlevelList(index)), blnHideIdenticalPermissons, CStr(varShareDomainList(index)), ValidiationStatus)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ValidateShareFilePermissions")
        End Try
    End Sub

    ''' <summary>The folder twin of ValidateShareFilePermissions: each share folder and the subfolders its
    ''' level takes in (the whole tree for level 0 with enumeration) must be readable.</summary>
    Public Sub ValidateShareFolderPermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object, ByRef ValidiationStatus As Boolean)
        Dim lngLevel As Long
        Try
            strDecisionTable1 = strTableName1
            strDecisionTable2 = strTableName2
            For index As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
                lngLevel = CLng(varSubFolderlevelList(index))
                ' Long.MaxValue makes the depth effectively unbounded, so with enumeration on and
                ' level 0 the recursion never counts down to 0. Example: flag False and level 2
                ' validates the share, its subfolders and their subfolders; flag False and level 0
                ' validates only the share; flag True and level 3 keeps depth 3.
                If CBool(varEnumShareFolderslevel(index)) And lngLevel = 0 Then lngLevel = Long.MaxValue
                ValidateFolderLevels(CStr(varShareFoldersList(index)), lngLevel, ValidiationStatus)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ValidateShareFolderPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Validates the folder itself first (True marks a folder), then recurses into each direct
    ''' subfolder with one level less, so level 0 checks just this folder. There is no Try here: an
    ''' error from GetDirectories propagates to ValidateShareFolderPermissions, whose Catch ends the
    ''' walk of every remaining share. The Exists check keeps a missing path from being enumerated
    ''' after it has been validated.
    ''' </summary>
    Private Sub ValidateFolderLevels(ByVal strFolderPath As String, ByVal lngLevel As Long, ByRef ValidiationStatus As Boolean)
        ValidateFolderPathPermissions(strFolderPath, ValidiationStatus, True)
        If lngLevel > 0 And blnUserSearchCancel = False And System.IO.Directory.Exists(strFolderPath) Then
            For Each strSubFolder As String In System.IO.Directory.GetDirectories(strFolderPath)
                ValidateFolderLevels(strSubFolder, lngLevel - 1, ValidiationStatus)
            Next
        End If
    End Sub
#End Region

#End Region

#Region "Multi Threading"
    ''' <summary>
    ''' Picks the walk from the share's settings: enumeration with level 0 walks the whole tree
    ''' through ValidateDirectoryWithFile; any nonzero level collects paths to that depth, starting
    ''' with the share path itself, and validates each one; enumeration off with level 0 validates
    ''' nothing.
    ''' </summary>
    Private Sub ValidateFilePermissions(ByVal StrServerName As String, ByVal strFoldersList As String, ByVal EnumFolderSubFolders As Boolean, ByVal lngExpandLevel As Long, ByVal lbhidesamperm As Boolean, ByVal varDomainName As String, ByRef ValidiationStatus As Boolean)
        Dim excludekeyList As New List(Of String)
        Dim strOuterFolderPath As String
        Dim blnAccessDeniedToOuterFolder As Boolean
        Try
            If EnumFolderSubFolders = True And lngExpandLevel = 0 Then
                ValidateDirectoryWithFile(strFoldersList, StrServerName, lbhidesamperm, EnumFolderSubFolders, ValidiationStatus)
            ElseIf lngExpandLevel <> 0 Then
                CollectLevelFolderPathwithfileForValidation(strFoldersList, lngExpandLevel, excludekeyList, ValidiationStatus)
                For Each strOuterFolderPath In excludekeyList
                    ' Progress is reported before the equality check, so a path that matches the
                    ' outer-folder field still appears in progress even though it is not
                    ' validated.
                    ShowDetailedProgressTrack(strSearchSubFolderLevelFilePathOfNTFSSecurity_outerFolder, strOuterFolderPath, "", False, False)
                    If Not String.Equals(strSearchSubFolderLevelFilePathOfNTFSSecurity_outerFolder, strOuterFolderPath) Then
                        blnAccessDeniedToOuterFolder = False
                        ' Follows the same convention as ValidateDirectoryWithFile: False for an
                        ' existing file and True for anything else, which covers folders and also
                        ' paths that have vanished since they were collected.
                        If File.Exists(strOuterFolderPath) = True Then
                            blnAccessDeniedToOuterFolder = False
                        Else
                            blnAccessDeniedToOuterFolder = True
                        End If
                        ValidateFolderPathPermissions(strOuterFolderPath, ValidiationStatus, blnAccessDeniedToOuterFolder)
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any failure here marks the status as having met an error, for the caller to see.
            ValidiationStatus = True
            ' An access-denied error is logged with the fixed text "Access is denied", and any
            ' other error keeps its own description. Both paths leave the rest of this share unwalked.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "ValidateSubFilePermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ValidateSubFilePermissions")
                Exit Sub
            End If
            Exit Sub

        Finally
        End Try
    End Sub
#End Region

#Region "Multi Threading"
    ''' <summary>
    ''' Validates every file directly in targetDirectory (flag False), then each subfolder (flag
    ''' True). With blnEnumSubFolders on, it recurses into each subfolder; with it off, it validates
    ''' only the files directly inside each subfolder, so coverage stops two levels down. Each
    ''' recursive call has its own Try, so an error in one subfolder does not stop its siblings, but
    ''' an error at this level ends the rest of this directory.
    ''' </summary>
    Public Sub ValidateDirectoryWithFile(ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal blnEnumSubFolders As Boolean, ByRef ValidationStatus As Boolean)
        Dim fileEntries As String()
        Dim subdirectoryEntries As String()
        Dim subfileEntries As String()
        Dim strMainFile As String
        Dim strMainFolder As String
        Dim strEachFile As String
        Try
            fileEntries = System.IO.Directory.GetFiles(targetDirectory)
            If Not fileEntries Is Nothing Then
                For Each strMainFile In fileEntries
                    If Not String.IsNullOrEmpty(strMainFile) Then
                        If blnUserSearchCancel = False Then
                            ShowDetailedProgressTrack(strSearchSubFolderLevelFilePathOfNTFSSecurity_outerFolder, strMainFile, "", False, False)
                            ValidateFolderPathPermissions(strMainFile, ValidationStatus, False)
                        End If
                    End If
                Next
            End If
            subdirectoryEntries = System.IO.Directory.GetDirectories(targetDirectory)
            If Not subdirectoryEntries Is Nothing Then
                For Each strMainFolder In subdirectoryEntries
                    If strMainFolder <> "" Then
                        If blnUserSearchCancel = False Then
                            ShowDetailedProgressTrack(strSearchSubFolderLevelFilePathOfNTFSSecurity_outerFolder, strMainFolder, "", False, False)
                            ValidateFolderPathPermissions(strMainFolder, ValidationStatus, True)
                            If blnEnumSubFolders = True Then
                                ValidateDirectoryWithFile(strMainFolder, StrServerName, lbhidesamperm, blnEnumSubFolders, ValidationStatus)
                            Else
                                ' This GetFiles runs under this call's Try, so if one subfolder's
                                ' files cannot be listed, the subfolders after it are skipped as
                                ' well.
                                subfileEntries = System.IO.Directory.GetFiles(strMainFolder)
                                If Not subfileEntries Is Nothing Then
                                    For Each strEachFile In subfileEntries
                                        If Not String.IsNullOrEmpty(strEachFile) Then
                                            If blnUserSearchCancel = False Then
                                                ShowDetailedProgressTrack(strSearchSubFolderLevelFilePathOfNTFSSecurity_outerFolder, strEachFile, "", False, False)
                                                ValidateFolderPathPermissions(strEachFile, ValidationStatus, False)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Errors here go to the validator stream instead of WriteToLog, naming the directory
            ' whose walk stopped.
            ValidationStatus = True
            ValidatorInfo.OpenValidatorStream.WriteLine("Accessing path " + targetDirectory + " resulted in error :" + Err.Description)
        End Try
    End Sub
#End Region

#Region "Multi Threading"
    ''' <summary>
    ''' Breadth-first collection. The result starts with targetDirectory, and each pass lists the
    ''' children of the paths found in the previous pass, so level 2 reaches grandchildren. File
    ''' paths found in a pass are handed on with the rest, but the File.Exists check keeps them from
    ''' being expanded. A level of 0 or less runs no pass and returns only targetDirectory.
    ''' </summary>
    Private Sub CollectLevelFolderPathwithfileForValidation(ByVal targetDirectory As String, ByVal level As Long, ByRef returnKeylist As List(Of String), ByRef ValidationStatus As Boolean)
        Dim deskkeyList As New List(Of String)
        Dim collectkeyList As New List(Of String)
        Dim collectkeyList1 As List(Of String)
        Dim k As Integer
        Dim strFoldersList As String
        Try
            deskkeyList.Add(targetDirectory)
            ' On the first pass the frontier is the result list itself. It is only read during the
            ' inner loop and handed to CollectKeyPaths afterwards, so it is not changed while
            ' being enumerated.
            collectkeyList = deskkeyList
            For k = 0 To level - 1 Step +1
                collectkeyList1 = New List(Of String)
                For Each strFoldersList In collectkeyList
                    If Not System.IO.File.Exists(strFoldersList) Then
                        CollectLevelFolderPathwithfile(strFoldersList, collectkeyList1, ValidationStatus)
                    End If
                Next
                CollectKeyPaths(collectkeyList1, deskkeyList)
                ' The next pass expands only the paths found in this pass, not the whole result.
                collectkeyList = collectkeyList1
            Next
            ' Reached only on success. If an exception escapes, the caller's list is left as
            ' passed, which for ValidateFilePermissions is empty, so nothing is validated for that
            ' share.
            returnKeylist = deskkeyList
        Catch ex As Exception
            ValidationStatus = True
            ValidatorInfo.OpenValidatorStream.WriteLine("Accessing path " + targetDirectory + " resulted in error :" + Err.Description)
        End Try
        Exit Sub
    End Sub
#End Region

#Region "Multi Threading"
    ''' <summary>
    ''' Appends the direct subfolders of targetDirectory, then its direct files. A subfolder is
    ''' dropped when its path, as returned by GetPathNameFromUNCPath, starts with any entry of
    ''' SearchStartStringlist or ends with any entry of SearchEndStringlist, ignoring case; files
    ''' are never filtered. Example: with the start list holding "tmp", a returned path "TMP_old"
    ''' matches, and that subfolder is left out.
    ''' </summary>
    Private Sub CollectLevelFolderPathwithfile(ByVal targetDirectory As String, ByRef returnkeyList As List(Of String), ByRef ValidationStatus As Boolean)
        Dim fileEntries1 As String()
        Dim subdirectory1 As String
        Dim StrMainfile As String
        Dim strSearchstart As String
        Dim strSearchSubFolderLevelFilePathOfNTFSSecurity As String
        Dim strSearchEnd As String
        Try
            fileEntries1 = System.IO.Directory.GetDirectories(targetDirectory)
            For Each subdirectory1 In fileEntries1
                If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then
                    If SearchStartStringlist.Count <> 0 Then
                        For Each strSearchstart In SearchStartStringlist
                            strSearchSubFolderLevelFilePathOfNTFSSecurity = GetPathNameFromUNCPath(subdirectory1)
                            If strSearchSubFolderLevelFilePathOfNTFSSecurity.StartsWith(strSearchstart, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo SkipSingleFolder1
                            End If
                        Next
                    End If
                    If SearchEndStringlist.Count <> 0 Then
                        For Each strSearchEnd In SearchEndStringlist
                            strSearchSubFolderLevelFilePathOfNTFSSecurity = GetPathNameFromUNCPath(subdirectory1)
                            If strSearchSubFolderLevelFilePathOfNTFSSecurity.EndsWith(strSearchEnd, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo SkipSingleFolder1
                            End If
                        Next
                    End If
                End If
                returnkeyList.Add(subdirectory1)
SkipSingleFolder1:
            Next
            fileEntries1 = System.IO.Directory.GetFiles(targetDirectory)
            For Each StrMainfile In fileEntries1
                returnkeyList.Add(StrMainfile)
            Next
        Catch ex As Exception
            ' Entries added before the error stay in returnkeyList, so a failure while listing
            ' files still keeps the subfolders already added. The error is logged under the
            ' calling method's name.
            ValidationStatus = True
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CollectLevelFolderPathwithfileForValidation")
            Exit Sub
        End Try
        Exit Sub
    End Sub
#End Region

#End Region

#Region "Valid File Size"
    ''' <summary>
    ''' Reads the file's length through FileInfo and discards it. Every exception, a missing file
    ''' included, is swallowed with no log, and nothing is returned to the caller.
    ''' </summary>
    Public Sub IsValidFileSize1(ByRef FilePath As String)
        Dim isValid = False
        Try
            Dim info As New FileInfo(FilePath)

            Dim size = info.Length
        Catch ex As Exception
        End Try
    End Sub

    Public Function IsValidFileSize(ByRef FilePath As String) As Boolean
        Dim isValid = False
        Try
            Dim info As New FileInfo(FilePath)
            Dim size = info.Length
            ' Only sizes strictly below the threshold count as valid. Example: a 1,000,000-byte
            ' file returns True, while one of 2,100,000,000 bytes returns False. A missing or
            ' unreadable file makes FileInfo throw; the error is logged and the function also
            ' returns False.
            If size < 2040109465.6 Then
                isValid = True
            Else
                isValid = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsValidFileSize")
        End Try
        Return isValid
    End Function
#End Region

#Region "Database swapping"
    ''' <summary>
    ''' Advances the database name one step: NTFSSABR.ark becomes NTFSSABR1.ark and NTFSSABR3.ark
    ''' becomes NTFSSABR4.ark, up to NTFSSABR9.ark. Any name outside the listed cases, NTFSSABR9.ark
    ''' included, leaves strFileName empty, and that empty name is still passed to CheckDB, logged
    ''' and returned.
    ''' </summary>
    Public Function SwapDatabase(ByVal FileName As String) As String
        Dim strFileName As String = String.Empty
        Try
            Select Case FileName
                Case "NTFSSABR.ark"
                    strFileName = "NTFSSABR1.ark"
                Case "NTFSSABR1.ark"
                    strFileName = "NTFSSABR2.ark"
                Case "NTFSSABR2.ark"
                    strFileName = "NTFSSABR3.ark"
                Case "NTFSSABR3.ark"
                    strFileName = "NTFSSABR4.ark"
                Case "NTFSSABR4.ark"
                    strFileName = "NTFSSABR5.ark"
                Case "NTFSSABR5.ark"
                    strFileName = "NTFSSABR6.ark"
                Case "NTFSSABR6.ark"
                    strFileName = "NTFSSABR7.ark"
                Case "NTFSSABR7.ark"
                    strFileName = "NTFSSABR8.ark"
                Case "NTFSSABR8.ark"
                    strFileName = "NTFSSABR9.ark"
            End Select
            ' CheckDB runs on the new name's full path before the swap is logged. If it throws,
            ' the swap message is not written, but the new name is still returned.
            mFunctions.CheckDB(CurrentPath(strFileName))
            ' Logged with code 0 and the current time in the slot where the other calls pass
            ' "Built-in Reports".
            WriteToLog(0, "Database swapped from " + FileName + " to " + strFileName, DateTime.Now.ToString, "SwapDatabase")
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SwapDatabase")
        End Try
        Return strFileName
    End Function
#End Region

#Region "Check the selected acl type is basic permission"
    ''' <summary>
    ''' Returns True when any entry equals one of the listed basic names or the READ, WRITE or
    ''' READ_AND_WRITE constants. Once set, the flag is never cleared, and the loop still runs to
    ''' the end. An empty list returns False, and a Nothing list throws, is logged and also returns
    ''' False. Example: {"Full Control", "Modify"} gives True.
    ''' </summary>
    Public Function IsBasicPermission(ByVal strSecurity As List(Of String)) As Boolean
        Dim blnBasic As Boolean = False
        Try
            For Each Security As String In strSecurity
                Select Case Security
                    Case "Modify", "Read and Execute (List Folder Contents)", "Read,Write and Execute", READ, WRITE, READ_AND_WRITE
                        blnBasic = True
                End Select
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsBasicPermission")
        End Try
        Return blnBasic
    End Function
#End Region

#Region "Search all items from Dictionary by Equality permission"
    ''' <summary>
    ''' For each principal key in the users, groups and others dictionaries, fetches that SID's
    ''' stored permission string and passes it to one of two searches, which fill the matching Valid
    ''' and Extra dictionaries. The source dictionaries supply only their keys. An exception from
    ''' any principal stops all the rest, including the later categories.
    ''' </summary>
    Private Sub SearchAllItemsPermissionFromDictionary(ByRef dictUsersPermission As Dictionary(Of String, String), ByRef DictUserValidPermission As Dictionary(Of String, String), ByRef DictUserExtraPermission As Dictionary(Of String, String), ByRef dictGroupPermission As Dictionary(Of String, String), ByRef DictGroupValidPermission As Dictionary(Of String, String), ByRef DictGroupExtraPermission As Dictionary(Of String, String), ByRef dictOtherPermission As Dictionary(Of String, String), ByRef dictOtherValidPermission As Dictionary(Of String, String), ByRef dictOtherExtraPermission As Dictionary(Of String, String), ByRef strPath As String, ByRef strShare As String, ByVal strServername As String, ByVal strDomainName As String, ByVal StrbuiltDomain As String, ByVal strDCServer As String, ByVal blnBasic1 As Boolean, ByVal blnBasicPermission As Boolean, ByVal blnAccessDenied As Boolean)
        Dim strfileName As String = String.Empty
        Dim strFilePath As String = String.Empty
        Dim strSourcepath As String = String.Empty
        Dim strWshareName As String = String.Empty
        Dim ValidPermissions As New List(Of String)
        Dim RemovedPermissions As New List(Of String)
        Dim RemovedPermissionsString As New StringBuilder
        Dim strPermission As String = String.Empty
        Dim strUserSID As String
        Dim strUserPermission As String
        Dim strGroupPermission As String
        Dim strGroupSID As String
        Dim strOtherPermission As String
        Dim strOtherSID As String
        Try
            ' Not binds tighter than And, which binds tighter than Or, so this reads (Not
            ' AccountType) Or (AccountType And OnlyUsers): users are searched when no account type
            ' is set or when users are selected. Groups follow the same rule with OnlyGroup, and
            ' others are searched only when AccountType is off.
            If Not AccountType Or AccountType And OnlyUsers Then
                For Each strUserSID In dictUsersPermission.Keys
                    If Not String.IsNullOrEmpty(strUserSID) Then
                        strUserPermission = String.Empty
                        ' The SID's permission is looked up with the domain name into an emptied
                        ' string, and a SID with nothing stored is skipped.
                        GetStoredPermission(strUserSID, strDomainName, strUserPermission)
                        If Not String.IsNullOrEmpty(strUserPermission) Then
                            ' With some permission selected, NotExact set and the path not
                            ' access-denied, the broad search runs. With some permission selected
                            ' in any other case, the exact search runs. With none selected, the
                            ' broad search runs. Example: one basic permission, NotExact True and
                            ' blnAccessDenied True give the exact search. Only the broad search
                            ' receives IsBasic.
                            If (BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0) And (NotExact And Not blnAccessDenied) Then
                                SearchAllItemsForAllPrincipalPermissions(DictUserValidPermission, DictUserExtraPermission, SelectedAceTypes, strUserSID, strUserPermission, strServername, strPath, strShare, strDomainName, strDCServer, IsBasic, blnBasic1, blnBasicPermission)
                            ElseIf BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                SearchAllItemsForPrincipalPermissions(DictUserValidPermission, DictUserExtraPermission, SelectedAceTypes, strUserSID, strUserPermission, strServername, strPath, strShare, strDomainName, strDCServer, blnBasic1, blnBasicPermission)
                            Else
                                SearchAllItemsForAllPrincipalPermissions(DictUserValidPermission, DictUserExtraPermission, SelectedAceTypes, strUserSID, strUserPermission, strServername, strPath, strShare, strDomainName, strDCServer, IsBasic, blnBasic1, blnBasicPermission)
                            End If
                        End If
                    End If
                Next
            End If
            If Not AccountType Or AccountType And OnlyGroup Then
                For Each strGroupSID In dictGroupPermission.Keys
                    strGroupPermission = String.Empty
                    If Not String.IsNullOrEmpty(strGroupSID) Then
                        GetStoredPermission(strGroupSID, strDomainName, strGroupPermission)
                        If Not String.IsNullOrEmpty(strGroupPermission) Then
                            If (BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0) And (NotExact And Not blnAccessDenied) Then
                                SearchAllItemsForAllPrincipalPermissions(DictGroupValidPermission, DictGroupExtraPermission, SelectedAceTypes, strGroupSID, strGroupPermission, strServername, strPath, strShare, strDomainName, strDCServer, IsBasic, blnBasic1, blnBasicPermission)
                            ElseIf BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                SearchAllItemsForPrincipalPermissions(DictGroupValidPermission, DictGroupExtraPermission, SelectedAceTypes, strGroupSID, strGroupPermission, strServername, strPath, strShare, strDomainName, strDCServer, blnBasic1, blnBasicPermission)
                            Else
                                SearchAllItemsForAllPrincipalPermissions(DictGroupValidPermission, DictGroupExtraPermission, SelectedAceTypes, strGroupSID, strGroupPermission, strServername, strPath, strShare, strDomainName, strDCServer, IsBasic, blnBasic1, blnBasicPermission)
                            End If
                        End If
                    End If
                Next
            End If
            If Not AccountType Then
                For Each strOtherSID In dictOtherPermission.Keys
                    strOtherPermission = String.Empty
                    If Not String.IsNullOrEmpty(strOtherSID) Then
                        GetStoredPermission(strOtherSID, strDomainName, strOtherPermission)
                        If Not String.IsNullOrEmpty(strOtherPermission) Then
                            If (BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0) And (NotExact And Not blnAccessDenied) Then
                                SearchAllItemsForAllPrincipalPermissions(dictOtherValidPermission, dictOtherExtraPermission, SelectedAceTypes, strOtherSID, strOtherPermission, strServername, strPath, strShare, strDomainName, strDCServer, IsBasic, blnBasic1, blnBasicPermission)
                            ElseIf BasicPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                SearchAllItemsForPrincipalPermissions(dictOtherValidPermission, dictOtherExtraPermission, SelectedAceTypes, strOtherSID, strOtherPermission, strServername, strPath, strShare, strDomainName, strDCServer, blnBasic1, blnBasicPermission)
                            Else
                                SearchAllItemsForAllPrincipalPermissions(dictOtherValidPermission, dictOtherExtraPermission, SelectedAceTypes, strOtherSID, strOtherPermission, strServername, strPath, strShare, strDomainName, strDCServer, IsBasic, blnBasic1, blnBasicPermission)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsPermissionFromDictionary")
            Exit Sub
        Finally
            strfileName = Nothing
            strFilePath = Nothing
            strSourcepath = Nothing
            strWshareName = Nothing
        End Try
    End Sub
#End Region

#Region "Maps is used to search all items from Dictionary by Equality permission"
    ''' <summary>
    ''' Splits the stored string on "#", drops empty parts and keeps each distinct permission once,
    ''' in first-seen order, so "Read#Write##Read" gives Read, Write. When IsFullControlPermission
    ''' accepts the parts, the list instead holds only "Full Control" in an audit report and stays
    ''' empty otherwise.
    ''' </summary>
    Public Function SearchForAllEqualityPermissions(ByRef SelectedPermissions As List(Of String), ByVal ObjectSID As String, ByVal StoredPermissions As String, ByRef PresentPermissions As List(Of String), ByRef Extrapermissions As List(Of String)) As Boolean
        Dim StoredPermissionArray As String()
        Dim CurrentPresentPermissions As New List(Of String)
        Dim CurrentSelectedpermission As New List(Of String)
        Dim CurrentExtraPermissions As New List(Of String)
        Dim blnIdentical As Boolean
        Dim sk As String() = {"#"}
        Dim blnAllPermission As Boolean = False
        Try
            StoredPermissionArray = StoredPermissions.Split(sk, StringSplitOptions.RemoveEmptyEntries)
            If Not IsFullControlPermission(StoredPermissionArray) Then
                For Each Permission As String In StoredPermissionArray
                    If Not String.IsNullOrEmpty(Permission) Then
                        If Not CurrentPresentPermissions.Contains(Permission) Then
                            CurrentPresentPermissions.Add(Permission)
                        End If
                    End If
                Next
            Else
                If IsAuditReport = True Then
                    If Not CurrentPresentPermissions.Contains("Full Control") Then
                        CurrentPresentPermissions.Add("Full Control")
                    End If
                End If
            End If
            ' Clear empties the list object the caller passed before the ByRef parameter is
            ' pointed at the new list, so any other reference to the old list sees it empty. On an
            ' exception, such as a Nothing StoredPermissions making Split throw, neither line runs
            ' and PresentPermissions is left as it was.
            PresentPermissions.Clear()
            PresentPermissions = CurrentPresentPermissions
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForAllEqualityPermissions")
        End Try
    End Function
#End Region

End Class
