' Builds a share-permission report for a list of shared folders by reading each folder's access
' control list and, depending on per-folder options, the lists of its subfolders.
' GetShareDACpermissionsforfolder walks parallel option arrays, sets the selection flags and
' server name on the shared instance, and hands each folder to ListSubDACPermissons. That method
' finds the domain controller through a late-bound COM object, gets domain credentials when
' running interactively, records the root folder's ACL, then picks subfolders by level or Include
' flag and records each one. ListSubDACPermissonsISApplied follows the same flow but selects
' subfolders by level only, and both methods log exceptions rather than rethrow them.
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSAuditorHelpers


Partial Public Class BuiltinReports


#Region "variable declartion"
    ''' <summary>
    ''' Domain credentials used for the domain connection; cleared whenever a domain name is
    ''' supplied, then refilled from the AD connection manager or a stored connection object.
    ''' </summary>
    Private mstrDomainUserName As String
    Private mstrDomainPassword As String
    ''' <summary>
    ''' Checked before each share folder is processed; once True the loop exits and the remaining
    ''' folders get no entries.
    ''' </summary>
    Private mblnStopRequested As Boolean
    ''' <summary>
    ''' Root of the current walk; subfolders equal to it are skipped so the root's ACL is not
    ''' recorded a second time.
    ''' </summary>
    Private mstrRootFolder As String
    Private mobjDomainConnectionManager As ConnectionManager
    Private mstrVulnerabilityMainTable As String
    ''' <summary>
    ''' Receives the second table name passed to GetShareDACpermissionsforfolder.
    ''' </summary>
    Private mstrPermissionTable As String
    ''' <summary>
    ''' Set only on the non-interactive path, from HasRights with an empty argument.
    ''' </summary>
    Private mblnHasRights As Boolean
    ''' <summary>
    ''' Holds the result of ConnectToComputer, or True when the caller already has rights or
    ''' credentials and no connection attempt is made.
    ''' </summary>
    Private mblnDomainConnected As Boolean
#End Region


#Region "Get ShareDAC permissions for Folder"
    ''' <summary>
    ''' The option arrays are parallel: element i of each one describes the i-th share folder, so
    ''' all of them must be at least as long as varShareFoldersList.
    ''' </summary>
    Public Sub GetShareDACpermissionsforfolder(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object, ByVal Optional varEnumIncludeUptoList() As Object = Nothing, ByVal Optional varEnumIncludeOnlyonList() As Object = Nothing, ByVal Optional varEnumIncludeAfterList() As Object = Nothing, ByVal Optional varEnumIncludeLeafList() As Object = Nothing)
        Dim objComputer As String = String.Empty
        Try


            ' Arrow cursor while the report runs; progress is shown through
            ' ShowDetailedProgressTrack instead.
            Cursor.Current = Cursors.Arrow
            ' Both table names and the database name are set once, before any folder is read, so
            ' every folder writes to the same tables.
            MainTable = strTableName1
            mstrPermissionTable = strTableName2
            Me.DatabaseName = "NTFSSABR.ark"


            For i As Integer = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' Once mblnStopRequested is True, the remaining folders are skipped.
                If mblnStopRequested = False Then
                    ' The Include flags and Subfolderlevel are set on Me before
                    ' ListSubDACPermissons runs, because that method reads them to choose how
                    ' subfolders are picked.
                    Me.IncludeUpto = CBool(varEnumIncludeUptoList(i))
                    Me.IncludeAfter = CBool(varEnumIncludeAfterList(i))
                    Me.IncludeLeaf = CBool(varEnumIncludeLeafList(i))
                    Me.IncludeOnlyon = CBool(varEnumIncludeOnlyonList(i))
                    ' Subfolderlevel keeps the raw array value, while the same element is passed
                    ' below as a Long through CLng.
                    Me.Subfolderlevel = varSubFolderlevelList(i)
                    ' The server name is both stored in AssignedServerName and passed down as
                    ' objComputer, where it is used for the domain controller lookup and for every
                    ' ACL read.
                    objComputer = GetServerNameFromUNCPath(varShareFoldersList(i))
                    Me.AssignedServerName = objComputer
                    ListSubDACPermissons(objComputer, varShareFoldersList(i), CBool(varEnumShareFolderslevel(i)), CLng(varSubFolderlevelList(i)), blnHideIdenticalPermissons, varShareDomainList(i))
                Else
                    Exit For
                End If
            Next

        Catch ex As Exception
            ' An exception from any folder ends the whole loop, so later folders are not
            ' processed; only Err.Number and Err.Description are logged.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetShareDACpermissionsforfolder")
        End Try
    End Sub
#End Region


