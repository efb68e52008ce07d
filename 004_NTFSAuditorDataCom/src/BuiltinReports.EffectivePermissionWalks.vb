' Reads NTFS access control from shared folders and files and writes report rows through
' StoreFolderProperties, StoreFolderSecurity and StoreAccountFilePermission.
' GetShareFolderPermissions loops over the share list and sets the shared strShareUNCPath. It then
' hands each share to ProcessEffectiveDirectory, which writes one folder through
' TraversalEffectivePermForFolders and recurses depth-first into its subfolders; the level
' variants follow the same pattern with a level check at each step. A second route uses two
' bounded dataflow pipelines: a Link method creates and joins a buffer and an action block, each
' posted item is processed by GetFolderObjectEffectivePermission or TraversalEffectiveFileAsync,
' and the matching wait method completes the buffer and awaits the action. Group expansion reads
' mlstPendingGroups, fills mlstExpandedMembers for each group from mdtMemberCache or
' GetMemberInformation, and writes one row per member, or one row with empty member fields when a
' group has none.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon
Imports System.Threading.Tasks.Dataflow
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class BuiltinReports

#Region " Variables Declaration "

    ''' <summary>
    ''' Holds the expanded members of the pending group being written. Items are read late-bound for
    ''' Members, Type and SubGroup. Both expansion methods call Clear on it, so it must already be a
    ''' list before they run.
    ''' </summary>
    Private mlstExpandedMembers As List(Of Object)
    ''' <summary>
    ''' SID text of the pending group being expanded. It is set just before mlstExpandedMembers is
    ''' filled for that group.
    ''' </summary>
    Private mstrMemberSid As String
    ''' <summary>
    ''' Cached membership rows, searched by ServerName and by UserName, which holds a group SID;
    ''' columns 2, 3 and 4 of a match feed WriteGroupMembersToList. Its Rows count is read without a
    ''' check, so it must be a table, possibly an empty one, before expansion runs.
    ''' </summary>
    Private mdtMemberCache As DataTable
    ''' <summary>
    ''' Gates the Report224 same-as-parent rows in the folder writers. It is read once before
    ''' GetSelectedAccountsFromDB is called and read again right after that call.
    ''' </summary>
    Private mblnSelectedAccountsFound As Boolean

    ''' <summary>
    ''' Groups waiting to be expanded into member rows. The list is created with the instance, so
    ''' Count can be read at once. Each entry supplies the server, share, folder, SID, permission,
    ''' access type and account type for its rows, and the expansion methods read entries without
    ''' removing them.
    ''' </summary>
    Private mlstPendingGroups As New List(Of GroupMemeberInfo)

    ''' <summary>
    ''' Bounded queue that feeds mEffectiveFolderAction. Each LinkToEffectivePermFolderDetails call
    ''' replaces it with a new block, and EffectiveFolderWaitAll completes it.
    ''' </summary>
    Private mEffectiveFolderBuffer As BufferBlock(Of FolderPipeline.FolderWorkItem)
    ''' <summary>
    ''' Runs TraverseEffectivePermissionFolderDetails, and through it
    ''' GetFolderObjectEffectivePermission, for each folder item taken from mEffectiveFolderBuffer.
    ''' Its Completion task is what EffectiveFolderWaitAll awaits.
    ''' </summary>
    Private mEffectiveFolderAction As ActionBlock(Of FolderPipeline.FolderWorkItem)

    ''' <summary>
    ''' File-side counterpart of mEffectiveFolderBuffer. LinkToEffectiveFileDetails creates it and
    ''' EffectiveFileDetails completes it.
    ''' </summary>
    Private mEffectiveFileBuffer As BufferBlock(Of FolderPipeline.FolderWorkItem)
    ''' <summary>
    ''' Runs TraverseEffectiveFileDetails, and through it TraversalEffectiveFileAsync, for each item
    ''' taken from mEffectiveFileBuffer.
    ''' </summary>
    Private mEffectiveFileAction As ActionBlock(Of FolderPipeline.FolderWorkItem)

#End Region

    ''' <summary>
    ''' Walks each share in varShareFoldersList and writes its folder rows through
    ''' ProcessEffectiveDirectory, awaiting one share before starting the next. The arrays
    ''' varEnumShareFolderslevel, varSubFolderlevelList and varShareDomainList are read at the same
    ''' index as the share. Each must be at least as long as varShareFoldersList, otherwise the
    ''' index throws and the catch ends the run for all remaining shares.
    ''' </summary>
    Public Async Function GetShareFolderPermissions(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object(), Optional varEnumIncludeUptoList As Object() = Nothing, Optional varEnumIncludeOnlyonList As Object() = Nothing, Optional varEnumIncludeAfterList As Object() = Nothing, Optional varEnumIncludeLeafList As Object() = Nothing) As Task
        Dim strSharePath As String = ""
        Dim lngLevel As Long
        Dim lngSubLevel As Long
        Dim blnSubFolderLevel As Boolean

        Dim blnEnumLevel As Boolean
        Dim blnEnumSubFolder As Boolean
        Dim intIndex As Integer = 0

        Dim blnAllPathsValid As Boolean = True
        Dim intPathCount As Integer = 0
        Dim strInvalidPaths As String = ""

        Try
            ' The folder step's writers read the tables and the database from these, as the other
            ' reports' collectors set them.
            MainTable = strTableName1
            mstrPermissionTable = strTableName2
            DatabaseName = "NTFSSABR.ark"
            ' strSuffix stays empty in this method, so the finished message is this sentence
            ' followed by a space and, when needed, " But " and the invalid-path list.
            Dim strCompletedMessage As String = "Successfully completed effective permissions for Share folders."
            Dim strSuffix As String = ""
            Dim intProcessed As Integer = 0

            ' The last valid share index, for example 2 for three shares. It is passed to
            ' CountShare unchanged on every pass.
            Dim intLastIndex As Integer = varShareFoldersList.Length - 1
            Dim intTotal As Integer

            For intIndex = 0 To varShareFoldersList.Length - 1
                ' The array elements are Object and are converted implicitly to String and
                ' Boolean. The flag arrays must therefore hold values that convert, such as True
                ' or "False".
                strSharePath = varShareFoldersList(intIndex)
                ' The folder writers read strShareUNCPath to derive the share name and to tell the
                ' share root from its subfolders. It must hold this share before
                ' ProcessEffectiveDirectory starts.
                strShareUNCPath = strSharePath
                blnEnumLevel = varEnumShareFolderslevel(intIndex)
                blnSubFolderLevel = varSubFolderlevelList(intIndex)
                ' CountShare receives the counters for every share before that share is processed.
                CountShare(intTotal, intProcessed, intLastIndex)

                ' blnEnumSubFolder becomes True when either flag is True, so the walk stays at the
                ' share root only when both flags are False. lngLevel keeps its default of 0, so
                ' lngSubLevel is 1 whenever it is set; the folder walk below does not receive it.
                blnEnumSubFolder = False
                If (blnSubFolderLevel = False) Then
                Else
                    lngSubLevel = lngLevel + 1
                    blnEnumSubFolder = True
                End If
                If (blnEnumLevel = False) Then
                Else
                    lngSubLevel = lngLevel + 1
                    blnEnumSubFolder = True
                End If

                ' intPathCount numbers the shares from 1 in list order. That number prefixes each
                ' invalid-path entry, so a failing third share adds a line that starts with "3-"
                ' between two line breaks.
                intPathCount = intPathCount + 1
                If (Not Directory.Exists(strSharePath)) Then
                    blnAllPathsValid = False
                    strInvalidPaths = strInvalidPaths & vbCrLf
                    strInvalidPaths += intPathCount & "-" & strSharePath & " - Invalid UNC path. Please check the shared folder path is valid or not."
                    strInvalidPaths += vbCrLf
                    ' ProcessEffectiveDirectory checks Directory.Exists itself and returns at
                    ' once. A missing share is therefore only reported in strInvalidPaths and
                    ' writes no rows.
                    Await ProcessEffectiveDirectory(blnEnumSubFolder, strSharePath, strSharePath, blnHideIdenticalPermissons, varShareDomainList(intIndex))
                Else
                    Await ProcessEffectiveDirectory(blnEnumSubFolder, strSharePath, strSharePath, blnHideIdenticalPermissons, varShareDomainList(intIndex))
                End If

            Next

            ' The completion message is written only when intProcessed equals intTotal + 1 after
            ' the loop. CountShare is the only call here that receives these counters.
            If (intProcessed = intTotal + 1) Then

                ' In this method blnAllPathsValid is False exactly when strInvalidPaths has text.
                ' Both routes that report invalid paths build the same " But " message.
                If (blnAllPathsValid = True) Then
                    If (strInvalidPaths = "") Then
                        strCompletedMessage = strCompletedMessage & " " & strSuffix
                    Else
                        strCompletedMessage = strCompletedMessage & " But " & strSuffix & " " & strInvalidPaths
                    End If
                Else
                    strCompletedMessage = strCompletedMessage & " But " & strSuffix & " " & strInvalidPaths
                End If

                ' The log line and the message are written only after every share has been walked,
                ' because each ProcessEffectiveDirectory call is awaited inside the loop.
                WriteToLog("Processing share folder permissions completed.")
                WriteToLog(strCompletedMessage, "Messagebox")
            End If
        Catch ex As Exception
            ' Any exception stops the remaining shares, including a conversion or index error on
            ' the input arrays. VB fills Err from the caught exception, so Err.Number matches ex.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetShareFolderPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Finds the first access rule on file strPath whose identity resolves to the SID in
    ''' strGorUname, and stores it as one permission row for batch lBatchno. strGorUname must be SID
    ''' text, because the SecurityIdentifier constructor throws on any other text and sends the call
    ''' to the catch. Although declared Async, it contains no Await, so all its work is done before
    ''' the Task is returned.
    ''' </summary>
    Private Async Function GetEffectiveFilePermissionsForAccount(ByVal strPath As String, ByVal strGorUname As String, ByVal fromServer As Boolean, ByVal lBatchno As Long, ByVal blnDomain As Boolean, ByVal strTable As String) As Task

        Try
            WriteToLog("Identifying Group/User file permissions for the folder :" & strPath)

            AllowRepaint()
            pPAQm = 0
            ' The account SID is parsed before the file is read, so a malformed strGorUname fails
            ' before any access control is fetched.
            Dim accountSid As SecurityIdentifier = New SecurityIdentifier(strGorUname)

            Dim accessRule As FileSystemAccessRule

            Dim objSecurity As FileSecurity = Nothing

            ' File.GetAccessControl reads the owner, group and access sections. A missing file or
            ' denied access throws here, and the call ends in the catch without writing anything.
            objSecurity = File.GetAccessControl(strPath)

            Dim inheritedFrom As Object = Nothing

            ' CanContinueScan is read once before the loop. A stop requested while the rules are
            ' being compared does not end this loop early.
            Dim blnResolveSid As Boolean = CanContinueScan()

            ' GetAccessRules(True, True, ...) returns both explicit and inherited rules with their
            ' identities as SecurityIdentifier. IdentityReference.Value is therefore already SID
            ' text when it is passed to GetIdentitySid.
            For Each accessRule In objSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))

                ' When CanContinueScan returns False, no rule is matched and nothing is written.
                If (blnResolveSid = True) Then

                    ' Every rule before the match costs one GetIdentitySid call, so a file with
                    ' many entries makes as many lookups.
                    Dim objSid As Object = GetIdentitySid(14, accessRule.IdentityReference.Value, blnDomain) ' Get the SID value for the current ace entry

                    ' The Object result is converted implicitly. If GetIdentitySid returns
                    ' Nothing, strObjSID is Nothing, the Equals call below throws, and the file
                    ' ends in the catch.
                    Dim strObjSID As String = objSid ' Bind Account type based on the SID value

                    ' String.Equals compares ordinally and is case-sensitive, so the two SIDs must
                    ' match in exact text form.
                    If (strObjSID.Equals(strGorUname)) Then

                        AllowRepaint()

                        Dim strPermission As String = GetRulePermissionText(strPath, accessRule) ' Convert the effective permission into a string value

                        ' Both calls append " *" to the permission text and pass the same values;
                        ' only the server case passes strTable. inheritedFrom is never assigned,
                        ' so StoreAccountFilePermission always receives Nothing for it.
                        If (fromServer) Then  'This part of code will be called only while scanning folders from Server.

                            StoreAccountFilePermission(strPath, blnDomain, accessRule.IdentityReference.Value, accessRule.AccessControlType.ToString(), strGorUname, accountSid.Value, BoolToString(0), (strPermission + " *"), BoolToString(IsInheritedFileKT(strPath, accessRule)), objSid, inheritedFrom, strTable, , , lBatchno)

                        Else  'This part of code will be called only while scanning folders from Explorer.

                            StoreAccountFilePermission(strPath, blnDomain, accessRule.IdentityReference.Value, accessRule.AccessControlType.ToString(), strGorUname, accountSid.Value, BoolToString(0), (strPermission + " *"), BoolToString(IsInheritedFileKT(strPath, accessRule)), objSid, inheritedFrom, , , , lBatchno)
                        End If
                        ' Because the loop stops at the first match, a second rule for the same
                        ' account, for example a Deny listed after an Allow, is not recorded.
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            ' The error is logged under GetEffectiveFilePermissions. Return inside an Async
            ' function completes the Task normally, so awaiting callers see no exception.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetEffectiveFilePermissions")
            Return
        End Try
    End Function

    ''' <summary>
    ''' Expands each entry of mlstPendingGroups into its group members and writes the rows through StoreFolderSecurity. Nothing
    ''' happens when mlstPendingGroups is empty.
    ''' </summary>
    Private Sub GetListedMemberInformation(ByVal strValue As String)

        Dim GroupName As String = ""
        Dim GroupType As String = ""
        Dim SubGroup As String = ""

        Try

            If (mlstPendingGroups.Count > 0) Then

                Dim blnSqlOpened As Boolean = False
                Dim sqlConn As SqlConnection = Nothing

                Dim blnOleDbOpened As Boolean = False
                Dim oledbConn As OleDbConnection = Nothing
                Dim memberRows() As DataRow = Nothing
                Dim blnCached As Boolean = False

                ' The backend decides which connection is opened: an OLE DB connection to the file
                ' found through CurrentPath(DatabaseName) for Access, otherwise a SQL connection.
                ' The connection that is not used stays Nothing, and both are passed to
                ' StoreFolderSecurity.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    blnOleDbOpened = mFunctions.OpenOLEDBConnection(oledbConn, CurrentPath(DatabaseName))
                Else
                    blnSqlOpened = mFunctions.OpenSQLConnection(sqlConn, ADConnectionManager.GetSQLDBName)
                End If

                ' If neither connection opens, no pending group is written, and this method logs
                ' nothing.
                If (blnOleDbOpened = True) Or (blnSqlOpened = True) Then

                    Dim memberInfo As GroupMemeberInfo
                    For Each memberInfo In mlstPendingGroups
                        ' CanContinueScan is checked for each group. A stop skips the remaining
                        ' groups, and the connection is still closed after the loop.
                        If CanContinueScan() Then

                            ' While mdtMemberCache has no rows, blnCached is never set and stays False, so
                            ' every member is resolved through GetMemberInformation.
                            If (mdtMemberCache.Rows.Count > 0) Then
                                ' Single quotes are doubled for the DataTable expression, so a
                                ' server name a'b becomes 'a''b'. UserName is matched against the
                                ' group's SID text.
                                Dim strFilter As String = "ServerName ='" & Replace(memberInfo.ServerName, "'", "''") & "' And  UserName = '" & Replace(memberInfo.strSidValue, "'", "''") & "'"
                                memberRows = mdtMemberCache.Select(strFilter)
                                If (memberRows.Length > 0) Then
                                    blnCached = True
                                Else
                                    blnCached = False
                                End If
                            End If

                            If (blnCached = True) Then
                                mstrMemberSid = memberInfo.strSidValue
                                ' mlstExpandedMembers is cleared before each member so that the rows written below
                                ' belong to this member only. mstrMemberSid holds the member's SID while
                                ' mlstExpandedMembers is being filled.
                                mlstExpandedMembers.Clear()
                                Dim intRow As Integer
                                For intRow = 0 To memberRows.Length - 1
                                    ' Cached rows hand their columns 2, 3 and 4 to WriteGroupMembersToList, so mdtMemberCache
                                    ' must keep those three columns at those positions.
                                    WriteGroupMembersToList(memberRows(intRow).Item(2), memberRows(intRow).Item(3), memberRows(intRow).Item(4))
                                Next
                            Else
                                mstrMemberSid = memberInfo.strSidValue

                                mlstExpandedMembers.Clear()
                                ' Whatever GetMemberInformation leaves in mlstExpandedMembers for
                                ' this group is what gets written below.
                                GetMemberInformation(mGlob.ObjectType.Group, memberInfo.strSidValue, memberInfo.ServerName)
                            End If

                            ' Each expanded member becomes its own row that repeats the group's
                            ' folder, SID, permission and access type. A group with five members
                            ' therefore yields five rows.
                            If (mlstExpandedMembers.Count > 0) Then
                                For Each memberItem As Object In mlstExpandedMembers
                                    ' Items in mlstExpandedMembers are read late-bound, so whatever WriteGroupMembersToList and
                                    ' GetMemberInformation add must expose Members, Type and
                                    ' SubGroup. A missing member throws, and the catch then ends
                                    ' the whole batch.
                                    GroupName = memberItem.Members
                                    GroupType = memberItem.Type
                                    SubGroup = memberItem.SubGroup
                                    StoreFolderSecurity(oledbConn, sqlConn, mstrPermissionTable, memberInfo.ServerName, memberInfo.strShareName, memberInfo.strFolderName, memberInfo.strFolderPath, memberInfo.strSidValue, memberInfo.strPermission, "", "", memberInfo.strAccessType, GroupName, GroupType, SubGroup, False, "", memberInfo.strAccountType)

                                Next
                            Else
                                ' A group that expands to no members still gets one row, with
                                ' empty member name, type and sub-group.
                                StoreFolderSecurity(oledbConn, sqlConn, mstrPermissionTable, memberInfo.ServerName, memberInfo.strShareName, memberInfo.strFolderName, memberInfo.strFolderPath, memberInfo.strSidValue, memberInfo.strPermission, "", "", memberInfo.strAccessType, "", "", "", False, "", memberInfo.strAccountType)
                            End If

                        End If

                    Next
                End If


                ' The connection is closed with the same backend test that chose which connection
                ' to open, so the matching close is called.
                If (blnOleDbOpened = True) Or (blnSqlOpened = True) Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        mFunctions.CloseOLEDBConnection(oledbConn)

                    Else
                        mFunctions.CloseSQLConnection(sqlConn, False)
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetListedMemberInformation")
        End Try

    End Sub

    ''' <summary>
    ''' Action-block body for folder items. The item's FolderName is passed as the folder path.
    ''' GetFolderObjectEffectivePermission runs to the end before this returns, so each item's work
    ''' is done synchronously on the block's worker thread. Nothing items are skipped.
    ''' </summary>
    Private Function TraverseEffectivePermissionFolderDetails(ByVal folderItem As FolderPipeline.FolderWorkItem) As Task

        Try
            If Not IsNothing(folderItem) Then

                GetFolderObjectEffectivePermission(folderItem.ServerName, folderItem.FolderName, folderItem.blnHidePerm, folderItem.DomainName)

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseEffetivePermissionFolderDetails")
        End Try

    End Function

    ''' <summary>
    ''' Waits until every folder item sent to mEffectiveFolderBuffer has been processed.
    ''' </summary>
    Public Async Function EffectiveFolderWaitAll() As Task

        Try
            ' Complete stops mEffectiveFolderBuffer from accepting items, so anything offered after this is declined.
            ' Awaiting mEffectiveFolderAction.Completion then waits until every buffered item has been handled. mEffectiveFolderBuffer and
            ' mEffectiveFolderAction must already exist from LinkToEffectivePermFolderDetails, otherwise the resulting
            ' exception is only logged. A fault inside mEffectiveFolderAction is rethrown by the Await and likewise
            ' only logged.
            mEffectiveFolderBuffer.Complete()
            Await mEffectiveFolderAction.Completion
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "EffectiveFolderWaitAll")
        End Try

    End Function


    ''' <summary>
    ''' Creates new blocks on every call and replaces any earlier pair. It must run before folder
    ''' items are posted, and again before a new run once EffectiveFolderWaitAll has completed the
    ''' old pair.
    ''' </summary>
    Private Sub LinkToEffectivePermFolderDetails() 'To link buffer and action block

        Try
            ' Both blocks are bounded to Environment.ProcessorCount items. The action block counts
            ' the items it is running against that bound and runs up to that many at once. On an
            ' 8-core machine that is at most 8 items in mEffectiveFolderAction and 8 waiting in mEffectiveFolderBuffer. Once both are
            ' full, Post on mEffectiveFolderBuffer returns False and SendAsync waits for room.
            mEffectiveFolderBuffer = New BufferBlock(Of FolderPipeline.FolderWorkItem)(New DataflowBlockOptions With {.BoundedCapacity = Environment.ProcessorCount})
            mEffectiveFolderAction = New ActionBlock(Of FolderPipeline.FolderWorkItem)(AddressOf TraverseEffectivePermissionFolderDetails, New ExecutionDataflowBlockOptions With {.BoundedCapacity = Environment.ProcessorCount, .MaxDegreeOfParallelism = Environment.ProcessorCount})
            ' PropagateCompletion makes mEffectiveFolderAction complete once mEffectiveFolderBuffer has been completed and drained, which
            ' is what EffectiveFolderWaitAll awaits.
            mEffectiveFolderBuffer.LinkTo(mEffectiveFolderAction, New DataflowLinkOptions With {.PropagateCompletion = True})
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "LinkToEffectivePermFolderDetails")
        End Try

    End Sub

    ''' <summary>
    ''' Writes the rows for one folder. It first gets the owner text from GetFolderOwner. It then
    ''' writes either the folder's own properties plus the per-account rows from
    ''' GetProcessUserAndGroupFromAceList, or a single same-as-parent row. Although Async, it
    ''' contains no Await, so it runs to the end before its Task is returned. Its steps match
    ''' GetFolderObjectEffectivePermission, which the dataflow route uses.
    ''' </summary>
    Public Async Function TraversalEffectivePermForFolders(ByVal strServerName As String, ByVal strFolderPath As String, ByVal blnHideIdenticalPerms As Boolean, ByVal StrDomainName As String) As Task

        Dim folderSecurity As DirectorySecurity = Nothing
        Dim strParentFolder As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim strFolderName As String = String.Empty
        Dim strAccountType As String = String.Empty

        Dim strInheritedPermission As String = String.Empty
        Dim strAccessType As String = String.Empty

        Dim strPermissionInfo As String = String.Empty
        Dim strParentPermission As String = String.Empty
        Dim strInherited As String = String.Empty

        Try

            Try

                ' The share name comes from strShareUNCPath, not from strFolderPath, so every
                ' folder under one share carries the same share name. Path.GetFileName keeps the
                ' text after the last separator.
                strShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
                strShareFolderName = Path.GetFileName(strShareFolderName)

                ' For strShareUNCPath itself, the folder name is its last path segment. For deeper folders,
                ' strParentFolder is the path without its last segment, with "\\" put back in
                ' front.
                If (String.Equals(strShareUNCPath, strFolderPath)) Then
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

                ' The listing is read only to bring errors to the surface. If it throws, the catch
                ' below logs the error and this folder gets no rows.
                If IncludeErrorDetails Then     ' Path too long error occurs from Built-in Reports
                    Dim subFolders As String() = Directory.GetDirectories(strFolderPath)
                End If

                ' Reads the folder's owner, group and access sections. A missing folder or denied
                ' access throws here, and the folder gets no rows.
                folderSecurity = Directory.GetAccessControl(strFolderPath)

                ' strPermissionInfo starts empty. It is handed to GetFolderOwner first and then to
                ' each store call below.
                GetFolderOwner(folderSecurity, strServerName, strPermissionInfo)

                ' In non-interactive runs, the folder path goes to ValidatorInfo's open stream and
                ' to the status file before any row is stored. A folder that fails later still
                ' appears there.
                If (IsInteractive = "N") Then
                    ValidatorInfo.OpenStream.WriteLine(strFolderPath)
                    WriteToStatusFile(ValidatorInfo, strFolderPath)
                End If

                ' When AllowOnlyNonsecurityAudit is False, the folder gets its own row through StoreFolderProperties, and GetProcessUserAndGroupFromAceList runs
                ' only if StoreFolderProperties returns True. When AllowOnlyNonsecurityAudit is True and blnHideIdenticalPerms is set,
                ' the folder gets no row at all.
                If Not AllowOnlyNonsecurityAudit(strFolderPath) Then
                    If StoreFolderProperties(MainTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strPermissionInfo, "", "", False) Then
                        Call GetProcessUserAndGroupFromAceList(strShareFolderName, strFolderName, strFolderPath, strServerName, strPermissionInfo, StrDomainName)
                    End If
                Else

                    If Not blnHideIdenticalPerms Then

                        ' In this branch strAccessType and strAccountType keep their String.Empty
                        ' start values, so the same-as-parent row is stored with an empty access
                        ' type and account type.
                        strParentPermission = SAME_AS_PARENT
                        strInheritedPermission = SAME_AS_PARENT
                        strInherited = YES


                        If (Not String.IsNullOrEmpty(ReportId)) Then

                            ' For Report224, rows are written only while mblnSelectedAccountsFound is True. If it is
                            ' False, GetSelectedAccountsFromDB is run for strShareUNCPath and the flag is
                            ' checked once more. The report id comparison ignores case.
                            If String.Equals(ReportId, "Report224", StringComparison.InvariantCultureIgnoreCase) Then

                                If (mblnSelectedAccountsFound = True) Then
                                    StoreFolderProperties(MainTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strPermissionInfo, "", strInheritedPermission, False)
                                    StoreFolderSecurity(mstrPermissionTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strInheritedPermission, strParentPermission, strInherited, strAccessType, strAccountType, "", "", "", False, "", strAccountType)
                                Else
                                    GetSelectedAccountsFromDB(ReportId, strShareUNCPath, MainTable, mstrPermissionTable)
                                    If (mblnSelectedAccountsFound = True) Then
                                        StoreFolderProperties(MainTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strPermissionInfo, "", strInheritedPermission, False)
                                        StoreFolderSecurity(mstrPermissionTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strInheritedPermission, strParentPermission, strInherited, strAccessType, strAccountType, "", "", "", False, "", strAccountType)

                                    End If
                                End If
                            Else
                                ' Any report other than Report224 writes the same-as-parent row
                                ' without further checks.
                                StoreFolderProperties(MainTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strPermissionInfo, "", strInheritedPermission, False)
                                StoreFolderSecurity(mstrPermissionTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strInheritedPermission, strParentPermission, strInherited, strAccessType, strAccountType, "", "", "", False, "", strAccountType)
                            End If
                        Else

                            ' With no ReportId set, the same-as-parent row is always written when
                            ' identical permissions are not hidden.
                            StoreFolderProperties(MainTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strPermissionInfo, "", strInheritedPermission, False)
                            StoreFolderSecurity(mstrPermissionTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strInheritedPermission, strParentPermission, strInherited, strAccessType, strAccountType, "", "", "", False, "", strAccountType)

                        End If

                    End If
                End If

            Catch ex As Exception
                ' Errors from this method are logged under the name
                ' GetFolderObjectEffectivePermission.
                Dim strError As String = String.Empty
                If Err.Number <> 0 Then
                    strError = Err.Description
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectEffectivePermission")
                End If
            End Try
        Finally
            folderSecurity = Nothing
            strParentFolder = Nothing
            strFolderName = Nothing
            strParentPermission = Nothing
            strAccessType = Nothing
            strInherited = Nothing
            strInheritedPermission = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Synchronous form of TraversalEffectivePermForFolders with the same steps, called once per
    ''' queued folder item. The action block runs up to Environment.ProcessorCount items at once.
    ''' Shared state it reads, such as strShareUNCPath, MainTable, ReportId and
    ''' mblnSelectedAccountsFound, can therefore be read by that many folders at the same time.
    ''' </summary>
    Private Sub GetFolderObjectEffectivePermission(ByVal strServerName As String, ByVal strFolderPath As String, ByVal blnHideIdenticalPerms As Boolean, ByVal StrDomainName As String)

        Dim folderSecurity As DirectorySecurity = Nothing
        Dim strParentFolder As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim strFolderName As String = String.Empty
        Dim strAccountType As String = String.Empty

        Dim strInheritedPermission As String = String.Empty
        Dim strAccessType As String = String.Empty

        Dim strPermissionInfo As String = String.Empty
        Dim strParentPermission As String = String.Empty
        Dim strInherited As String = String.Empty

        Try

            Try

                ' The share name is read from strShareUNCPath when the item runs, not when it is
                ' queued. That field must still hold the item's share while queued items are being
                ' processed.
                strShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
                strShareFolderName = Path.GetFileName(strShareFolderName)

                If (String.Equals(strShareUNCPath, strFolderPath)) Then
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

                ' As in TraversalEffectivePermForFolders, the listing is read only to bring errors
                ' to the surface; a throw here leaves this folder without rows.
                If IncludeErrorDetails Then     ' Path too long error occurs from Built-in Reports
                    Dim subFolders As String() = Directory.GetDirectories(strFolderPath)
                End If

                folderSecurity = Directory.GetAccessControl(strFolderPath)

                GetFolderOwner(folderSecurity, strServerName, strPermissionInfo)

                If (IsInteractive = "N") Then
                    ValidatorInfo.OpenStream.WriteLine(strFolderPath)
                    WriteToStatusFile(ValidatorInfo, strFolderPath)
                End If

                ' When AllowOnlyNonsecurityAudit is False, the account rows are written only if
                ' StoreFolderProperties reports success for the folder row.
                If Not AllowOnlyNonsecurityAudit(strFolderPath) Then
                    If StoreFolderProperties(MainTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strPermissionInfo, "", "", False) Then
                        Call GetProcessUserAndGroupFromAceList(strShareFolderName, strFolderName, strFolderPath, strServerName, strPermissionInfo, StrDomainName)
                    End If
                Else

                    If Not blnHideIdenticalPerms Then

                        strParentPermission = SAME_AS_PARENT
                        strInheritedPermission = SAME_AS_PARENT
                        strInherited = YES


                        If (Not String.IsNullOrEmpty(ReportId)) Then

                            If String.Equals(ReportId, "Report224", StringComparison.InvariantCultureIgnoreCase) Then

                                If (mblnSelectedAccountsFound = True) Then
                                    StoreFolderProperties(MainTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strPermissionInfo, "", strInheritedPermission, False)
                                    StoreFolderSecurity(mstrPermissionTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strInheritedPermission, strParentPermission, strInherited, strAccessType, strAccountType, "", "", "", False, "", strAccountType)
                                Else
                                    ' GetSelectedAccountsFromDB receives the share root
                                    ' strShareUNCPath, not this folder. Every Report224 folder
                                    ' that still finds the flag False makes this call.
                                    GetSelectedAccountsFromDB(ReportId, strShareUNCPath, MainTable, mstrPermissionTable)
                                    If (mblnSelectedAccountsFound = True) Then
                                        StoreFolderProperties(MainTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strPermissionInfo, "", strInheritedPermission, False)
                                        StoreFolderSecurity(mstrPermissionTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strInheritedPermission, strParentPermission, strInherited, strAccessType, strAccountType, "", "", "", False, "", strAccountType)

                                    End If
                                End If
                            Else
                                StoreFolderProperties(MainTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strPermissionInfo, "", strInheritedPermission, False)
                                StoreFolderSecurity(mstrPermissionTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strInheritedPermission, strParentPermission, strInherited, strAccessType, strAccountType, "", "", "", False, "", strAccountType)
                            End If
                        Else

                            StoreFolderProperties(MainTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strPermissionInfo, "", strInheritedPermission, False)
                            StoreFolderSecurity(mstrPermissionTable, strServerName, strShareFolderName, strFolderName, strFolderPath, strInheritedPermission, strParentPermission, strInherited, strAccessType, strAccountType, "", "", "", False, "", strAccountType)

                        End If

                    End If
                End If

            Catch ex As Exception
                Dim strError As String = String.Empty
                If Err.Number <> 0 Then
                    strError = Err.Description
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectEffectivePermission")
                End If
            End Try
        Finally
            folderSecurity = Nothing
            strParentFolder = Nothing
            strFolderName = Nothing
            strParentPermission = Nothing
            strAccessType = Nothing
            strInherited = Nothing
            strInheritedPermission = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first walk. It writes targetDirectory through TraversalEffectivePermForFolders and,
    ''' when blnEnumSubFolder is True, recurses into every subfolder at every depth. StrServerName
    ''' is passed unchanged to each folder; GetShareFolderPermissions passes the share path in this
    ''' argument.
    ''' </summary>
    Public Async Function ProcessEffectiveDirectory(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal Strdomainname As String) As Task
        Try
            ' A path that does not exist, or that disappeared after its parent was listed, returns
            ' without rows and without a log entry.
            If (Directory.Exists(targetDirectory)) Then
                Await TraversalEffectivePermForFolders(StrServerName, targetDirectory, lbhidesamperm, Strdomainname)
            Else
                Return
            End If
            If Not blnEnumSubFolder Then
                Return
            End If

            Dim subFolder As DirectoryInfo
            Dim folderInfo As DirectoryInfo
            Dim strPattern As String = "*"
            folderInfo = New DirectoryInfo(targetDirectory)
            ' GetDirectories lists only the direct children and builds the whole array before the
            ' loop starts. If the listing fails, for example on denied access, this folder's row
            ' is already written but none of its subfolders is visited. A child's own failures are
            ' caught inside its own call, so its siblings still run.
            For Each subFolder In folderInfo.GetDirectories(strPattern, SearchOption.TopDirectoryOnly)
                ' Each subfolder is awaited before the next one, so folders are written one at a
                ' time in listing order, each parent before its children.
                Await ProcessEffectiveDirectory(blnEnumSubFolder, subFolder.FullName, StrServerName, lbhidesamperm, Strdomainname)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessEffectiveDirectory")
        End Try
    End Function

    ''' <summary>
    ''' Like ProcessEffectiveDirectory, but with Level and lsubfolderlevel, which are read in
    ''' hundreds through integer division. With Level 0 and lsubfolderlevel 0, intSubLevel and
    ''' lngCurrentLevel are both 1, so each child gets lngDirLevel 0, which is below 1. The child is
    ''' then called with Level 0 and lsubfolderlevel 0, so the walk covers every depth just as
    ''' ProcessEffectiveDirectory does.
    ''' </summary>
    Public Async Function ProcessEffectiveDirectoryUptoLevel(ByVal Level As Long, ByVal lsubfolderlevel As Long, ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal Strdomainname As String) As Task
        Try
            If (Directory.Exists(targetDirectory)) Then

                Await TraversalEffectivePermForFolders(StrServerName, targetDirectory, lbhidesamperm, Strdomainname)


            Else
                Return
            End If
            If Not (blnEnumSubFolder) Then
                Return
            End If


            Dim subFolder As DirectoryInfo
            Dim folderInfo As DirectoryInfo
            Dim strPattern As String = "*"
            Dim lngDirLevel As Long = -1

            folderInfo = New DirectoryInfo(targetDirectory)

            'This code added since coming sub folder depth level is not working correctly.
            Dim intSubLevel As Integer = 1
            Dim intLevelValue As Integer = 0
            ' \ is integer division, so 0 and values up to 199 give an intSubLevel of 1, 250 gives
            ' 2 and 300 gives 3.
            If (lsubfolderlevel = 0) Then
                intSubLevel = 1
            Else
                intLevelValue = lsubfolderlevel \ 100
                If (intLevelValue = 0) Then
                    intSubLevel = 1
                Else
                    intSubLevel = intLevelValue
                End If
            End If

            Dim lngCurrentLevel As Long = 0
            ' Level is read the same way, with 0 mapped to 1. Children always receive lngDirLevel
            ' * 100, and lngDirLevel is 0 on the recursive path, so lngCurrentLevel is 1 below the
            ' first call.
            If (Level = 0) Then
                lngCurrentLevel = 1
            Else
                lngCurrentLevel = Level \ 100
                If (lngCurrentLevel = 0) Then
                    lngCurrentLevel = 1
                End If
            End If

            If (intSubLevel <> 1) Then
                For Each subFolder In folderInfo.GetDirectories(strPattern, SearchOption.TopDirectoryOnly)
                Next
            Else
                For Each subFolder In folderInfo.GetDirectories(strPattern, SearchOption.TopDirectoryOnly)
                    lngDirLevel = 1
                    If (lngCurrentLevel = intSubLevel) Then
                        lngDirLevel = 0
                    End If
                    If (lngDirLevel < intSubLevel) Then
                        ' lsubfolderlevel * 100 is passed down, so a nonzero value grows a
                        ' hundredfold per level; 150 reaches the child as 15000, which is read
                        ' there as 150. A value of 0 stays 0 at every depth.
                        Await ProcessEffectiveDirectoryUptoLevel(CLng(lngDirLevel * 100), CLng(lsubfolderlevel * 100), blnEnumSubFolder, subFolder.FullName, StrServerName, lbhidesamperm, Strdomainname)
                    Else
                        ' This Return leaves the method, not just the loop, so no later sibling is
                        ' visited. With Level 200 and lsubfolderlevel 0, lngCurrentLevel is 2,
                        ' lngDirLevel stays 1, and the call returns at its first child; the folder
                        ' itself is written but nothing below it.
                        Return
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessEffectiveDirectoryUptoLevel")
        End Try
    End Function

    ''' <summary>
    ''' Only-level variant: targetDirectory is written only when Level is 0, while any other Level
    ''' skips that write but still walks the subfolders. Recursive calls pass Level 0, so every
    ''' subfolder reached below the first call is written.
    ''' </summary>
    Public Async Function ProcessEffectiveDirectoryOnlyLevel(ByVal Level As Long, ByVal lsubfolderlevel As Long, ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal Strdomainname As String) As Task

        Try

            Dim subFolder As DirectoryInfo
            Dim folderInfo As DirectoryInfo
            Dim strPattern As String = "*"
            Dim lngDirLevel As Long = -1

            ' With Level 100, for example, the write for targetDirectory is skipped, but
            ' lngCurrentLevel is 1 below. All of its subfolders are then written, but not the
            ' folder itself.
            If (Level = 0) Then
                If (Directory.Exists(targetDirectory)) Then
                    Await TraversalEffectivePermForFolders(StrServerName, targetDirectory, lbhidesamperm, Strdomainname)


                Else
                    Return
                End If
            End If
            ' Only the Level 0 path checks that targetDirectory exists. On other paths a missing
            ' folder makes GetDirectories throw DirectoryNotFoundException, which the catch logs.
            If Not (blnEnumSubFolder) Then
                Return
            End If


            folderInfo = New DirectoryInfo(targetDirectory)

            'This code added since coming sub folder depth level is not working correctly.
            Dim intSubLevel As Integer = 1
            Dim intLevelValue As Integer = 0
            If (lsubfolderlevel = 0) Then
                intSubLevel = 1
            Else
                intLevelValue = lsubfolderlevel \ 100
                If (intLevelValue = 0) Then
                    intSubLevel = 1
                Else
                    intSubLevel = intLevelValue
                End If
            End If

            Dim lngCurrentLevel As Long = 0
            If (Level = 0) Then
                lngCurrentLevel = 1
            Else
                lngCurrentLevel = Level \ 100
                If (lngCurrentLevel = 0) Then
                    lngCurrentLevel = 1
                End If
            End If

            If (intSubLevel <> 1) Then
                For Each subFolder In folderInfo.GetDirectories(strPattern, SearchOption.TopDirectoryOnly)
                Next
            Else
                For Each subFolder In folderInfo.GetDirectories(strPattern, SearchOption.TopDirectoryOnly)
                    lngDirLevel = 1
                    If (lngCurrentLevel = intSubLevel) Then
                        lngDirLevel = 0
                    End If
                    If (lngDirLevel < intSubLevel) Then

                        ' With Level 200 and lsubfolderlevel 0, lngCurrentLevel is 2 and
                        ' lngDirLevel stays 1, so the method returns at the first child and writes
                        ' nothing at all.
                        Await ProcessEffectiveDirectoryOnlyLevel(CLng(lngDirLevel * 100), CLng(lsubfolderlevel * 100), blnEnumSubFolder, subFolder.FullName, StrServerName, lbhidesamperm, Strdomainname)
                    Else
                        Return
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessEffectiveDirectoryOnlyLevel")
        End Try

    End Function

    ''' <summary>
    ''' After-level variant. It writes targetDirectory first and then applies the same level
    ''' arithmetic and recursion as ProcessEffectiveDirectoryUptoLevel, so with Level 0 and
    ''' lsubfolderlevel 0 every folder at every depth is written.
    ''' </summary>
    Public Async Function ProcessEffectiveDirectoryAfterLevel(ByVal Level As Long, ByVal lsubfolderlevel As Long, ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal Strdomainname As String) As Task

        Try

            If (Directory.Exists(targetDirectory)) Then
                Await TraversalEffectivePermForFolders(StrServerName, targetDirectory, lbhidesamperm, Strdomainname)


            Else
                Return
            End If
            If Not (blnEnumSubFolder) Then
                Return
            End If


            Dim subFolder As DirectoryInfo
            Dim folderInfo As DirectoryInfo
            Dim strPattern As String = "*"
            Dim lngDirLevel As Long = -1

            folderInfo = New DirectoryInfo(targetDirectory)

            'This code added since coming sub folder depth level is not working correctly.
            Dim intSubLevel As Integer = 1
            Dim intLevelValue As Integer = 0
            If (lsubfolderlevel = 0) Then
                intSubLevel = 1
            Else
                ' Read in hundreds as in the other walks: 250 gives 2, and anything below 100
                ' gives 1.
                intLevelValue = lsubfolderlevel \ 100
                If (intLevelValue = 0) Then
                    intSubLevel = 1
                Else
                    intSubLevel = intLevelValue
                End If
            End If

            Dim lngCurrentLevel As Long = 0
            If (Level = 0) Then
                lngCurrentLevel = 1
            Else
                lngCurrentLevel = Level \ 100
                If (lngCurrentLevel = 0) Then
                    lngCurrentLevel = 1
                End If
            End If

            If (intSubLevel <> 1) Then
                For Each subFolder In folderInfo.GetDirectories(strPattern, SearchOption.TopDirectoryOnly)
                Next
            Else
                For Each subFolder In folderInfo.GetDirectories(strPattern, SearchOption.TopDirectoryOnly)
                    lngDirLevel = 1
                    If (lngCurrentLevel = intSubLevel) Then
                        lngDirLevel = 0
                    End If
                    If (lngDirLevel < intSubLevel) Then

                        ' Children are passed Level 0 whenever this call is reached, so below the
                        ' first call the lngCurrentLevel check always matches.
                        Await ProcessEffectiveDirectoryAfterLevel(CLng(lngDirLevel * 100), CLng(lsubfolderlevel * 100), blnEnumSubFolder, subFolder.FullName, StrServerName, lbhidesamperm, Strdomainname)
                    Else
                        Return
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessEffectiveDirectoryAfterLevel")
        End Try

    End Function

    Public Async Function ProcessEffectiveDirectoryLeafLevel(ByVal Level As Long, ByVal lsubfolderlevel As Long, ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByVal StrServerName As String, ByVal lbhidesamperm As Boolean, ByVal Strdomainname As String) As Task

        Try

            Dim subFolder As DirectoryInfo
            Dim folderInfo As DirectoryInfo
            Dim strPattern As String = "*"
            Dim lngDirLevel As Long = -1

            ' Only a call with blnEnumSubFolder True and lsubfolderlevel exactly 0 gets past this
            ' point; any nonzero lsubfolderlevel, even 50, returns here.
            If (blnEnumSubFolder = False) Then
                Return
            Else
                If Not (lsubfolderlevel = 0) Then
                    Return
                End If
            End If

            folderInfo = New DirectoryInfo(targetDirectory)

            'This code added since coming sub folder depth level is not working correctly.
            Dim intSubLevel As Integer = 1
            Dim intLevelValue As Integer = 0
            ' lsubfolderlevel must be 0 to reach this point, so intSubLevel is 1 here.
            If (lsubfolderlevel = 0) Then
                intSubLevel = 1
            Else
                intLevelValue = lsubfolderlevel \ 100
                If (intLevelValue = 0) Then
                    intSubLevel = 1
                Else
                    intSubLevel = intLevelValue
                End If
            End If

            Dim lngCurrentLevel As Long = 0
            If (Level = 0) Then
                lngCurrentLevel = 1
            Else

                lngCurrentLevel = Level \ 100

                If (lngCurrentLevel = 0) Then
                    lngCurrentLevel = 1
                End If
            End If


            If (intSubLevel <> 1) Then
                For Each subFolder In folderInfo.GetDirectories(strPattern, SearchOption.TopDirectoryOnly)
                Next
            Else
                For Each subFolder In folderInfo.GetDirectories(strPattern, SearchOption.TopDirectoryOnly)
                    lngDirLevel = 1
                    ' Any call whose Level maps to a lngCurrentLevel other than 1, such as Level
                    ' 200, returns at its first subfolder.
                    If Not (lngCurrentLevel = intSubLevel) Then
                        Return
                    End If

                    If (lngDirLevel < intSubLevel) Then

                        Await ProcessEffectiveDirectoryLeafLevel(CLng(lngDirLevel * 100), CLng(lsubfolderlevel * 100), blnEnumSubFolder, subFolder.FullName, StrServerName, lbhidesamperm, Strdomainname)
                    Else

                        Return
                    End If
                Next
            End If
        Catch ex As Exception
            ' Failures here are logged under the name ProcessEffectiveDirectoryOnlyLevel.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessEffectiveDirectoryOnlyLevel")
        End Try

    End Function

    ''' <summary>
    ''' Waits until every file item sent to mEffectiveFileBuffer has been processed.
    ''' </summary>
    Public Async Function EffectiveFileDetails() As Task
        Try

            ' Same rule as EffectiveFolderWaitAll: mEffectiveFileBuffer and mEffectiveFileAction must exist from
            ' LinkToEffectiveFileDetails, and after Complete no further file items are accepted.
            mEffectiveFileBuffer.Complete()
            Await mEffectiveFileAction.Completion

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "EffectiveFileDetails")
        End Try
    End Function

    ''' <summary>
    ''' Like LinkToEffectivePermFolderDetails, it creates new blocks on every call. It must run
    ''' before file items are posted, and again before a new run once EffectiveFileDetails has
    ''' completed the old pair.
    ''' </summary>
    Private Sub LinkToEffectiveFileDetails()      'To link buffer and action block

        Try

            mEffectiveFileBuffer = New BufferBlock(Of FolderPipeline.FolderWorkItem)(New DataflowBlockOptions With {.BoundedCapacity = Environment.ProcessorCount})
            ' Same bounds as the folder pipeline: at most Environment.ProcessorCount items running
            ' in mEffectiveFileAction and as many again waiting in mEffectiveFileBuffer.
            mEffectiveFileAction = New ActionBlock(Of FolderPipeline.FolderWorkItem)(AddressOf TraverseEffectiveFileDetails, New ExecutionDataflowBlockOptions With {.BoundedCapacity = Environment.ProcessorCount, .MaxDegreeOfParallelism = Environment.ProcessorCount})
            mEffectiveFileBuffer.LinkTo(mEffectiveFileAction, New DataflowLinkOptions With {.PropagateCompletion = True})

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "LinkToEffectiveFileDetails")
        End Try

    End Sub

    ''' <summary>
    ''' Handles one queued file item synchronously through TraversalEffectiveFileAsync. A Nothing item is ignored, and errors
    ''' are only logged.
    ''' </summary>
    Private Function TraverseEffectiveFileDetails(ByVal folderItem As FolderPipeline.FolderWorkItem) As Task
        Try
            If Not IsNothing(folderItem) Then

                ' TraversalEffectiveFileAsync is Async, so anything thrown inside it goes into its
                ' returned Task, which is not kept, and never reaches this catch. That method also
                ' catches its own errors.
                TraversalEffectiveFileAsync(folderItem.ServerName, folderItem.FolderName, folderItem.blnHidePerm, folderItem.DomainName)

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseEffectiveFileDetails")
        End Try

    End Function

    ''' <summary>
    ''' Reads the folder's access control and passes it to GetFolderOwner. It writes no folder row itself and,
    ''' having no awaits, completes synchronously.
    ''' </summary>
    Public Async Function TraversalEffectiveFileAsync(ByVal strServerName As String, ByVal strFolderPath As String, ByVal blnHideIdenticalPerms As Boolean, ByVal StrDomainName As String) As Task

        Dim folderSecurity As DirectorySecurity = Nothing
        Dim strParentFolder As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim strFolderName As String = String.Empty
        Dim strPermissionInfo As String = String.Empty

        Try


            Try

                strShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
                strShareFolderName = Path.GetFileName(strShareFolderName)

                If (String.Equals(strShareUNCPath, strFolderPath)) Then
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

                ' Reads the owner, group and access sections. A failure is logged under the name
                ' GetFolderObjectEffectivePermission, and the item ends without calling
                ' GetFolderOwner.
                folderSecurity = Directory.GetAccessControl(strFolderPath)


                GetFolderOwner(folderSecurity, strServerName, strPermissionInfo)


            Catch ex As Exception
                Dim strError As String = String.Empty
                If Err.Number <> 0 Then
                    strError = Err.Description
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectEffectivePermission")
                End If
            End Try
        Finally
            folderSecurity = Nothing
            strParentFolder = Nothing
            strShareFolderName = Nothing
            strFolderName = Nothing
            strPermissionInfo = Nothing
        End Try

    End Function

    ''' <summary>
    ''' File-side share walk with the same per-share loop and flag handling as
    ''' GetShareFolderPermissions. Each valid share goes to ProcessSubDirectory with the level, the
    ''' table names and the domain, while invalid shares are only reported and not passed on.
    ''' </summary>
    Public Async Function GetShareFilePermissionsAsync(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList As Object(), Optional varEnumIncludeUptoList As Object() = Nothing, Optional varEnumIncludeOnlyonList As Object() = Nothing, Optional varEnumIncludeAfterList As Object() = Nothing, Optional varEnumIncludeLeafList As Object() = Nothing) As Task

        Dim strSharePath As String = ""
        Dim lngLevel As Long
        Dim lngSubLevel As Long
        Dim blnSubFolderLevel As Boolean

        Dim blnEnumLevel As Boolean
        Dim blnEnumSubFolder As Boolean
        Dim intIndex As Integer = 0

        Dim blnAllPathsValid As Boolean = True
        Dim intPathCount As Integer = 0
        Dim strInvalidPaths As String = ""
        ' Unlike GetShareFolderPermissions, this method does not set MainTable,
        ' mstrPermissionTable or DatabaseName. The table names go straight to ProcessSubDirectory,
        ' with strTableName2 first.
        Try
            Dim strCompletedMessage As String = "Successfully Completed  effective permissions for Share folders."
            Dim strSuffix As String = ""
            Dim intLastIndex As Integer
            Dim intTotal As Integer

            intLastIndex = varShareFoldersList.Length - 1
            Dim intProcessed As Integer


            For intIndex = 0 To varShareFoldersList.Length - 1
                strSharePath = varShareFoldersList(intIndex)
                strShareUNCPath = strSharePath
                blnEnumLevel = varEnumShareFolderslevel(intIndex)
                blnSubFolderLevel = varSubFolderlevelList(intIndex)

                CountShare(intTotal, intProcessed, intLastIndex)

                blnEnumSubFolder = False
                If (blnSubFolderLevel = False) Then
                Else
                    ' lngLevel keeps its default of 0, so lngSubLevel becomes 1 here.
                    lngSubLevel = lngLevel + 1
                    blnEnumSubFolder = True
                End If
                If (blnEnumLevel = False) Then
                Else
                    lngSubLevel = lngLevel + 1
                    blnEnumSubFolder = True
                End If

                intPathCount = intPathCount + 1
                ' An invalid share only adds a numbered line to strInvalidPaths, for example one
                ' starting with "2-" for the second share. blnAllPathsValid stays True, so the
                ' message below reports invalid paths through the strInvalidPaths check.
                If (Not Directory.Exists(strSharePath)) Then
                    strInvalidPaths = strInvalidPaths & vbCrLf
                    strInvalidPaths += intPathCount & "-" & strSharePath & " - Invalid UNC path. Please check the shared folder path is valid or not..!" ' Formed the invalid path message

                Else

                    ' The call is awaited, so this share is finished before the next pass replaces
                    ' strShareUNCPath.
                    Await ProcessSubDirectory(strSharePath, blnEnumSubFolder, lngSubLevel, strSharePath, strTableName2, strTableName1, , blnHideIdenticalPermissons, varShareDomainList(intIndex))  ' Calling parent function to retrieve the file permissions

                End If
            Next

            ' Here the message is produced only when intTotal equals intProcessed, and it goes to
            ' ShowCompletedMessage together with strSuffix.
            If (intTotal = intProcessed) Then
                If (blnAllPathsValid = True) Then
                    If (strInvalidPaths = "") Then
                        strCompletedMessage = strCompletedMessage & " " & strSuffix
                    Else
                        strCompletedMessage = strCompletedMessage & " But " & strSuffix & " " & strInvalidPaths ' If invalid path found, then shown in completed message
                    End If
                Else
                    strCompletedMessage = strCompletedMessage & " But " & strSuffix & " " & strInvalidPaths ' If invalid path found, then shown in completed message
                End If

                WriteToLog("Processing  caching file permissions for share folders completed.")
                ' Unlike the folder walk, the finished text goes to ShowCompletedMessage together
                ' with strSuffix, which is empty here.
                ShowCompletedMessage(strCompletedMessage, strSuffix)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetShareFilePermissionsAsync")
        End Try
    End Function

    ''' <summary>
    ''' Same matching as GetEffectiveFilePermissionsForAccount: the first rule whose resolved SID
    ''' equals strGorUname is stored, and the loop exits. There is no Await, so the work is done
    ''' before the Task is returned. Errors are logged under GetEffectiveFilePermission, and the
    ''' Task still completes normally.
    ''' </summary>
    Private Async Function GetEffectiveFilePermissionForAccountAsync(ByVal strPath As String, ByVal strGorUname As String, ByVal fromServer As Boolean, ByVal lBatchno As Long, ByVal blnDomain As Boolean, ByVal strTable As String) As Task

        Try

            WriteToLog("Identifying Group/User file permissions for the folder :" & strPath)

            AllowRepaint()

            pPAQm = 0

            Dim accountSid As SecurityIdentifier = New SecurityIdentifier(strGorUname)

            Dim accessRule As FileSystemAccessRule

            Dim objSecurity As FileSecurity = Nothing

            ' A missing file or denied access throws here and ends the call in the catch, before
            ' any rule is compared.
            objSecurity = File.GetAccessControl(strPath)

            ' Read once before the loop, so a stop requested during the comparison does not cut
            ' the loop short.
            Dim blnResolveSid As Boolean = CanContinueScan()
            Dim inheritedFrom As Object = Nothing

            For Each accessRule In objSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))

                If (blnResolveSid = True) Then

                    Dim objSid As Object = GetIdentitySid(14, accessRule.IdentityReference.Value, blnDomain) ' Get the SID value for the current ace entry

                    Dim strObjSID As String = objSid ' Bind Account type based on the SID value

                    ' The comparison is ordinal and case-sensitive. If GetIdentitySid returns
                    ' Nothing, this line throws and the catch ends the file.
                    If (strObjSID.Equals(strGorUname)) Then

                        AllowRepaint()

                        Dim strPermission As String = GetRulePermissionText(strPath, accessRule) ' Convert the effective permission into a string value

                        If (fromServer) Then  'This part of code will be called only while scanning folders from Server.

                            StoreAccountFilePermission(strPath, blnDomain, accessRule.IdentityReference.Value, accessRule.AccessControlType.ToString(), strGorUname, accountSid.Value, BoolToString(0), (strPermission + " *"), BoolToString(IsInheritedFileKT(strPath, accessRule)), objSid, inheritedFrom, strTable, , , lBatchno)

                        Else  'This part of code will be called only while scanning folders from Explorer.

                            StoreAccountFilePermission(strPath, blnDomain, accessRule.IdentityReference.Value, accessRule.AccessControlType.ToString(), strGorUname, accountSid.Value, BoolToString(0), (strPermission + " *"), BoolToString(IsInheritedFileKT(strPath, accessRule)), objSid, inheritedFrom, , , , lBatchno)

                        End If
                        Exit For

                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetEffectiveFilePermission")
            Return
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetListedMemberInformation, but rows go through StoreFolderSecurity, whose argument list has no
    ''' empty string before the account type.
    ''' </summary>
    Private Sub GetListedMemberInformationForEffectiveFiles(ByVal strValue As String)

        Dim GroupName As String = ""
        Dim GroupType As String = ""
        Dim SubGroup As String = ""

        Try

            If (mlstPendingGroups.Count > 0) Then

                Dim blnSqlOpened As Boolean = False
                Dim sqlConn As SqlConnection = Nothing

                Dim blnOleDbOpened As Boolean = False
                Dim oledbConn As OleDbConnection = Nothing
                Dim memberRows() As DataRow = Nothing
                Dim blnCached As Boolean = False

                ' Same backend choice as GetListedMemberInformation: Access opens OLE DB on the
                ' file found through DatabaseName, and any other backend opens SQL.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    blnOleDbOpened = mFunctions.OpenOLEDBConnection(oledbConn, CurrentPath(DatabaseName))
                Else
                    blnSqlOpened = mFunctions.OpenSQLConnection(sqlConn, ADConnectionManager.GetSQLDBName)
                End If

                If (blnOleDbOpened = True) Or (blnSqlOpened = True) Then

                    Dim memberInfo As GroupMemeberInfo
                    For Each memberInfo In mlstPendingGroups
                        If CanContinueScan() Then

                            ' As in GetListedMemberInformation, blnCached is updated only while
                            ' mdtMemberCache has rows. memberRows comes from a filter on
                            ' ServerName and the group's SID, with single quotes doubled.
                            If (mdtMemberCache.Rows.Count > 0) Then
                                Dim strFilter As String = "ServerName ='" & Replace(memberInfo.ServerName, "'", "''") & "' And  UserName = '" & Replace(memberInfo.strSidValue, "'", "''") & "'"
                                memberRows = mdtMemberCache.Select(strFilter)
                                If (memberRows.Length > 0) Then
                                    blnCached = True
                                Else
                                    blnCached = False
                                End If
                            End If

                            If (blnCached = True) Then
                                mstrMemberSid = memberInfo.strSidValue
                                mlstExpandedMembers.Clear()
                                Dim intRow As Integer
                                For intRow = 0 To memberRows.Length - 1
                                    ' Columns 2, 3 and 4 of each cached row go to
                                    ' WriteGroupMembersToList, so the cache layout must keep them
                                    ' at those positions.
                                    WriteGroupMembersToList(memberRows(intRow).Item(2), memberRows(intRow).Item(3), memberRows(intRow).Item(4))
                                Next
                            Else
                                mstrMemberSid = memberInfo.strSidValue

                                mlstExpandedMembers.Clear()
                                GetMemberInformation(mGlob.ObjectType.Group, memberInfo.strSidValue, memberInfo.ServerName)
                            End If

                            If (mlstExpandedMembers.Count > 0) Then
                                For Each memberItem As Object In mlstExpandedMembers
                                    GroupName = memberItem.Members
                                    GroupType = memberItem.Type
                                    SubGroup = memberItem.SubGroup
                                    ' Here the account type follows False directly, so this call
                                    ' uses the 17-argument StoreFolderSecurity form rather than
                                    ' the 18-argument form used by GetListedMemberInformation.
                                    StoreFolderSecurity(oledbConn, sqlConn, mstrPermissionTable, memberInfo.ServerName, memberInfo.strShareName, memberInfo.strFolderName, memberInfo.strFolderPath, memberInfo.strSidValue, memberInfo.strPermission, "", "", memberInfo.strAccessType, GroupName, GroupType, SubGroup, False, memberInfo.strAccountType)

                                Next
                            Else
                                ' A group with no expanded members still produces one row with
                                ' empty member name, type and sub-group.
                                StoreFolderSecurity(oledbConn, sqlConn, mstrPermissionTable, memberInfo.ServerName, memberInfo.strShareName, memberInfo.strFolderName, memberInfo.strFolderPath, memberInfo.strSidValue, memberInfo.strPermission, "", "", memberInfo.strAccessType, "", "", "", False, memberInfo.strAccountType)
                            End If

                        End If

                    Next
                End If


                ' The connection is closed through the same backend test used to open it, so the
                ' matching close is called.
                If (blnOleDbOpened = True) Or (blnSqlOpened = True) Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        mFunctions.CloseOLEDBConnection(oledbConn)

                    Else
                        mFunctions.CloseSQLConnection(sqlConn, False)
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetListedMemberInformationForEffectiveFiles")
        End Try

    End Sub

End Class
