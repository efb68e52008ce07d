' Compares NTFS access rules between a source folder tree and a target folder tree.
' GetSubFolderListPermissionForCompareACLs lists folders on both sides and pairs those whose last
' path component matches, ignoring case. For each pair it reads the source and then the target
' through GetFoldersPermissionsForCompareACLs, which sets up domain credentials and a domain
' controller before GetFolderObjectPermissionsForCompareACLs reads the security descriptor and
' stores basic folder properties. ProcessAceListForCompareACLsShareFolders turns each access rule
' into a row of the source or target DataTable and calls ComparisonTable once both tables hold
' rows. mstrCompareSourceFolder or mstrCompareTargetFolder must be set before each read, because
' only those fields decide which table receives the rows.
Imports System.Text
Imports System.IO
Imports System.Security.AccessControl
Partial Public Class BuiltinReports

    ''' <summary>
    ''' Loop counter for copying rows out of mlvwFolderRules. Because it is a field, it is left
    ''' equal to the copied row count after each copy loop, including 0 when no rules were found.
    ''' </summary>
    Private mintCompareRuleIndex As Integer
    ''' <summary>
    ''' Scratch list holding one folder's rules. Item text is the translated account, followed by
    ''' the permission text, Allow/Deny, inherited flag and apply-to subitems. It is filled and
    ''' emptied within a single call of ProcessAceListForCompareACLsShareFolders.
    ''' </summary>
    Private mlvwFolderRules As New System.Windows.Forms.ListView
    ''' <summary>
    ''' Target-side folder about to be read. ProcessAceListForCompareACLsShareFolders compares it
    ''' with the folder path to route rows into mdtCompareTargetRules.
    ''' </summary>
    Private mstrCompareTargetFolder As String
    ''' <summary>
    ''' Source and target tree roots, used as progress-track headings and for the header-row test in
    ''' GetFoldersPermissionsForCompareACLs. The methods here read them but never assign them.
    ''' </summary>
    Private mstrCompareSourceRoot As String
    Private mstrCompareTargetRoot As String
    ''' <summary>
    ''' Accumulates the rule rows of every source folder read so far. Columns are added on first use
    ''' and rows are never removed here, so ComparisonTable is always given all source rows
    ''' collected during the run.
    ''' </summary>
    Private mdtCompareSourceRules As New System.Data.DataTable

