' Builds the share-permission and DAC-affected reports by walking each requested share, finding
' its domain controller, settling which credentials to use, and then reading permissions for the
' share root and a chosen set of its subfolders. The two public entry points loop over parallel
' per-share lists. Before each share they set shared state (tables, include flags, subfolder
' level, server) and then call one private worker per share. Both workers run the same
' domain-controller and credential steps, read the root folder, and then pick a subfolder
' traversal. Credentials, domain and controller are kept in class fields between shares and are
' cleared only when the server name changes.
Imports NTFSSecurityManagementSuiteCommon

Imports System.ComponentModel
Imports System.Threading.Tasks.Dataflow

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports A = DocumentFormat.OpenXml.Drawing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports PIC = DocumentFormat.OpenXml.Drawing.Pictures
Imports Pelvera.NTFSSecurityManagementSuite.ADManagement

Imports ConnectionHelper

Partial Public Class BuiltinReports
#Region "Variables"

    ''' <summary>
    ''' Credentials shared by both workers. The domain store or the connection manager fills them,
    ''' and ConnectToComputer uses them. A worker clears them when a domain name is supplied, and a
    ''' public loop clears them when the server changes.
    ''' </summary>
    Private strActiveDirUsername As String
    Private strActiveDirPassword As String
    ''' <summary>
    ''' Checked only at the top of each share iteration, so setting it stops the run before the next
    ''' share starts, not partway through the current one.
    ''' </summary>
    Private blnCancelLoading As Boolean
    ''' <summary>
    ''' Holds the root of the share being processed. The subfolder loops compare each path against
    ''' it so the root, which was already read, is not read a second time.
    ''' </summary>
    Private strListFolderPermissionparentfolder As String
    ''' <summary>
    ''' Used only on the interactive path, where it supplies the per-domain connection status and
    ''' the stored connection objects. It must be set before an interactive run reaches a share that
    ''' lacks rights and credentials.
    ''' </summary>
    Private xcmADConnectionmanager As NTFSSecurityManagementSuiteCommon.ConnectionManager

    Private strBackUpTableNameReports As String
    Private strDomainListReports As String
    ''' <summary>
    ''' Assigned only on the non-interactive path, from HasRights("").
    ''' </summary>
    Private blnHasRights As Boolean
    ''' <summary>
    ''' Takes the result of ConnectToComputer when a connection attempt is made. It is set to True
    ''' when existing rights or credentials make an attempt unnecessary.
    ''' </summary>
    Private blnConnectionviaAD As Boolean
    ''' <summary>
    ''' GetShareDACPermissions replaces this with a new empty dictionary before each share.
    ''' GetShareDACPolicyAffected does not reset it.
    ''' </summary>
    Private _strUserDomainList As Dictionary(Of String, List(Of String))

#End Region
    ''' <summary>
    ''' Retrieves the DAC permission for the subfolder depending on the different level option
    ''' </summary>
    ''' <param name="strServerName"></param>
    ''' <param name="strShareFolderName"></param>
    ''' <param name="blnIsLevel"></param>
    ''' <param name="lngSubfolderlevel"></param>
    ''' <param name="blnHideIdenticalPermissons"></param>
    ''' <param name="strDomainName"></param>
    ''' <remarks></remarks>
    Private Sub GetSubFolderDACPermission(ByVal strServerName As String,
                                            ByVal strShareFolderName As String,
                                            ByVal blnIsLevel As Boolean,
                                            ByVal lngSubfolderlevel As Long,
                                            ByVal blnHideIdenticalPermissons As Boolean,
                                            ByVal strDomainName As String)
        ' Filled by TraverseSubFolders with the folders found down to the requested depth, and
        ' then walked one entry at a time.
        Dim lstrSubDirectoryListArray As New List(Of String)
        Dim lblnIsConnected As Boolean = False
        Dim lobjManagmentScope As System.Object = Nothing
        Dim lobjManagmentScopeforAuthentication As System.Object = Nothing
        Dim strTreeNodeName As String = String.Empty
        Dim lblnIslocalCredentails As Boolean = False
        Dim lCtrlADConnectionManager As System.Object = Nothing
        Dim lCtrlConnectionManager As System.Object
        Dim lblnIsaccountserviceadded As Boolean = False
        Dim lintConnectionStatus As mVariables.ConMGRConnectionStatusEnum
        Dim lobjConnectionStatus As System.Object
        Dim lblnIsLocalBinding As Boolean
        Try
            ' Both folder fields are set before any other step, so every later call for this share
            ' sees the current root.
            strListFolderPermissionparentfolder = strShareFolderName
            strShareUNCPath = strShareFolderName
            ' Shows a waiting message while the controller lookup runs. The blank message shown
            ' after the credential steps clears it.
            ShowDetailedProgressTrack(strListFolderPermissionparentfolder, strListFolderPermissionparentfolder, "Finding domain controller.Please wait", False, False)
            If Not (String.IsNullOrEmpty(strDomainName)) Then
                Dim lobjResourceComputerName As System.Object
                ' Late-bound COM object, so its members are resolved only at run time. It exists
                ' only to perform the domain-controller lookup and is released right after.
                lobjResourceComputerName = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                lobjResourceComputerName.WndHandle = 0
                lobjResourceComputerName.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
                lobjResourceComputerName.DBFileName = CurrentPath("Reports")
                Dim reportserver() As String = strDomainName.Split("\")
                If ((reportserver.Length > 0) AndAlso (String.IsNullOrEmpty(reportserver(0)) = False)) Then
                    strTreeNodeName = reportserver(0).Remove(0, 1)
                End If
                AssignedDomainName = strDomainName
                strActiveDirUsername = String.Empty
                strActiveDirPassword = String.Empty
                ' AssignedDomainController is passed as the output of the lookup. The next lines
                ' rely on it holding the controller name afterwards.
                lobjResourceComputerName.GetDCName(strDomainName, strServerName, AssignedDomainController)
                lobjResourceComputerName = Nothing
                ' Normalises the controller name, for example "\\DC01 " becomes "DC01", so it can
                ' be used directly as a host name.
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
                ' A missing controller is only logged. The method goes on and reads permissions
                ' anyway.
                If AssignedDomainController = String.Empty Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetlistedSubfolderDACPermissions")
                End If
            End If

            ' Starts from "not connected" so that ConnectToComputer can report the real outcome
            ' through this variable.
            lintConnectionStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
            lblnIsaccountserviceadded = True
            ' Only interactive runs may prompt or use the connection manager. Other runs just
            ' record whether the current account has rights.
            If IsInteractive = "Y" Then
                If (String.IsNullOrEmpty(AssignedDomainName) = False) Then
                    ' Loads any credentials already stored for the domain, plus the local-binding
                    ' flag that is passed on to ConnectToComputer.
                    NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, strActiveDirUsername, strActiveDirPassword)
                    lblnIsLocalBinding = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding
                End If
                ' VB's And evaluates every operand, so HasRights("") is called each time. A
                ' connection is attempted only when there are no rights and both the username and
                ' the password are empty.
                If HasRights("") = False And String.IsNullOrEmpty(strActiveDirUsername) = True And String.IsNullOrEmpty(strActiveDirPassword) = True Then
                    ' The status is read before any connection attempt so that a login the user
                    ' already cancelled is not prompted for again.
                    lobjConnectionStatus = xcmADConnectionmanager.GetConnectionStatus(AssignedDomainName)
                    lCtrlConnectionManager = Nothing

                    ' If the manager already holds a connection for this domain, its username and
                    ' password are used for the attempt below.
                    If xcmADConnectionmanager.GetConnectionObject(AssignedDomainName, lCtrlConnectionManager) = True Then
                        strActiveDirUsername = lCtrlConnectionManager.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        strActiveDirPassword = lCtrlConnectionManager.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                        lCtrlConnectionManager = Nothing
                    End If

                    If Not lobjConnectionStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled Then
                        ' Connects to the domain controller's root\cimv2 namespace. The ByRef
                        ' arguments return the connected flag, the status and the management
                        ' scopes.
                        blnConnectionviaAD = ConnectToComputer(xcmADConnectionmanager, AssignedDomainName, _
                               AssignedDomainController, "root\cimv2", strActiveDirUsername, strActiveDirPassword, lobjManagmentScope, lblnIsaccountserviceadded, Me.MainWindowHandle, lintConnectionStatus, lblnIsConnected, lobjManagmentScopeforAuthentication, lblnIsLocalBinding)
                        ' After a successful connection the credentials are read back from the
                        ' manager, since the connection step may have replaced the ones passed in.
                        If lblnIsConnected = True Then
                            If xcmADConnectionmanager.GetConnectionObject(AssignedDomainName, lCtrlADConnectionManager) = True Then
                                strActiveDirUsername = lCtrlADConnectionManager.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                strActiveDirPassword = lCtrlADConnectionManager.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                lCtrlADConnectionManager = Nothing
                            End If
                        End If
                    End If
                Else
                    ' Existing rights or stored credentials count as a usable connection without a
                    ' new attempt.
                    blnConnectionviaAD = True
                End If
            Else
                blnHasRights = HasRights("")
            End If
            ShowDetailedProgressTrack(strListFolderPermissionparentfolder, strListFolderPermissionparentfolder, "", False, False)
            ' The root is always read first. It uses AssignedDomainName, which can still hold the
            ' previous share's domain when this share supplies none and the server is unchanged.
            GetACLofDACFolder(strServerName, strListFolderPermissionparentfolder, blnHideIdenticalPermissons, AssignedDomainName)
            ' Level mode with depth 0 hands the whole tree to ProcessDirectory. Any non-zero depth
            ' uses an explicit list of folders. Level mode off with depth 0 reads only the root.
            If blnIsLevel = True And lngSubfolderlevel = 0 Then
                ProcessDirectory(blnIsLevel, strListFolderPermissionparentfolder, strServerName, blnHideIdenticalPermissons, strDomainName)
            ElseIf lngSubfolderlevel <> 0 Then
                ' Builds the list of subfolders of the share down to lngSubfolderlevel.
                TraverseSubFolders(strShareFolderName, lngSubfolderlevel, lstrSubDirectoryListArray)
                For Each lstrDirectoryinfoLevel As String In lstrSubDirectoryListArray
                    ShowDetailedProgressTrack(strListFolderPermissionparentfolder, lstrDirectoryinfoLevel, "", False, False)
                    ' The list can include the root itself. This check stops its ACL from being
                    ' read a second time.
                    If Not String.Equals(lstrDirectoryinfoLevel, strListFolderPermissionparentfolder) Then
                        GetACLofDACFolder(strServerName, lstrDirectoryinfoLevel, blnHideIdenticalPermissons, strDomainName)
                    End If
                Next
            End If
        Catch ex As Exception
            ' An access-denied error is logged with a fixed message instead of Err.Description.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetlistedSubfolderDACPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetlistedSubfolderDACPermissions")
            End If
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' retrieves the subfolder and the Shared folder which contains the DAC points
    ''' </summary>
    ''' <param name="varShareFolderslist"></param>
    ''' <param name="varEnumShareFolderslevel"></param>
    ''' <param name="varSubFolderlevelList"></param>
    ''' <remarks></remarks>
    Public Sub GetShareDACPolicyAffected(ByVal varShareFolderslist() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strtablename1 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object, Optional ByVal varEnumIncludeUptoList() As Object = Nothing, Optional ByVal varEnumIncludeOnlyonList() As Object = Nothing, Optional ByVal varEnumIncludeAfterList() As Object = Nothing, Optional ByVal varEnumIncludeLeafList() As Object = Nothing)
        Dim strServerName As String = String.Empty
        Dim lintLoopCounter As Integer
        Try
            ' Resets the cursor to the arrow at the start of the run.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            MainTable = strtablename1
            ' Sets the report database name that the report routines use, together with MainTable,
            ' for this run.
            DatabaseName = "NTFSSABR.ark"
            ' The loop stops one short of the upper bound, so the final slot is never read. Every
            ' parallel list passed must hold at least as many entries as are processed; an include
            ' list left out reads as unchecked.
            For lintLoopCounter = 0 To varShareFolderslist.GetUpperBound(0) - 1
                If blnCancelLoading = True Then Exit For
                ' Each include flag is a shared field read by GetSubfolderDACAffected. A missing
                ' list gives False through the short-circuit AndAlso, so that list is never
                ' indexed.
                IncludeUpto = varEnumIncludeUptoList IsNot Nothing AndAlso CBool(varEnumIncludeUptoList(lintLoopCounter))
                IncludeAfter = varEnumIncludeAfterList IsNot Nothing AndAlso CBool(varEnumIncludeAfterList(lintLoopCounter))
                IncludeLeaf = varEnumIncludeLeafList IsNot Nothing AndAlso CBool(varEnumIncludeLeafList(lintLoopCounter))
                IncludeOnlyon = varEnumIncludeOnlyonList IsNot Nothing AndAlso CBool(varEnumIncludeOnlyonList(lintLoopCounter))
                ' The shared Subfolderlevel field takes this share's depth before the worker runs.
                Subfolderlevel = varSubFolderlevelList(lintLoopCounter)
                strServerName = GetServerNameFromUNCPath(varShareFolderslist(lintLoopCounter))
                ' The comparison is case-sensitive, so "FS01" after "fs01" counts as a new server.
                ' The cached controller, domain and credentials are then cleared and looked up
                ' again.
                If String.Compare(strServerName, AssignedServerName) <> 0 Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    strActiveDirUsername = String.Empty
                    strActiveDirPassword = String.Empty
                End If
                ' Records this share's server, so the next iteration can tell whether the server
                ' changed.
                AssignedServerName = strServerName
                ' The Object entries are converted implicitly to the worker's Boolean level flag,
                ' Long depth and String domain. An entry that cannot be converted throws, and the
                ' outer Catch logs it and ends the loop.
                GetSubfolderDACAffected(strServerName, varShareFolderslist(lintLoopCounter), varEnumShareFolderslevel(lintLoopCounter), varSubFolderlevelList(lintLoopCounter), blnHideIdenticalPermissons, varShareDomainList(lintLoopCounter))
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetShareDACPolicyAffected")
        End Try
    End Sub
    ''' <summary>
    ''' retrieves the Shared folder which contains the DAC points
    ''' </summary>
    ''' <param name="varShareFoldersList"></param>
    ''' <param name="varEnumShareFolderslevel"></param>
    ''' <param name="varSubFolderlevelList"></param>
    ''' <param name="strTableName1"></param>
    ''' <param name="strTableName2"></param>
    ''' <remarks></remarks>
    Public Sub GetShareDACPermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object, Optional ByVal varEnumIncludeUptoList() As Object = Nothing, Optional ByVal varEnumIncludeOnlyonList() As Object = Nothing, Optional ByVal varEnumIncludeAfterList() As Object = Nothing, Optional ByVal varEnumIncludeLeafList() As Object = Nothing)
        Dim strServerName As String = String.Empty
        Dim lintLoopCounter As Integer
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            MainTable = strTableName1
            ' The second table name is kept only by this report. The policy-affected report sets
            ' MainTable alone.
            mstrPermissionTable = strTableName2
            DatabaseName = "NTFSSABR.ark"

            ' The loop stops one short of the upper bound, so the final slot is never read. Every
            ' parallel list passed must hold at least as many entries as are processed; an include
            ' list left out reads as unchecked.
            For lintLoopCounter = 0 To varShareFoldersList.GetUpperBound(0) - 1
                If blnCancelLoading = True Then Exit For
                IncludeUpto = varEnumIncludeUptoList IsNot Nothing AndAlso CBool(varEnumIncludeUptoList(lintLoopCounter))
                IncludeAfter = varEnumIncludeAfterList IsNot Nothing AndAlso CBool(varEnumIncludeAfterList(lintLoopCounter))
                IncludeLeaf = varEnumIncludeLeafList IsNot Nothing AndAlso CBool(varEnumIncludeLeafList(lintLoopCounter))
                IncludeOnlyon = varEnumIncludeOnlyonList IsNot Nothing AndAlso CBool(varEnumIncludeOnlyonList(lintLoopCounter))
                Subfolderlevel = varSubFolderlevelList(lintLoopCounter)
                strServerName = GetServerNameFromUNCPath(varShareFoldersList(lintLoopCounter))
                If String.Compare(strServerName, AssignedServerName) <> 0 Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    strActiveDirUsername = String.Empty
                    strActiveDirPassword = String.Empty
                End If
                AssignedServerName = strServerName
                ' A new map per share means that user and domain entries gathered for one share do
                ' not carry over to the next.
                _strUserDomainList = New Dictionary(Of String, List(Of String))
                ' Runs the full per-share sequence: controller lookup, credentials, root ACL, then
                ' subfolders.
                GetSubFolderDACPermission(strServerName, varShareFoldersList(lintLoopCounter), varEnumShareFolderslevel(lintLoopCounter), varSubFolderlevelList(lintLoopCounter), blnHideIdenticalPermissons, varShareDomainList(lintLoopCounter))
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetShareDACPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' get DAC limitied Folders Affected from DAC permissions
    ''' </summary>
    ''' <param name="strServerName"></param>
    ''' <param name="strShareFolderName"></param>
    ''' <param name="blnIsLevel"></param>
    ''' <param name="lngSubfolderlevel"></param>
    ''' <remarks></remarks>
    Private Sub GetSubfolderDACAffected(ByVal strServerName As String, ByVal strShareFolderName As String, ByVal blnIsLevel As Boolean, ByVal lngSubfolderlevel As Long, ByVal blnHideIdenticalPermission As Boolean, ByVal strDomainName As String)
        Dim lstrSubDirectoryListArray As New List(Of String)
        Dim lstrDirectoryinfoIncludeupto, lstrDirectoryinfoIncludeonly, lstrDirectoryinfoIncludeAfter, lstrDirectoryinfoIncludeLeaf As String
        Dim lblnIsConnected As Boolean = False
        Dim lobjManagmentScope As System.Object = Nothing
        Dim lobjManagmentScopeforAuthentication As System.Object = Nothing
        Dim strTreeNodeName As String = String.Empty
        Dim lblnIslocalCredentials As Boolean = False
        Dim lCtrlADConnectionManager As System.Object = Nothing
        Dim lblnIsaccountserviceadded As Boolean = False
        Dim lintConnectionStatus As mVariables.ConMGRConnectionStatusEnum
        Dim lobjConnectionStatus As System.Object
        Dim lCtrlConnectionManager As System.Object
        Dim lblnIsLocalBinding As Boolean
        Try
            strListFolderPermissionparentfolder = strShareFolderName
            strShareUNCPath = strShareFolderName
            ' Unlike the permission worker, this shows the waiting message with empty folder
            ' names.
            ShowDetailedProgressTrack("", "", "Finding domain controller.Please wait", False, False)
            If Not (String.IsNullOrEmpty(strDomainName)) Then
                Dim ResourceComputerName As System.Object
                ResourceComputerName = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                ResourceComputerName.WndHandle = 0
                ResourceComputerName.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
                ResourceComputerName.DBFileName = CurrentPath("Reports")
                Dim reportserver() As String = strDomainName.Split("\")
                If ((reportserver.Length > 0) AndAlso (String.IsNullOrEmpty(reportserver(0)) = False)) Then
                    strTreeNodeName = reportserver(0).Remove(0, 1)
                End If
                AssignedDomainName = strDomainName
                strActiveDirUsername = String.Empty
                strActiveDirPassword = String.Empty
                ResourceComputerName.GetDCName(strDomainName, strServerName, AssignedDomainController)
                ResourceComputerName = Nothing
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
                If AssignedDomainController = String.Empty Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "CheckFoldersAffectedbyDAC")
                End If
            End If

            lintConnectionStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
            lblnIsaccountserviceadded = True
            If IsInteractive = "Y" Then
                If (String.IsNullOrEmpty(AssignedDomainName) = False) Then
                    NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, strActiveDirUsername, strActiveDirPassword)
                    lblnIsLocalBinding = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding
                End If
                If HasRights("") = False And String.IsNullOrEmpty(strActiveDirUsername) = True And String.IsNullOrEmpty(strActiveDirPassword) = True Then
                    lobjConnectionStatus = xcmADConnectionmanager.GetConnectionStatus(AssignedDomainName)
                    lCtrlConnectionManager = Nothing

                    If xcmADConnectionmanager.GetConnectionObject(AssignedDomainName, lCtrlConnectionManager) = True Then
                        strActiveDirUsername = lCtrlConnectionManager.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        strActiveDirPassword = lCtrlConnectionManager.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                        lCtrlConnectionManager = Nothing
                    End If

                    If Not lobjConnectionStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled Then
                        blnConnectionviaAD = ConnectToComputer(xcmADConnectionmanager, AssignedDomainName, _
                               AssignedDomainController, "root\cimv2", strActiveDirUsername, strActiveDirPassword, lobjManagmentScope, lblnIsaccountserviceadded, Me.MainWindowHandle, lintConnectionStatus, lblnIsConnected, lobjManagmentScopeforAuthentication, lblnIsLocalBinding)
                        If lblnIsConnected = True Then
                            If xcmADConnectionmanager.GetConnectionObject(AssignedDomainName, lCtrlADConnectionManager) = True Then
                                strActiveDirUsername = lCtrlADConnectionManager.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                strActiveDirPassword = lCtrlADConnectionManager.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                lCtrlADConnectionManager = Nothing
                            End If
                        End If
                    End If
                Else
                    blnConnectionviaAD = True
                End If
            Else
                blnHasRights = HasRights("")
            End If
            ShowDetailedProgressTrack(strListFolderPermissionparentfolder, strListFolderPermissionparentfolder, "", False, False)
            ' The DAC-applied permissions of the share root are always read, whatever subfolder
            ' option is chosen.
            GetFolderAppliedDACPermissions(strServerName, strListFolderPermissionparentfolder, blnHideIdenticalPermission, AssignedDomainName)
            ' Leaf mode is kept out of the ProcessDirectory route, so with IncludeLeaf set even
            ' depth 0 goes through the list-based branches below.
            If blnIsLevel = True And lngSubfolderlevel = 0 And IncludeLeaf = False Then
                ProcessDirectory(blnIsLevel, strListFolderPermissionparentfolder, strServerName, blnHideIdenticalPermission, strDomainName)
            ElseIf lngSubfolderlevel <> 0 Or IncludeLeaf = True Then
                ' Only one traversal runs, chosen in this order: up-to, only-on, after, leaf. The
                ' first flag that is set wins, even when several are set.
                If IncludeUpto = True Then
                    ' Up-to mode collects every subfolder down to lngSubfolderlevel and reads each
                    ' one except the root.
                    TraverseSubFolders(strShareFolderName, lngSubfolderlevel, lstrSubDirectoryListArray)
                    For Each lstrDirectoryinfoIncludeupto In lstrSubDirectoryListArray
                        ShowDetailedProgressTrack(strListFolderPermissionparentfolder, lstrDirectoryinfoIncludeupto, "", False, False)
                        If Not String.Equals(lstrDirectoryinfoIncludeupto, strListFolderPermissionparentfolder) Then
                            GetFolderAppliedDACPermissions(strServerName, lstrDirectoryinfoIncludeupto, blnHideIdenticalPermission, strDomainName)
                        End If
                    Next
                ElseIf IncludeOnlyon = True Then
                    ' Only-on mode passes 0 as its second argument rather than lngSubfolderlevel,
                    ' so the depth it uses is decided inside TraverseSubFoldersOnlyOn.
                    TraverseSubFoldersOnlyOn(strShareFolderName, 0, lstrSubDirectoryListArray)
                    For Each lstrDirectoryinfoIncludeonly In lstrSubDirectoryListArray
                        ShowDetailedProgressTrack(strListFolderPermissionparentfolder, lstrDirectoryinfoIncludeonly, "", False, False)
                        If Not String.Equals(lstrDirectoryinfoIncludeonly, strListFolderPermissionparentfolder) Then
                            GetFolderAppliedDACPermissions(strServerName, lstrDirectoryinfoIncludeonly, blnHideIdenticalPermission, strDomainName)
                        End If
                    Next
                ElseIf IncludeAfter = True Then
                    ' After mode also passes 0 rather than lngSubfolderlevel to its traversal.
                    TraverseSubFoldersAfter(strShareFolderName, 0, lstrSubDirectoryListArray)
                    For Each lstrDirectoryinfoIncludeAfter In lstrSubDirectoryListArray
                        ShowDetailedProgressTrack(strListFolderPermissionparentfolder, lstrDirectoryinfoIncludeAfter, "", False, False)
                        If Not String.Equals(lstrDirectoryinfoIncludeAfter, strListFolderPermissionparentfolder) Then
                            GetFolderAppliedDACPermissions(strServerName, lstrDirectoryinfoIncludeAfter, blnHideIdenticalPermission, strDomainName)
                        End If
                    Next
                ElseIf IncludeLeaf = True Then
                    ' Leaf mode takes no depth argument at all. The list comes entirely from
                    ' TraverseSubFoldersOnLeaf.
                    TraverseSubFoldersOnLeaf(strShareFolderName, lstrSubDirectoryListArray)
                    For Each lstrDirectoryinfoIncludeLeaf In lstrSubDirectoryListArray
                        ShowDetailedProgressTrack(strListFolderPermissionparentfolder, lstrDirectoryinfoIncludeLeaf, "", False, False)
                        ' Like every branch here, this skips the root entry, which was already
                        ' read before the branches.
                        If Not String.Equals(lstrDirectoryinfoIncludeLeaf, strListFolderPermissionparentfolder) Then
                            GetFolderAppliedDACPermissions(strServerName, lstrDirectoryinfoIncludeLeaf, blnHideIdenticalPermission, strDomainName)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' An access-denied error is logged with a fixed message instead of Err.Description.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "CheckFoldersAffectedbyDAC")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckFoldersAffectedbyDAC")
            End If
        Finally
        End Try
    End Sub

End Class
