' Builds the data for an ACL comparison. A previously exported report (CSV, HTML or XLSX) is
' loaded into UUSharedFolderDattable as the comparison target. Each listed share is then walked,
' connecting to its domain where needed, and each selected folder's owner and access rules are
' stored in two tables of a fixed database. Control runs from
' GetSharePermissionsForCompareACLsExport, once per share, into
' FindSubFolderPermissionsForCompareACLsExport. That method reads the share root and then every
' folder returned by one of four depth walkers through GetSubListedBaseFolderForCompareACLsExport.
' The methods share class fields such as mstrRootFolder, Subfolderlevel, AssignedDomainName, the
' domain credentials and mblnStopRequested, so the order in which these are set matters.
#Region "Imports"
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon
Imports CollectorUtilities
Imports CollectorUtilities.ConnectionManagement
#End Region

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Holds the sub folder most recently picked for reading by the up-to or only-on walk; it is
    ''' assigned just before that folder's ACL is read.
    ''' </summary>
    Private mstrCompareSourceFolder As String

#Region "Compare ACLs "
    ''' <summary>
    ''' Entry point. The table names and the export file must be set up before any share is read,
    ''' because the stored folder rows and the comparison target depend on them. The share,
    ''' level-flag, depth and domain arrays are parallel and are indexed by the same position.
    ''' </summary>
    Public Sub GetSharePermissionsForCompareACLsExport(ByVal strExportFilePath As String, ByVal VarShareFolderList As Object(), ByVal varApplyUptoShareFolderslevel As Object, ByVal varOnlyOnShareFolderslevel As Object, ByVal varAfterShareFolderslevel As Object, ByVal varLeafShareFolderslevel As Object, ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal varShareDomainList As Object())
        Dim StrServerName As String = String.Empty
        Dim IsApplyUptoShareFolderslevel As Boolean = False
        Dim IsOnlyOnShareFolderslevel As Boolean = False
        Dim IsAfterShareFolderslevel As Boolean = False
        Dim IsLeafShareFolderslevel As Boolean = False
        Dim varSubFolderlevel As Integer = 0
        Dim StrExt As String = String.Empty

        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            ' All tables used by the comparison live in this fixed database file. MainTable and
            ' mstrPermissionTable select the two tables within it.
            DatabaseName = "NTFSSACR.ark"
            MainTable = strTableName1
            mstrPermissionTable = strTableName2


            ' With an empty path, no export file is parsed and UUSharedFolderDattable is left as
            ' it was.
            If (ISEmpty(strExportFilePath) = False) Then
                StrExt = System.IO.Path.GetExtension(strExportFilePath)
                ' The flag is set before the extension is checked, so a path with any other
                ' extension still lets the share loop run, with UUSharedFolderDattable unchanged.
                mblnExportFileValid = True

                ' The comparison ignores case, so ".csv", ".Csv" and ".CSV" all take this branch.
                If String.Equals(StrExt, ".CSV", StringComparison.InvariantCultureIgnoreCase) Then
                    ' The CSV reader leaves its result in dtCSVSource, while the HTML and XLSX
                    ' readers fill mdtCompareTargetRules. Each table is read only after its
                    ' converter has run.
                    ConvertCSVToDataTable(strExportFilePath) : UUSharedFolderDattable = dtCSVSource
                ElseIf String.Equals(StrExt, ".HTML", StringComparison.InvariantCultureIgnoreCase) Then
                    ConvertHTMLToDataTable(strExportFilePath) : UUSharedFolderDattable = mdtCompareTargetRules
                ElseIf String.Equals(StrExt, ".XLSX", StringComparison.InvariantCultureIgnoreCase) Then
                    ConvertXLSXToDataTable(strExportFilePath) : UUSharedFolderDattable = mdtCompareTargetRules
                End If
            End If

            ' Folder collection runs only when mblnExportFileValid is True. It is set above when an export path
            ' is given; with an empty path it keeps whatever value an earlier call left.
            If mblnExportFileValid = False Then
                Exit Sub
            End If
            Dim IntCount As Integer
            ' Every parallel array must have at least as many elements as the loop reaches, or
            ' indexing throws and the catch below ends the whole run.
            For IntCount = 0 To VarShareFolderList.GetUpperBound(0) - 1
                ' Once mblnStopRequested is set by a stop request during a sub-folder loop, the remaining
                ' shares are skipped, and nothing in this class clears it again.
                If mblnStopRequested = False Then
                    ' The server name comes from the UNC path of the share and is later used to
                    ' read the owner and store the folder rows.
                    StrServerName = GetServerNameFromUNCPath(VarShareFolderList(IntCount))
                    ' The Object elements are converted to the callee's Boolean and Long
                    ' parameters as they are passed.
                    FindSubFolderPermissionsForCompareACLsExport(StrServerName, VarShareFolderList(IntCount), varApplyUptoShareFolderslevel(IntCount), varOnlyOnShareFolderslevel(IntCount), varAfterShareFolderslevel(IntCount), varLeafShareFolderslevel(IntCount), varSubFolderlevelList(IntCount), varShareDomainList(IntCount))
                Else : Exit For
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetSharePermissionsForCompareACLsExport")
        End Try
    End Sub

    ''' <summary>
    ''' To get the resultant acces  paths ,for the selected sub folders
    ''' </summary>
    ''' <param name="strServerName"></param>
    ''' <param name="strFolderName">Share Folder</param>
    ''' <param name="IsApplyUptoShareFolderslevel"></param>
    ''' <param name="IsOnlyOnShareFolderslevel"></param>
    ''' <param name="IsAfterShareFolderslevel"></param>
    ''' <param name="IsLeafShareFolderslevel"></param>
    ''' <param name="VarSubFolderlevelList"></param>
    ''' <remarks></remarks>
    Private Sub FindSubFolderPermissionsForCompareACLsExport(ByVal strServerName As String, ByVal strFolderName As String, ByRef IsApplyUptoShareFolderslevel As Boolean, ByRef IsOnlyOnShareFolderslevel As Boolean, ByRef IsAfterShareFolderslevel As Boolean, ByRef IsLeafShareFolderslevel As Boolean, ByRef VarSubFolderlevelList As Long, ByVal strShareDomainname As String)
        Dim BaseList As New List(Of String)
        Dim obj As Object
        Dim IsUserLoginDomainIsSame As Boolean = False
        Dim BlnstoreUserCredentials As Boolean
        Try


            Dim BlnConnectionResult As Boolean = False
            Dim enumConnectionStatus As mVariables.ConMGRConnectionStatusEnum
            Dim connAsInfo As Object = Nothing
            Dim blnLoginCanceled As Boolean
            Dim objConnConnInfo As Object = Nothing
            Dim connectAsInfoObject As Object = Nothing

            ' mstrRootFolder must be set before any folder is read, because
            ' GetSubListedBaseFolderForCompareACLsExport uses it to tell the share root from its
            ' sub folders and to take the share name.
            mstrRootFolder = strFolderName
            baseuncpath = strFolderName


            ' AssignedDomainName still holds the previous share's domain at this point. For
            ' example, with shares in "CORP" then "corp", the case-insensitive match skips a
            ' second domain controller lookup, and AssignedDomainController keeps the earlier
            ' result.
            If Not String.IsNullOrEmpty(AssignedDomainName) Then
                If String.Equals(strShareDomainname, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    IsUserLoginDomainIsSame = True

                End If
            End If
            AssignedDomainName = strShareDomainname

            ' Credentials are cleared for every share, even when the domain matches the previous
            ' one, so they are looked up again below.
            mstrDomainUserName = String.Empty
            mstrDomainPassword = String.Empty
            If (Not String.IsNullOrEmpty(strShareDomainname) AndAlso IsUserLoginDomainIsSame = False) Then
                ' A late-bound COM object is created only to find the domain controller and is
                ' released right after GetDcName.
                obj = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                obj.WndHandle = 0
                obj.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
                obj.DBFileName = CurrentPath("Reports")
                Dim strDomainNameInfo() As String = strShareDomainname.Split("\"c)

                AssignedDomainName = strShareDomainname
                mstrDomainUserName = String.Empty
                mstrDomainPassword = String.Empty

                ' AssignedDomainController is read straight after this call, which receives it as
                ' its third argument.
                obj.GetDcName(strShareDomainname, Nothing, AssignedDomainController)
                obj = Nothing

                ' Every "\\" pair is removed. For example, "\\DC1 " becomes "DC1". An empty result
                ' is only logged, and the run continues.
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim()
                If AssignedDomainController = "" Then
                    Call WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFolderPermissions")
                End If
            End If
            enumConnectionStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected


            BlnConnectionResult = True

            ' Only interactive runs try to connect with credentials. Non-interactive runs just
            ' record whether the current account has rights.
            If IsInteractive = "Y" Then

                If (String.IsNullOrEmpty(AssignedDomainName) = False) Then
                    ' The stored-credentials flag taken from IsLocalBinding is passed on to
                    ' ConnectToComputer below.
                    ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, mstrDomainUserName, mstrDomainPassword)
                    BlnstoreUserCredentials = ADConnectionManager.IsLocalBinding
                End If

                ' Uses And rather than AndAlso, so HasRights("") is always evaluated. The
                ' connection attempt is made only when rights are lacking and both mstrDomainUserName and
                ' mstrDomainPassword are still empty.
                If Not HasRights("") And String.IsNullOrEmpty(mstrDomainUserName) And String.IsNullOrEmpty(mstrDomainPassword) Then
                    ' The status is read before any new attempt. Credentials held in an existing
                    ' connection object are loaded first, and a domain whose status equals the
                    ' login-cancelled value is not prompted again.
                    Dim objConnectionStatus As Object = mobjDomainConnectionManager.GetConnectionStatus(AssignedDomainName)
                    Dim connObj As Object = Nothing
                    If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, connObj) Then
                        mstrDomainUserName = connObj.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        mstrDomainPassword = connObj.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                        connObj = Nothing
                    End If
                    If Not objConnectionStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled Then
                        ' BlnConnectionResult and enumConnectionStatus are set to True and
                        ' not-connected beforehand, so they hold known values going into the call.
                        mblnDomainConnected = ConnectToComputer(mobjDomainConnectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", mstrDomainUserName, mstrDomainPassword, objConnConnInfo, BlnConnectionResult, MainWindowHandle, enumConnectionStatus, blnLoginCanceled, connectAsInfoObject, BlnstoreUserCredentials)
                        ' After a cancelled prompt, mstrDomainUserName and mstrDomainPassword are reloaded from any
                        ' connection object already held for the domain.
                        If blnLoginCanceled Then
                            If (mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, connAsInfo)) Then
                                mstrDomainUserName = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                mstrDomainPassword = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                connAsInfo = Nothing
                            End If
                        End If
                    End If
                Else : mblnDomainConnected = True
                End If
            Else : mblnHasRights = HasRights("")
            End If


            ' The progress display shows the share root before it is read.
            ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)


            ' The share root is always read first, whether or not sub folders are included.
            GetSubListedBaseFolderForCompareACLsExport(strServerName, strFolderName, strShareDomainname)  'Get Folder

            ' The walkers below read Subfolderlevel, so it must be assigned before any of them
            ' runs. The share root counts as depth 0.
            Subfolderlevel = VarSubFolderlevelList
            ' The flags are tested in a fixed order, and only the first True one is used. If
            ' IncludeSubFolder is off or no flag is True, only the root is read.
            If IncludeSubFolder Then
                If IsApplyUptoShareFolderslevel = True Then
                    ' With Subfolderlevel 1, this collects the root and its direct children. The
                    ' root is then skipped below because it was already read.
                    ProcessFoldersUptoNLevels(strFolderName, 0, BaseList)
                    For Each subFolderName As String In BaseList
                        ' Checked before each sub folder, so a stop request leaves the rest of
                        ' BaseList unprocessed and sets mblnStopRequested to stop the outer share loop.
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If

                        ShowDetailedProgressTrack(mstrRootFolder, Path.GetFileName(subFolderName), "", False, False)
                        ' String.Equals compares ordinally, so a path differing from the share
                        ' only by case or a trailing backslash would be read a second time,
                        ' subject to the duplicate check in the reader.
                        If Not String.Equals(strFolderName, subFolderName) Then
                            ' mstrCompareSourceFolder is updated only by the up-to and only-on branches.
                            mstrCompareSourceFolder = subFolderName
                            strServerName = GetServerNameFromUNCPath(subFolderName)
                            GetSubListedBaseFolderForCompareACLsExport(strServerName, subFolderName, strShareDomainname)

                        End If
                    Next

                ElseIf IsOnlyOnShareFolderslevel = True Then
                    ' With Subfolderlevel 1, this collects only the direct children of the share.
                    ProcessFoldersOnlyNLevels(strFolderName, 0, BaseList)
                    For Each subFolderName As String In BaseList
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, Path.GetFileName(subFolderName), "", False, False)
                        If Not String.Equals(strFolderName, subFolderName) Then
                            mstrCompareSourceFolder = subFolderName
                            strServerName = GetServerNameFromUNCPath(subFolderName)
                            GetSubListedBaseFolderForCompareACLsExport(strServerName, subFolderName, strShareDomainname)

                        End If
                    Next

                ElseIf IsAfterShareFolderslevel = True Then
                    ' With Subfolderlevel 1, this collects folders at depth 2 and deeper. The root
                    ' and its direct children are left out.
                    ProcessFolderAfterNLevles(strFolderName, 0, BaseList)
                    For Each subFolderName As String In BaseList
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If

                        ShowDetailedProgressTrack(mstrRootFolder, Path.GetFileName(subFolderName), "", False, False)
                        If Not String.Equals(strFolderName, subFolderName) Then
                            strServerName = GetServerNameFromUNCPath(subFolderName)
                            GetSubListedBaseFolderForCompareACLsExport(strServerName, subFolderName, strShareDomainname)

                        End If

                    Next

                ElseIf IsLeafShareFolderslevel = True Then

                    ' Collects folders that have no sub folders. If the share itself has none,
                    ' only the share is collected, and it is then skipped as already read.
                    ProcessFolderLeafNLevels(strFolderName, BaseList)
                    For Each subFolderName As String In BaseList
                        If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                            mblnStopRequested = True
                            Exit Sub
                        End If

                        ShowDetailedProgressTrack(mstrRootFolder, Path.GetFileName(subFolderName), "", False, False)
                        If Not String.Equals(strFolderName, subFolderName) Then
                            strServerName = GetServerNameFromUNCPath(subFolderName)

                            GetSubListedBaseFolderForCompareACLsExport(strServerName, subFolderName, strShareDomainname)

                        End If

                    Next


                End If
            End If

        Catch ex As Exception
            ' Any exception here ends processing of this share only. The outer loop continues with
            ' the next one.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetSubListedBaseFolderForCompareACLs")
        End Try
    End Sub
    ''' <summary>
    ''' To get all leaf folders (folders without sub folders) below the given base folder
    ''' </summary>
    Private Sub ProcessFolderLeafNLevels(ByVal basefolderpath As String, ByRef ListSubLeafname As List(Of String))
        ' An error listing basefolderpath is logged here, so sibling folders are still scanned.
        Try
            ' A folder is a leaf when listing it returns no directories. The recursion below then
            ' does nothing for it.
            Dim BaseFolderList() As String = Directory.GetDirectories(basefolderpath)
            If BaseFolderList.Count = 0 Then
                ListSubLeafname.Add(basefolderpath)
            End If
            ' The directory list is fetched again here, and every folder under the base is visited
            ' with no depth limit.
            For Each StrFolder As String In Directory.GetDirectories(basefolderpath)
                ProcessFolderLeafNLevels(StrFolder, ListSubLeafname)

            Next

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessFolderLeafNLevels")
        End Try
    End Sub

    ''' <summary>
    ''' To get  the all folders(including Base and sub folders) which are below the given Nth folder Level
    ''' </summary>
    ''' <param name="strFolderName"></param>
    ''' <param name="Counter"></param>
    ''' <remarks></remarks>
    Private Sub ProcessFolderAfterNLevles(ByVal strFolderName As String, ByVal Counter As Integer, ByRef ListAfterSubFolderName As List(Of String))
        Try
            ' Only depths strictly greater than Subfolderlevel are kept. For example, with level
            ' 2, depths 3, 4 and so on are collected.
            If Subfolderlevel < Counter Then
                ListAfterSubFolderName.Add(strFolderName)
            End If
            For Each StrFolder As String In Directory.GetDirectories(strFolderName)
                ProcessFolderAfterNLevles(StrFolder, Counter + 1, ListAfterSubFolderName)
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessFolderAfterNLevles")
        End Try
    End Sub
    ''' <summary>
    ''' To get  the all folders which are in the given Nth folder Level
    ''' </summary>
    ''' <param name="strFolderName"></param>
    ''' <param name="Counter"></param>
    ''' <remarks></remarks>
    Private Sub ProcessFoldersOnlyNLevels(ByVal strFolderName As String, ByVal Counter As Integer, ByRef ListOnlySubFolderName As List(Of String))
        Try
            ' Only folders whose depth equals Subfolderlevel are kept, but the walk still descends
            ' through the whole tree.
            If Subfolderlevel = Counter Then
                ListOnlySubFolderName.Add(strFolderName)
            End If
            For Each StrFolder As String In Directory.GetDirectories(strFolderName)
                ProcessFoldersOnlyNLevels(StrFolder, Counter + 1, ListOnlySubFolderName)
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessFoldersOnlyNLevels")
        End Try
    End Sub

    ''' <summary>
    ''' To get  the given basefolder and all folders  (including Base and sub folders) which are upto  the given Nth folder Level
    ''' </summary>
    ''' <param name="strPath"></param>
    ''' <param name="Counter"></param>
    ''' <remarks></remarks>
    Private Sub ProcessFoldersUptoNLevels(ByVal strPath As String, ByVal Counter As Integer, ByRef ListSubFolderName As List(Of String))
        Try


            ' Depths 0 to Subfolderlevel are kept, inclusive, so the starting folder at depth 0 is
            ' always in the list when the level is zero or more.
            If Subfolderlevel >= Counter Then
                ListSubFolderName.Add(strPath)
            End If
            For Each StrFolder As String In Directory.GetDirectories(strPath)
                ProcessFoldersUptoNLevels(StrFolder, Counter + 1, ListSubFolderName)
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessFoldersUptoNLevels")
        End Try
    End Sub
    ''' <summary>
    ''' To Get permissions for base folder ,which are intended to compare the  permisssions
    ''' </summary>
    ''' <param name="strServerName"></param>
    ''' <param name="strFolderName"></param>
    ''' <remarks></remarks>
    Private Sub GetSubListedBaseFolderForCompareACLsExport(ByVal strServerName As String, ByVal strFolderName As String, ByVal strShareDomainname As String)
        Dim objDirDInfoAccess As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim AccessRuleCollection As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim StrFolder As String = String.Empty
        Dim StrDirectoryName As String = String.Empty
        Dim StrSharefolderPath As String = String.Empty
        Dim TempFoldername As String = String.Empty
        Dim PrevDirFolderName As String = String.Empty
        Dim strAccessStatus As String = String.Empty

        Dim strshareName As String = String.Empty
        Dim StrPrevShareName As String = String.Empty
        Dim strBaseFolderPath As String = String.Empty
        Try
            Dim ArrOpenSubFolderName As String()

            ' Whether strFolderName is the share root is decided against mstrRootFolder (the share), not against
            ' any parameter.
            strshareName = GetShareFolderNameFromUNCPath(mstrRootFolder)
            ' Keeps only the last segment of the share part, which becomes the share name stored
            ' with every folder row of this share.
            strshareName = System.IO.Path.GetFileName(strshareName)

            ' The exact string match decides the branch. In both branches, StrPrevShareName ends
            ' up as the last segment of the share part of strFolderName.
            If String.Equals(mstrRootFolder, strFolderName) Then
                StrFolder = mstrRootFolder
                StrPrevShareName = GetShareFolderNameFromUNCPath(strFolderName)
                StrPrevShareName = System.IO.Path.GetFileName(StrPrevShareName)
            Else

                StrFolder = GetShareFolderNameFromUNCPath(strFolderName)
                StrFolder = Path.GetDirectoryName(StrFolder)
                StrFolder = "\\" & StrFolder

                StrPrevShareName = GetShareFolderNameFromUNCPath(strFolderName)
                StrPrevShareName = System.IO.Path.GetFileName(StrPrevShareName)
            End If

            ' The returned list is not used. A folder whose children cannot be listed throws here,
            ' so it is logged and its ACL is not stored.
            If (IncludeErrorDetails) Then
                ArrOpenSubFolderName = Directory.GetDirectories(strFolderName)
            End If


            objDirDInfoAccess = System.IO.Directory.GetAccessControl(strFolderName)
            ' The rules include both explicit and inherited entries, with identities given as
            ' SecurityIdentifier values rather than account names.
            AccessRuleCollection = objDirDInfoAccess.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            ' strAccessStatus is passed to GetFolderOwner here and is then stored with the folder
            ' row and its access entries.
            GetFolderOwner(objDirDInfoAccess, strServerName, strAccessStatus)


            ' Non-interactive runs record each folder path in the validator stream and the status
            ' file before it is stored.
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(strFolderName)
                WriteToStatusFile(ValidatorInfo, strFolderName)
            End If

            ' The duplicate check keeps a folder that is reached twice from being stored twice.
            If (IsAlreadyFoldersUpdated(strFolderName) = False) Then

                ' Access entries are gathered only after the basic folder row has been stored
                ' successfully in MainTable.
                If StoreBasicCompareFolderProperties(MainTable, strServerName, strshareName, StrPrevShareName, strFolderName, strAccessStatus, False) = True Then

                    GetBaseSharedFolderAceListForCompareACLs(strshareName, StrPrevShareName, strFolderName, strServerName, strAccessStatus, strShareDomainname)
                End If

            End If

        Catch ex As Exception
            ' Errors are logged only when the Err object carries a non-zero number. The folder is
            ' then skipped and the walk continues with the caller's next folder.
            Dim ErrorOccurred As String = String.Empty
            If Err.Number <> 0 Then
                ErrorOccurred = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetBaseFolderObjectPermissionsForCompareACLs")
            End If
        Finally
            objDirDInfoAccess = Nothing
            AccessRuleCollection = Nothing
            StrFolder = Nothing
            StrPrevShareName = Nothing
            StrDirectoryName = Nothing
            StrSharefolderPath = Nothing
            TempFoldername = Nothing
            PrevDirFolderName = Nothing
        End Try
    End Sub

#End Region
End Class