#Region "Compare ACLs"

    ''' <summary>
    ''' Prepares domain access for one folder and then reads it. str_RootPath is passed on as the
    ''' server name, str_DestPath is the folder, and str_DestinationDomainName travels on as the
    ''' third argument of GetFolderObjectPermissionsForCompareACLs. Every exception is logged and
    ''' not rethrown, so a caller's loop keeps going.
    ''' </summary>
    Private Sub GetFoldersPermissionsForCompareACLs(ByVal str_RootPath As String, ByVal str_DestPath As String, ByVal str_DestinationDomainName As String)
        Dim bProcessEnable As Boolean
        Dim exitAssign As Boolean = False
        Dim bIsSameDomain As Boolean
        Dim res As mVariables.ConMGRConnectionStatusEnum
        Dim btn_Ok_Value As Object
        Dim Type As Object
        Dim arlist_Dest As New List(Of String)
        Dim ConnStatus As Object
        Dim wnd_h As Object = Nothing
        bProcessEnable = False
        Type = Nothing
        btn_Ok_Value = Nothing
        bIsSameDomain = False
        Dim b_Is_LocalHost_Dest As Boolean = False
        Dim ARKObj As Object
        Dim sp_Domain_Info As String()
        Dim btn_Ok_Value_Dest As Object
        Try
            ' mstrRootFolder is the folder currently being read, and the header row below shows
            ' it.
            mstrRootFolder = str_DestPath
            ' A non-empty domain equal, ignoring case, to the one the previous call assigned
            ' counts as the same domain. In that case the controller lookup is skipped and
            ' AssignedDomainController keeps its earlier value.
            If Not String.IsNullOrEmpty(AssignedDomainName) AndAlso String.Equals(str_DestinationDomainName, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                bIsSameDomain = True
            End If
            AssignedDomainName = str_DestinationDomainName
            ' Credentials are cleared on every call, same domain or not, so they are always looked
            ' up again further down.
            mstrDomainUserName = String.Empty
            mstrDomainPassword = String.Empty
            If Not String.IsNullOrEmpty(str_DestinationDomainName) AndAlso bIsSameDomain = False Then
                ' Late-bound COM object used only for the domain-controller lookup. It is released
                ' right after GetDcName.
                ARKObj = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                With ARKObj
                    .WndHandle = 0
                    .ErrorLogFileName = Me.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
                    .DBFileName = Me.CurrentPath("Reports")
                End With
                sp_Domain_Info = str_DestinationDomainName.Split("\"c)
                AssignedDomainName = str_DestinationDomainName
                mstrDomainUserName = String.Empty
                mstrDomainPassword = String.Empty
                ' AssignedDomainController is passed as the output of GetDcName. Every pair of
                ' backslashes and the surrounding spaces are then removed, so "\\DC01 " becomes
                ' "DC01".
                ARKObj.GetDcName(str_DestinationDomainName, Nothing, AssignedDomainController)
                ARKObj = Nothing
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
                ' An empty controller name is only logged, and the folder read still goes ahead.
                If AssignedDomainController = "" Then
                    Me.WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFolderPermissions")
                End If
            End If
            res = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
            bProcessEnable = True
            ' Only interactive runs resolve credentials and connect. A non-interactive run just
            ' records whether HasRights("") holds.
            If Me.IsInteractive = "Y" Then
                If Not String.IsNullOrEmpty(AssignedDomainName) Then
                    ' Stored credentials for the domain are fetched first. IsLocalBinding is read
                    ' right after and handed to ConnectToComputer.
                    NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, mstrDomainUserName, mstrDomainPassword)
                    b_Is_LocalHost_Dest = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding
                End If
                ' And evaluates all three operands, so HasRights runs on every interactive call. A
                ' connection is attempted only when HasRights is False and neither a user name nor
                ' a password was found; otherwise the domain is marked as connected.
                If Not Me.HasRights("") And String.IsNullOrEmpty(mstrDomainUserName) And String.IsNullOrEmpty(mstrDomainPassword) Then
                    ConnStatus = mobjDomainConnectionManager.GetConnectionStatus(AssignedDomainName)
                    btn_Ok_Value_Dest = Nothing
                    ' Credentials already held by the connection manager for this domain replace
                    ' the empty ones when present.
                    If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, btn_Ok_Value_Dest) Then
                        mstrDomainUserName = btn_Ok_Value_Dest.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        mstrDomainPassword = btn_Ok_Value_Dest.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                        btn_Ok_Value_Dest = Nothing
                    End If
                    ' A cancelled login skips the connect, leaving mblnDomainConnected as the previous call set
                    ' it.
                    If Not (ConnStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled) Then
                        ' Connects with the WMI namespace root\cimv2. When ConnectToComputer sets
                        ' exitAssign, the credentials are read back from the connection object
                        ' afterwards.
                        mblnDomainConnected = ConnectToComputer(mobjDomainConnectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", mstrDomainUserName, mstrDomainPassword, Type, bProcessEnable, Me.MainWindowHandle, res, exitAssign, wnd_h, b_Is_LocalHost_Dest)
                        If exitAssign = True Then
                            If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, btn_Ok_Value) Then
                                mstrDomainUserName = btn_Ok_Value.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                mstrDomainPassword = btn_Ok_Value.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                btn_Ok_Value = Nothing
                            End If
                        End If
                    End If
                Else
                    mblnDomainConnected = True
                End If
            Else
                mblnHasRights = HasRights("")
            End If
            ' A header row with the path in both columns is written when the path equals either
            ' mstrCompareSourceRoot or mstrCompareTargetRoot. The read below happens either way.
            If (String.Equals(mstrCompareSourceRoot, str_DestPath, StringComparison.InvariantCultureIgnoreCase) Or String.Equals(mstrCompareTargetRoot, str_DestPath, StringComparison.InvariantCultureIgnoreCase)) Then
                ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)
            End If
            ' str_DestinationDomainName lands in the callee's rootPath parameter and is passed
            ' through unchanged to ProcessAceListForCompareACLsShareFolders.
            GetFolderObjectPermissionsForCompareACLs(str_RootPath, str_DestPath, str_DestinationDomainName)
        Catch ex As Exception
            Me.WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetFoldersPermissionsForCompareACLs")
        End Try
    End Sub

    ''' <summary>
    ''' Walks both trees in one of four modes and reads every name-matched pair. The first True
    ''' flag, in the order chkFolderPaths, chkSharePrmsion, chkReadOwnPermission,
    ''' chkChangePermission, picks the listing helper; with IncludeSubFolder off or no flag set,
    ''' nothing is read. arList needs at least two items: arList(0) goes with source folders and
    ''' arList(1) with target folders. A shorter list throws and is logged.
    ''' </summary>
    Private Sub GetSubFolderListPermissionForCompareACLs(ByVal str_RootPath As String, ByVal str_DestPath As String, ByRef chkFolderPaths As Boolean, ByRef chkSharePrmsion As Boolean, ByRef chkReadOwnPermission As Boolean, ByRef chkChangePermission As Boolean, ByRef lngCount As Long, ByRef arList As List(Of String))
        Dim arlist_Src As New List(Of String)
        Dim arlist_Dest As New List(Of String)
        Dim spSource As String() = Nothing
        Dim spDest As String() = Nothing
        Dim errPath As String = String.Empty
        Dim sourceServer As String = ""
        Dim sourcePath As String = ""
        Dim destPath As String = ""
        Try
            sourcePath = arList(0).ToString()
            destPath = arList(1).ToString()
            ' Every source path is checked against every target path. A source folder is therefore
            ' read once per matching target name, and a target once per matching source. For
            ' example, sources A\X and B\X with target C\X read C\X twice, and
            ' IsAlreadyFoldersUpdated is consulted before anything is stored again.
            If Me.IncludeSubFolder And chkFolderPaths Then
                ProcessFoldersUptoNLevels(str_RootPath, 0, arlist_Src)
                ProcessFoldersUptoNLevels(str_DestPath, 0, arlist_Dest)
                For Each path As String In arlist_Src
                    For Each dest_Path As String In arlist_Dest
                        ' Any non-blank text in CancelTextBox ends the whole walk at once with mblnStopRequested set.
                        ' The check runs for each pair, and pairs already written stay in the
                        ' report.
                        If Not CancelTextBox Is Nothing AndAlso (Not String.IsNullOrEmpty(CancelTextBox.Text.Trim())) Then
                            mblnStopRequested = True
                            Return
                        Else
                            ' Only the last path component is compared, ignoring case, so folders
                            ' at different depths or under different parents can pair up.
                            If String.Equals(System.IO.Path.GetFileName(path), System.IO.Path.GetFileName(dest_Path), StringComparison.InvariantCultureIgnoreCase) Then
                                spSource = path.Split("\"c)
                                spDest = dest_Path.Split("\"c)
                                ShowDetailedProgressTrack(mstrCompareSourceRoot, System.IO.Path.GetFileName(path), "", False, False)
                                ' A path exactly equal to str_RootPath is skipped. This test is
                                ' case-sensitive, so a root listed with different casing would
                                ' still be read.
                                If Not (String.Equals(str_RootPath, path)) Then
                                    ' Must be set before the read, because it routes the rules
                                    ' into mdtCompareSourceRules.
                                    mstrCompareSourceFolder = path
                                    ' The server part of the UNC path becomes the server-name
                                    ' argument of the read.
                                    errPath = GetServerNameFromUNCPath(path)
                                    Me.GetFoldersPermissionsForCompareACLs(errPath, path, sourcePath)
                                End If
                                ShowDetailedProgressTrack(mstrCompareTargetRoot, System.IO.Path.GetFileName(dest_Path), "", False, False)
                                If Not (String.Equals(str_DestPath, dest_Path)) Then
                                    ' Set before the read so the rules are routed into
                                    ' mdtCompareTargetRules.
                                    mstrCompareTargetFolder = dest_Path
                                    errPath = GetServerNameFromUNCPath(dest_Path)
                                    Me.GetFoldersPermissionsForCompareACLs(errPath, dest_Path, destPath)
                                End If
                            End If
                        End If
                    Next
                Next
            ElseIf Me.IncludeSubFolder And chkSharePrmsion Then
                ' Same pairing as the first mode, but the folders are listed by
                ' ProcessFoldersOnlyNLevels.
                ProcessFoldersOnlyNLevels(str_RootPath, 0, arlist_Src)
                ProcessFoldersOnlyNLevels(str_DestPath, 0, arlist_Dest)
                For Each path As String In arlist_Src
                    For Each dest_Path As String In arlist_Dest
                        If Not CancelTextBox Is Nothing AndAlso (Not String.IsNullOrEmpty(CancelTextBox.Text.Trim())) Then
                            mblnStopRequested = True
                            Return
                        Else
                            If String.Equals(System.IO.Path.GetFileName(path), System.IO.Path.GetFileName(dest_Path), StringComparison.InvariantCultureIgnoreCase) Then
                                spSource = path.Split("\"c)
                                spDest = dest_Path.Split("\"c)
                                ShowDetailedProgressTrack(mstrCompareSourceRoot, System.IO.Path.GetFileName(path), "", False, False)
                                If Not (String.Equals(str_RootPath, path)) Then
                                    mstrCompareSourceFolder = path
                                    errPath = GetServerNameFromUNCPath(path)
                                    Me.GetFoldersPermissionsForCompareACLs(errPath, path, sourcePath)
                                End If
                                ShowDetailedProgressTrack(mstrCompareTargetRoot, System.IO.Path.GetFileName(dest_Path), "", False, False)
                                If Not (String.Equals(str_DestPath, dest_Path)) Then
                                    mstrCompareTargetFolder = dest_Path
                                    errPath = GetServerNameFromUNCPath(dest_Path)
                                    Me.GetFoldersPermissionsForCompareACLs(errPath, dest_Path, destPath)
                                End If
                            End If
                        End If
                    Next
                Next
            ElseIf Me.IncludeSubFolder And chkReadOwnPermission Then
                ' Same pairing again, with the folders listed by ProcessFolderAfterNLevles.
                ProcessFolderAfterNLevles(str_RootPath, 0, arlist_Src)
                ProcessFolderAfterNLevles(str_DestPath, 0, arlist_Dest)
                For Each path As String In arlist_Src
                    For Each dest_Path As String In arlist_Dest
                        If Not CancelTextBox Is Nothing AndAlso (Not String.IsNullOrEmpty(CancelTextBox.Text.Trim())) Then
                            mblnStopRequested = True
                            Return
                        Else
                            If String.Equals(System.IO.Path.GetFileName(path), System.IO.Path.GetFileName(dest_Path), StringComparison.InvariantCultureIgnoreCase) Then
                                spSource = path.Split("\"c)
                                spDest = dest_Path.Split("\"c)
                                ShowDetailedProgressTrack(mstrCompareSourceRoot, System.IO.Path.GetFileName(path), "", False, False)
                                If Not (String.Equals(str_RootPath, path)) Then
                                    mstrCompareSourceFolder = path
                                    errPath = GetServerNameFromUNCPath(path)
                                    Me.GetFoldersPermissionsForCompareACLs(errPath, path, sourcePath)
                                End If
                                ShowDetailedProgressTrack(mstrCompareTargetRoot, System.IO.Path.GetFileName(dest_Path), "", False, False)
                                If Not (String.Equals(str_DestPath, dest_Path)) Then
                                    mstrCompareTargetFolder = dest_Path
                                    errPath = GetServerNameFromUNCPath(dest_Path)
                                    Me.GetFoldersPermissionsForCompareACLs(errPath, dest_Path, destPath)
                                End If
                            End If
                        End If
                    Next
                Next
            ElseIf Me.IncludeSubFolder And chkChangePermission Then
                ' Leaf mode lists folders with ProcessFolderLeafNLevels, which takes no starting
                ' level.
                ProcessFolderLeafNLevels(str_RootPath, arlist_Src)
                ProcessFolderLeafNLevels(str_DestPath, arlist_Dest)
                For Each path As String In arlist_Src
                    For Each dest_Path As String In arlist_Dest
                        If Not CancelTextBox Is Nothing AndAlso (Not String.IsNullOrEmpty(CancelTextBox.Text.Trim())) Then
                            mblnStopRequested = True
                            Return
                        Else
                            If String.Equals(System.IO.Path.GetFileName(path), System.IO.Path.GetFileName(dest_Path), StringComparison.InvariantCultureIgnoreCase) Then
                                ShowDetailedProgressTrack(mstrCompareSourceRoot, System.IO.Path.GetFileName(path), "", False, False)
                                If Not (String.Equals(str_RootPath, path)) Then
                                    mstrCompareSourceFolder = path
                                    errPath = GetServerNameFromUNCPath(path)
                                    Me.GetFoldersPermissionsForCompareACLs(errPath, path, sourcePath)
                                End If
                                ShowDetailedProgressTrack(mstrCompareTargetRoot, System.IO.Path.GetFileName(dest_Path), "", False, False)
                                If Not (String.Equals(str_DestPath, dest_Path)) Then
                                    mstrCompareTargetFolder = dest_Path
                                    errPath = GetServerNameFromUNCPath(dest_Path)
                                    Me.GetFoldersPermissionsForCompareACLs(errPath, dest_Path, destPath)
                                    ' Leaves the target loop after the first target actually read,
                                    ' so in this mode each source folder is paired with at most
                                    ' one target. A matching target equal to str_DestPath does not
                                    ' end the loop.
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            ' Exceptions from the listing helpers, the progress output or the path parsing end the
            ' walk here, and pairs already read keep their rows. A failing folder read is caught
            ' inside GetFoldersPermissionsForCompareACLs, so the loop continues past it.
            Me.WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetSubFolderListPermissionForCompareACLs")
        End Try
    End Sub

    ''' <summary>
    ''' Reads one folder's security descriptor and, unless the folder was already handled, stores
    ''' its basic properties and its rule list. str_ServerName is the server name, str_FolderPath is
    ''' the folder, and rootPath is only passed through.
    ''' </summary>
    Private Sub GetFolderObjectPermissionsForCompareACLs(ByVal str_ServerName As String, ByVal str_FolderPath As String, ByVal rootPath As String)
        Dim accessControlList As AuthorizationRuleCollection
        Dim directorySecurity As DirectorySecurity = Nothing
        accessControlList = Nothing
        Dim mainStr As String = String.Empty
        Dim str_ShareName As String = String.Empty
        Dim FD As String = String.Empty
        Dim str_DestinationParentFolder As String = String.Empty
        Dim str_ParentFolder As String = String.Empty
        Dim str_DestinationFolder As String = String.Empty
        Dim str_Folder As String = String.Empty
        Dim str_DestinationPermission As String = String.Empty
        Dim str_Permission As String = String.Empty
        Dim totalNamesArr_ As String()
        Try
            ' The share name comes from CurrentRootPath, not from the folder being read, so all
            ' folders under one CurrentRootPath get the same share name.
            str_ShareName = GetShareFolderNameFromUNCPath(CurrentRootPath)
            str_ShareName = System.IO.Path.GetFileName(str_ShareName)
            ' FD, the last component of the folder's share-relative path, is computed the same way
            ' in both branches and ends up in the Sub-Folders column.
            If String.Equals(CurrentRootPath, str_FolderPath) Then
                mainStr = CurrentRootPath
                FD = GetShareFolderNameFromUNCPath(str_FolderPath)
                FD = System.IO.Path.GetFileName(FD)
            Else
                mainStr = GetShareFolderNameFromUNCPath(str_FolderPath)
                mainStr = System.IO.Path.GetDirectoryName(mainStr)
                mainStr = "\\" & mainStr
                FD = GetShareFolderNameFromUNCPath(str_FolderPath)
                FD = System.IO.Path.GetFileName(FD)
            End If
            ' With IncludeErrorDetails set, a folder whose children cannot be listed throws here.
            ' That exception goes to the Catch and is logged before any rules are read.
            If IncludeErrorDetails Then
                totalNamesArr_ = System.IO.Directory.GetDirectories(str_FolderPath)
            End If
            ' This read includes both explicit and inherited rules. The rules that are stored are
            ' read again in ProcessAceListForCompareACLsShareFolders, where ExcludeInheritance
            ' applies.
            directorySecurity = System.IO.Directory.GetAccessControl(str_FolderPath)
            accessControlList = directorySecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            ' str_Permission is handed to GetFolderOwner along with the security descriptor, then
            ' passed to the stored folder properties and the rule processing.
            GetFolderOwner(directorySecurity, str_ServerName, str_Permission)

            ' Non-interactive runs write each folder path to the validator stream and the status
            ' file before storing anything.
            If Me.IsInteractive = "N" Then
                Me.ValidatorInfo.OpenStream.WriteLine(str_FolderPath)
                Me.WriteToStatusFile(ValidatorInfo, str_FolderPath)
            End If
            ' When IsAlreadyFoldersUpdated returns True for the path, nothing is stored or
            ' compared for it. Otherwise the rules are processed only if
            ' StoreBasicCompareFolderProperties returns True.
            If Not IsAlreadyFoldersUpdated(str_FolderPath) Then
                If StoreBasicCompareFolderProperties(Me.MainTable, str_ServerName, str_ShareName, FD, str_FolderPath, str_Permission, False) Then
                    ' The arguments shift position: in the callee, rootPath receives
                    ' str_FolderPath, folder_path receives str_ServerName and FolderServerName
                    ' receives FD.
                    ProcessAceListForCompareACLsShareFolders(str_ShareName, FD, str_FolderPath, str_ServerName, str_Permission, rootPath)
                End If
            End If
        Catch ex As Exception
            Dim str_err As String = String.Empty
            ' An exception whose Err.Number is zero is dropped without a log entry.
            If Not (Err.Number) = 0 Then
                str_err = Err.Description
                Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForCompareACLs")
            End If
        Finally
            directorySecurity = Nothing
            accessControlList = Nothing
            mainStr = Nothing
            FD = Nothing
            str_Folder = Nothing
            str_DestinationFolder = Nothing
            str_ParentFolder = Nothing
            str_DestinationParentFolder = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lists one folder's rules into mdtCompareSourceRules (source) or mdtCompareTargetRules (target), then compares the tables once
    ''' both hold rows.
    ''' </summary>
    Private Sub ProcessAceListForCompareACLsShareFolders(ByRef str_ShareName As String, ByRef FolderServerName As String, ByRef rootPath As String, ByRef folder_path As String, ByRef str_Permission As String, ByRef str_DomainName As String)
        Dim inclInhtincs As Boolean
        Dim bFlag As Boolean
        Dim lv As System.Windows.Forms.ListViewItem
        Dim htAcListview As System.Windows.Forms.ListView
        Dim bHasCustomPerms As Boolean
        Dim accessControlList As AuthorizationRuleCollection
        Dim directorySecurity As DirectorySecurity = Nothing
        accessControlList = Nothing
        Dim str_ServerName As String = String.Empty
        Dim principalSid As String = String.Empty
        Dim str_Grp As String = String.Empty
        Dim inheritanceInfo As String = String.Empty
        Dim fullPerm As String = String.Empty
        Dim comp As String = String.Empty
        Dim shareName As String = String.Empty
        Dim str_ApplyTo As String = String.Empty
        inclInhtincs = False
        lv = New System.Windows.Forms.ListViewItem
        htAcListview = New System.Windows.Forms.ListView
        bFlag = False
        bHasCustomPerms = False
        Dim str_Perm As String = String.Empty
        Dim ItemCount As Integer
        Dim ace As FileSystemAccessRule
        Try
            ' mlvwFolderRules is a shared scratch list. It is cleared here and in Finally, so no rows carry
            ' over between folders.
            mlvwFolderRules.Clear()

            ' Rows land in mdtCompareSourceRules only when mstrCompareSourceFolder equals the path received as rootPath, and in mdtCompareTargetRules
            ' only when mstrCompareTargetFolder equals it. A path matching neither still has its rules read but stores
            ' nothing. The caller sets mstrCompareSourceFolder or mstrCompareTargetFolder just before each read, and that assignment
            ' decides the side.
            If mstrCompareSourceFolder = rootPath Then
                ' Columns are added only the first time a side is written, with a B suffix for
                ' source columns and a C suffix for target columns. A path equal to both side
                ' fields goes to the source side only, because of the ElseIf.
                If mdtCompareSourceRules.Columns.Count = 0 Then
                    mdtCompareSourceRules.Columns.Add("Host Name(B)", GetType(String))
                    mdtCompareSourceRules.Columns.Add("Share Name(B)", GetType(String))
                    mdtCompareSourceRules.Columns.Add("Sub-Folders(B)", GetType(String))
                    mdtCompareSourceRules.Columns.Add("Folder Path(B)", GetType(String))
                    mdtCompareSourceRules.Columns.Add("User Name(B)", GetType(String))
                    mdtCompareSourceRules.Columns.Add("Permissions(B)", GetType(String))
                    mdtCompareSourceRules.Columns.Add("Access Type(B)", GetType(String))
                    mdtCompareSourceRules.Columns.Add("Inherited(B)", GetType(String))
                    mdtCompareSourceRules.Columns.Add("Apply To(B)", GetType(String))
                End If
            ElseIf mstrCompareTargetFolder = rootPath Then
                If mdtCompareTargetRules.Columns.Count = 0 Then
                    mdtCompareTargetRules.Columns.Add("Host Name(C)", GetType(String))
                    mdtCompareTargetRules.Columns.Add("Share Name(C)", GetType(String))
                    mdtCompareTargetRules.Columns.Add("Sub-Folders(C)", GetType(String))
                    mdtCompareTargetRules.Columns.Add("Folder Path(C)", GetType(String))
                    mdtCompareTargetRules.Columns.Add("User Name(C)", GetType(String))
                    mdtCompareTargetRules.Columns.Add("Permissions(C)", GetType(String))
                    mdtCompareTargetRules.Columns.Add("Access Type(C)", GetType(String))
                    mdtCompareTargetRules.Columns.Add("Inherited(C)", GetType(String))
                    mdtCompareTargetRules.Columns.Add("Apply To(C)", GetType(String))
                End If
            End If
            str_ServerName = GetServerNameFromUNCPath(rootPath)
            ' AssignedServerName is overwritten with the server of each folder read.
            AssignedServerName = str_ServerName
            ' Rules are read again from the path passed as rootPath, which is the folder the
            ' caller read.
            directorySecurity = System.IO.Directory.GetAccessControl(rootPath)

            ' With ExcludeInheritance set, only explicit rules are kept. In both cases identities
            ' come back as SIDs, which TranslateAccountSid turns into principalSid.
            If ExcludeInheritance Then
                accessControlList = directorySecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            Else
                accessControlList = directorySecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            End If
            shareName = GetShareFolderNameFromUNCPath(CurrentRootPath)
            shareName = System.IO.Path.GetFileName(shareName)

            For Each ace In accessControlList
                TranslateAccountSid(ace.IdentityReference, str_ServerName, principalSid, "", "")
                ' Reset for each rule so that a value left from the previous rule cannot choose
                ' this rule's format.
                inclInhtincs = False
                ' When inclInhtincs comes back False, the single text comp is used. Otherwise
                ' fullPerm is split on "#" and each non-empty piece goes on its own line.
                comp = InterpretAccessMaskBasicRights(ace.FileSystemRights, inclInhtincs, fullPerm)
                str_ApplyTo = GetApplyTo(ace.InheritanceFlags, ace.PropagationFlags, rootPath)
                If ace.IsInherited = True Then
                    str_Grp = YES
                Else
                    str_Grp = NO
                End If
                If ace.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                    inheritanceInfo = ALLOW_ONLY
                Else
                    inheritanceInfo = DENY_ONLY
                End If
                Dim res As New System.Text.StringBuilder
                If Not inclInhtincs Then
                    If Not String.IsNullOrEmpty(res.ToString()) Then
                        res.Append(comp).Append(" ").Append(vbCrLf)
                    Else
                        res.Append(comp).Append(" ").Append(vbCrLf)
                    End If
                Else
                    For Each objPerm As String In Split(fullPerm, "#")
                        If Not (String.IsNullOrEmpty(objPerm)) Then
                            If Not String.IsNullOrEmpty(res.ToString()) Then
                                res.Append(objPerm).Append(" ").Append(vbCrLf)
                            Else
                                res.Append(objPerm).Append(" ").Append(vbCrLf)
                            End If
                        End If
                    Next
                End If
                ' Trim drops the trailing space and line break. For example, fullPerm "A#B#" gives
                ' "A " followed by a line break and "B".
                str_Perm = res.ToString().Trim()
                ' SubItems(1) to SubItems(4) hold the permission text, access type, inherited flag
                ' and apply-to, because SubItems(0) is the item text itself.
                With mlvwFolderRules.Items.Add(principalSid)
                    .SubItems.Add(str_Perm)
                    .SubItems.Add(inheritanceInfo)
                    .SubItems.Add(str_Grp)
                    .SubItems.Add(str_ApplyTo)
                End With
            Next
            ' objShow_ACL_listView receives the same ListView object, not a copy.
            ' CompareFolderPermissions therefore sees this folder's rules, and the Clear in
            ' Finally empties the list for anything holding that reference.
            objShow_ACL_listView = mlvwFolderRules : CompareFolderPermissions()

            ' The count is taken after CompareFolderPermissions has run, so the rows stored are
            ' whatever the list holds at this point.
            ItemCount = mlvwFolderRules.Items.Count
            If mstrCompareSourceFolder = rootPath Then
                For mintCompareRuleIndex = 0 To ItemCount - 1
                    ' Values map to the columns as follows: folder_path (the caller's server name)
                    ' to Host Name, shareName to Share Name, FolderServerName (the folder's last
                    ' component) to Sub-Folders, rootPath to Folder Path, then the five ListView
                    ' fields to User Name through Apply To.
                    mdtCompareSourceRules.Rows.Add(folder_path, shareName, FolderServerName, rootPath, mlvwFolderRules.Items(mintCompareRuleIndex).Text, mlvwFolderRules.Items(mintCompareRuleIndex).SubItems(1).Text, mlvwFolderRules.Items(mintCompareRuleIndex).SubItems(2).Text, mlvwFolderRules.Items(mintCompareRuleIndex).SubItems(3).Text, mlvwFolderRules.Items(mintCompareRuleIndex).SubItems(4).Text)
                Next
            ElseIf mstrCompareTargetFolder = rootPath Then
                For mintCompareRuleIndex = 0 To ItemCount - 1
                    mdtCompareTargetRules.Rows.Add(folder_path, shareName, FolderServerName, rootPath, mlvwFolderRules.Items(mintCompareRuleIndex).Text, mlvwFolderRules.Items(mintCompareRuleIndex).SubItems(1).Text, mlvwFolderRules.Items(mintCompareRuleIndex).SubItems(2).Text, mlvwFolderRules.Items(mintCompareRuleIndex).SubItems(3).Text, mlvwFolderRules.Items(mintCompareRuleIndex).SubItems(4).Text)
                Next
            End If
            ' The tables are never cleared here, so once both sides have rows, every further
            ' folder read calls ComparisonTable again on all rows gathered so far. For example,
            ' after source X (3 rows) and target X (2 rows) are compared, reading source Y
            ' compares 3 plus Y's rows against the same 2.
            If mdtCompareSourceRules.Rows.Count > 0 And mdtCompareTargetRules.Rows.Count > 0 Then
                ComparisonTable(mdtCompareSourceRules, mdtCompareTargetRules)
            End If
        Catch ex As Exception
            ' A failure while reading or listing rules is logged, and the Finally still empties
            ' mlvwFolderRules for the next folder.
            Me.WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessAceListForCompareACLsShareFolders")
        Finally
            directorySecurity = Nothing
            accessControlList = Nothing
            principalSid = Nothing
            str_ServerName = Nothing
            fullPerm = Nothing
            comp = Nothing
            mlvwFolderRules.Clear()
        End Try
    End Sub

#End Region

End Class