#Region "List SubFolder DAC Permissions for DAC Folder"
    ''' <summary>
    ''' Records the ACL of strTopFolder and then of the subfolders chosen by blnListLevel,
    ''' lngSubFolderLevel and the Include flags on Me; XstrDomainName, when not empty, drives the
    ''' domain controller lookup and the credentials used.
    ''' </summary>
    Private Sub ListSubDACPermissons(ByVal objComputer As String, ByVal strTopFolder As String, ByVal blnListLevel As Boolean, ByVal lngSubFolderLevel As Long, ByVal blnIdenticalStatus As Boolean, ByVal XstrDomainName As String)
        Dim strSubFolders As New List(Of String)
        Dim blnShowPrompt As Boolean = False
        Dim objConnection As Object = Nothing
        Dim objConnectAs As Object = Nothing
        Dim objStatus As Object
        Dim strMessage As Object = Nothing
        Dim strDomain As String = String.Empty
        Dim blnExists As Boolean = False
        Dim blnIsLocalBinding As Boolean
        Dim blnIsconnect As Boolean
        Dim ConMGRConnectionStatus As mVariables.ConMGRConnectionStatusEnum

        Try

            Dim strlevel() As String
            Dim objConnectInfo As Object
            mstrRootFolder = strTopFolder
            ' strShareUNCPath is set here but not in ListSubDACPermissonsISApplied.
            strShareUNCPath = strTopFolder
            Call ShowDetailedProgressTrack("", "", "Finding domain controller. Please wait", False, False)
            If Not String.IsNullOrEmpty(XstrDomainName) Then
                ' The report object is created late-bound by ProgID, so its members are resolved
                ' only at run time.
                With CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                    .WndHandle = 0
                    .ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
                    .DBFileName = CurrentPath("Reports")
                    ' strDomain is the first backslash-separated part minus its first character,
                    ' for example "ABC\x" splits to "ABC" and becomes "BC".
                    strlevel = XstrDomainName.Split("\"c)
                    If strlevel.Length > 0 Then
                        If Not String.IsNullOrEmpty(strlevel(0)) Then
                            strDomain = strlevel(0).Remove(0, 1)
                        End If
                    End If
                    AssignedDomainName = XstrDomainName
                    ' Clearing the credentials keeps a previous folder's domain logon from being
                    ' reused for this domain.
                    mstrDomainUserName = String.Empty
                    mstrDomainPassword = String.Empty
                    ' AssignedDomainController is passed so the call can write the controller name
                    ' into it; the next line relies on that value.
                    Call .GetDCName(XstrDomainName, objComputer, AssignedDomainController)
                End With
                ' Removes every "\\" and surrounding spaces, so "\\DC01 " becomes "DC01".
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
                ' A missing controller is only logged; the report still goes on and reads ACLs.
                If Me.AssignedDomainController = String.Empty Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetlistedSubfolderDACPermissionsforDACFolder")
                End If
            End If

            ConMGRConnectionStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
            blnShowPrompt = True
            If IsInteractive = "Y" Then
                If Not String.IsNullOrEmpty(AssignedDomainName) Then
                    ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, mstrDomainUserName, mstrDomainPassword)
                    blnIsLocalBinding = ADConnectionManager.IsLocalBinding
                End If
                ' VB And evaluates all three operands, so HasRights is always called; the
                ' connection manager is consulted only when the caller lacks rights and neither a
                ' user name nor a password was found.
                If HasRights("") = False And String.IsNullOrEmpty(mstrDomainUserName) = True And String.IsNullOrEmpty(mstrDomainPassword) = True Then
                    objStatus = mobjDomainConnectionManager.GetConnectionStatus(AssignedDomainName)
                    objConnectInfo = Nothing
                    ' A stored connection for the domain supplies credentials before connecting,
                    ' which can avoid a prompt.
                    If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, objConnectInfo) Then
                        mstrDomainUserName = objConnectInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        mstrDomainPassword = objConnectInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                        objConnectInfo = Nothing
                    End If
                    If Not objStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled Then
                        ' Connects to the root\cimv2 namespace on the domain controller;
                        ' blnShowPrompt is True, so the user may be asked for a logon under
                        ' MainWindowHandle.
                        Me.mblnDomainConnected = mFunctions.ConnectToComputer(mobjDomainConnectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", mstrDomainUserName, mstrDomainPassword, objConnection, blnShowPrompt, MainWindowHandle, ConMGRConnectionStatus, blnIsconnect, strMessage, blnIsLocalBinding)
                        ' After a successful connect the credentials are read back from the
                        ' connection manager, so any entered at the prompt are kept for later use.
                        If blnIsconnect Then
                            If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, objConnectAs) Then
                                mstrDomainUserName = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                mstrDomainPassword = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                objConnectAs = Nothing
                            End If
                        End If
                    End If
                Else
                    ' Existing rights or stored credentials count as connected without calling
                    ' ConnectToComputer.
                    mblnDomainConnected = True
                End If

            Else
                ' Non-interactive runs never connect or prompt; only the rights check is recorded.
                mblnHasRights = HasRights("")


            End If
            Call ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)
            ' The root ACL is always recorded first and uses AssignedDomainName, while subfolders
            ' use XstrDomainName; the two match only when XstrDomainName was not empty.
            GetACLofDACFolder(objComputer, mstrRootFolder, blnIdenticalStatus, AssignedDomainName)
            ' ProcessDirectory handles the list-level case with level 0 and no leaf mode. A
            ' non-zero level or leaf mode uses one traversal, checked in the order Upto, Onlyon,
            ' After, Leaf. With level 0 and IncludeLeaf True plus IncludeUpto True, Upto wins and
            ' gets level 0. If blnListLevel is False, level is 0 and leaf mode is off, only the
            ' root is recorded.
            If blnListLevel = True And lngSubFolderLevel = 0 And Me.IncludeLeaf = False Then
                Call ProcessDirectory(blnListLevel, mstrRootFolder, objComputer, blnIdenticalStatus, XstrDomainName)
            ElseIf lngSubFolderLevel <> 0 Or Me.IncludeLeaf = True Then
                If Me.IncludeUpto = True Then
                    ' TraverseSubFolders fills strSubFolders down to lngSubFolderLevel, and each
                    ' listed folder is then read in list order.
                    TraverseSubFolders(strTopFolder, lngSubFolderLevel, strSubFolders)
                    For Each strSubFolder As String In strSubFolders
                        Call ShowDetailedProgressTrack(mstrRootFolder, strSubFolder, "", False, False)
                        If Not String.Equals(strSubFolder, mstrRootFolder) Then
                            GetACLofDACFolder(objComputer, strSubFolder, blnIdenticalStatus, XstrDomainName)
                        End If
                    Next strSubFolder
                ElseIf Me.IncludeOnlyon = True Then
                    ' The only-on and after traversals start at depth 0 and receive no level
                    ' argument here.
                    TraverseSubFoldersOnlyOn(strTopFolder, 0, strSubFolders)
                    For Each strSubFolder As String In strSubFolders
                        Call ShowDetailedProgressTrack(mstrRootFolder, strSubFolder, "", False, False)
                        If Not String.Equals(strSubFolder, mstrRootFolder) Then
                            GetACLofDACFolder(objComputer, strSubFolder, blnIdenticalStatus, XstrDomainName)
                        End If
                    Next strSubFolder
                ElseIf Me.IncludeAfter = True Then
                    TraverseSubFoldersAfter(strTopFolder, 0, strSubFolders)
                    For Each strSubFolder As String In strSubFolders
                        Call ShowDetailedProgressTrack(mstrRootFolder, strSubFolder, "", False, False)
                        If Not String.Equals(strSubFolder, mstrRootFolder) Then
                            GetACLofDACFolder(objComputer, strSubFolder, blnIdenticalStatus, XstrDomainName)
                        End If
                    Next strSubFolder
                ElseIf Me.IncludeLeaf = True Then
                    ' Leaf mode takes no depth and collects folders from strTopFolder only.
                    TraverseSubFoldersOnLeaf(strTopFolder, strSubFolders)
                    For Each strSubFolder As String In strSubFolders
                        Call ShowDetailedProgressTrack(mstrRootFolder, strSubFolder, "", False, False)
                        If Not String.Equals(strSubFolder, mstrRootFolder) Then
                            GetACLofDACFolder(objComputer, strSubFolder, blnIdenticalStatus, XstrDomainName)
                        End If
                    Next strSubFolder
                End If
            End If

            Return
        Catch ex As Exception
            ' Access denial gets a fixed message; either way the first exception ends the walk, so
            ' folders after it get no entries.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetlistedSubfolderDACPermissionsforDACFolder")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetlistedSubfolderDACPermissionsforDACFolder")
            End If
            Return
        Finally

        End Try
    End Sub
#End Region

#Region "List subfolder permissions level wise"
    ''' <summary>
    ''' Same domain and credential steps as ListSubDACPermissons, but subfolder choice ignores the
    ''' Include flags: level 0 with blnListLevel goes to ProcessDirectory, and any non-zero level
    ''' goes to TraverseSubFolders.
    ''' </summary>
    Private Sub ListSubDACPermissonsISApplied(ByVal objComputer As String, ByVal strTopFolder As String, ByVal blnListLevel As Boolean, ByVal lngSubFolderLevel As Long, ByVal blnIdenticalStatus As Boolean, ByVal XstrDomainName As String)
        Dim strSubFolders As New List(Of String)
        Dim blnShowPrompt As Boolean = False
        Dim objConnection As Object = Nothing
        Dim objConnectAs As Object = Nothing
        Dim objStatus As Object
        Dim strMessage As Object = Nothing
        Dim strDomain As String = String.Empty
        Dim blnExists As Boolean = False
        Dim blnIsLocalBinding As Boolean
        Dim blnIsconnect As Boolean
        Dim ConMGRConnectionStatus As mVariables.ConMGRConnectionStatusEnum
        Try

            Dim strlevel() As String
            Dim objConnectInfo As Object
            mstrRootFolder = strTopFolder
            ' Unlike ListSubDACPermissons, the first progress call already shows the root folder
            ' instead of empty strings.
            Call ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "Finding domain controller.Please wait", False, False)
            If Not String.IsNullOrEmpty(XstrDomainName) Then
                With CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                    .WndHandle = 0
                    .ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
                    .DBFileName = CurrentPath("Reports")
                    strlevel = XstrDomainName.Split("\"c)
                    If strlevel.Length > 0 Then
                        If Not String.IsNullOrEmpty(strlevel(0)) Then
                            strDomain = strlevel(0).Remove(0, 1)
                        End If
                    End If
                    AssignedDomainName = XstrDomainName
                    mstrDomainUserName = String.Empty
                    mstrDomainPassword = String.Empty
                    Call .GetDCName(XstrDomainName, objComputer, AssignedDomainController)
                End With
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
                If Me.AssignedDomainController = String.Empty Then
                    ' Logged under a different method name than the same condition in
                    ' ListSubDACPermissons, which helps tell the two paths apart in the log.
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFolderPermissions")
                End If
            End If
            ConMGRConnectionStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
            blnShowPrompt = True
            If IsInteractive = "Y" Then
                If Not String.IsNullOrEmpty(AssignedDomainName) Then
                    ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, mstrDomainUserName, mstrDomainPassword)
                    blnIsLocalBinding = ADConnectionManager.IsLocalBinding
                End If
                If HasRights("") = False And String.IsNullOrEmpty(mstrDomainUserName) = True And String.IsNullOrEmpty(mstrDomainPassword) = True Then
                    objStatus = mobjDomainConnectionManager.GetConnectionStatus(AssignedDomainName)
                    objConnectInfo = Nothing
                    If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, objConnectInfo) Then
                        mstrDomainUserName = objConnectInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        mstrDomainPassword = objConnectInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                        objConnectInfo = Nothing

                    End If
                    If Not objStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled Then
                        Me.mblnDomainConnected = mFunctions.ConnectToComputer(mobjDomainConnectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", mstrDomainUserName, mstrDomainPassword, objConnection, blnShowPrompt, MainWindowHandle, ConMGRConnectionStatus, blnIsconnect, strMessage, blnIsLocalBinding)
                        If blnIsconnect Then
                            If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, objConnectAs) Then
                                mstrDomainUserName = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                mstrDomainPassword = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                objConnectAs = Nothing
                            End If
                        End If
                    End If
                Else
                    mblnDomainConnected = True
                End If
            Else
                ' As in ListSubDACPermissons, non-interactive runs only record the rights check
                ' and never connect.
                mblnHasRights = HasRights("")
            End If
            Call ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)
            GetACLofDACFolder(objComputer, mstrRootFolder, blnIdenticalStatus, AssignedDomainName)
            ' With blnListLevel False and level 0, only the root ACL recorded above ends up in the
            ' report.
            If blnListLevel = True And lngSubFolderLevel = 0 Then
                Call ProcessDirectory(blnListLevel, mstrRootFolder, objComputer, blnIdenticalStatus, XstrDomainName)
            ElseIf lngSubFolderLevel <> 0 Then
                TraverseSubFolders(strTopFolder, lngSubFolderLevel, strSubFolders)
                For Each strSubFolder As String In strSubFolders
                    Call ShowDetailedProgressTrack(mstrRootFolder, strSubFolder, "", False, False)
                    ' The root was recorded before the loop, so an entry equal to mstrRootFolder
                    ' is skipped.
                    If Not String.Equals(strSubFolder, mstrRootFolder) Then
                        GetACLofDACFolder(objComputer, strSubFolder, blnIdenticalStatus, XstrDomainName)
                    End If
                Next strSubFolder
            End If
            Return
        Catch ex As Exception
            ' The first exception ends the subfolder loop; the access-denied case is logged with a
            ' fixed message instead of Err.Description.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetlistedSubfolderDACPermissioonsISApplied")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetlistedSubfolderDACPermissioonsISApplied")
            End If
            Return
        Finally

        End Try
    End Sub
#End Region

End Class
