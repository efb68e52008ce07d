Imports NTFSSecurityManagementSuiteCommon
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
Imports CollectorCommon

Partial Public Class BuiltinReports

#Region " Private Variables"
    ''' <summary>
    ''' Domain credentials for the run; cleared whenever a domain name is supplied, then refilled
    ''' from stored domain credentials or from the connection manager's connection object.
    ''' </summary>
    Private mstrUserName As String
    Private mstrPassword As String
    ''' <summary>
    ''' Root folder of the current run, set from ResultFileName at the start of
    ''' FindSubFolderPermissionsRecursive; the IsEqual* checks compare against it case-insensitively
    ''' to recognise the root.
    ''' </summary>
    Private mstrSubFolder As String
    ''' <summary>
    ''' Connection manager queried for connection status, stored user name and password, and passed
    ''' to ConnectToComputer.
    ''' </summary>
    Private _ObjCMConnectionManager As NTFSSecurityManagementSuiteCommon.ConnectionManager
    ''' <summary>
    ''' Progress targets: the two RichTextBoxes are used unless mstrUseForm is "N", in which case
    ''' the two TextBoxes are written instead.
    ''' </summary>
    Private mobjLabelCurrentTask As System.Windows.Forms.RichTextBox
    Private mobjLabelProcessingTask As System.Windows.Forms.RichTextBox
    Private mtxtCurrentTask As System.Windows.Forms.TextBox
    Private mtxtProcessingTask As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Only assigned in non-interactive mode, from HasRights("").
    ''' </summary>
    Private mblnIsInteractive As Boolean
    Private mstrUseForm As String
    ''' <summary>
    ''' Result of ConnectToComputer, or True when the current rights suffice or stored credentials
    ''' exist.
    ''' </summary>
    Private mblnIsConnected As Boolean
#End Region

    ''' <summary>
    ''' Runs one report pass: resolve the domain controller, obtain credentials, report the root
    ''' folder, then either recurse with ProcessDirectory or walk a folder list from FindFolders.
    ''' ResultFileName is the root folder path, not an output file. Every exception is caught and
    ''' logged, so a failure ends the pass quietly.
    ''' </summary>
    Private Sub FindSubFolderPermissionsRecursive(ByVal path As String, ByVal ResultFileName As String, ByVal strSubFolder As Boolean,
                                         ByVal intFiles As Long,
                                         ByVal blnIsIncludeFiles As Boolean, ByVal DomainName As String)
        Dim objSubFoldersCollection As New List(Of String)
        Dim blnIsFinished As Boolean = False
        Dim vInputTable As Object = Nothing
        Dim objInfo As Object = Nothing
        Dim EnumerateFolderStatus As mVariables.ConMGRConnectionStatusEnum
        Dim blnIsGetConnectionObject As Boolean = False
        Dim vCoreObject As Object
        Dim blnIsEncryptReport As Boolean
        Dim ObjARKReports As Object
        Dim ArrPath As String()
        Dim strMachineName As String = String.Empty
        Dim IsLocalMachine As Boolean
        Dim vUserName As Object = Nothing

        Try
            mstrSubFolder = ResultFileName
            WriteProcessInfo("", "", "Finding domain controller.Please wait")
            ' preinitialization
            If String.IsNullOrEmpty(DomainName) = False Then
                ' Late-bound COM object created by ProgID, used only to resolve the domain
                ' controller and released straight after.
                ObjARKReports = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                ObjARKReports.WndHandle = 0
                ObjARKReports.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")

                ObjARKReports.DBFileName = CurrentPath("Reports")
                ' Drops the first character of the text before the first backslash, e.g.
                ' "XHOST\dom" gives "HOST"; input starting with a backslash leaves the first
                ' segment empty, so strMachineName stays empty.
                ArrPath = DomainName.Split("\")
                If ArrPath.Length > 0 Then
                    If String.IsNullOrEmpty(ArrPath(0)) = False Then
                        strMachineName = ArrPath(0).Remove(0, 1)
                    End If
                End If
                AssignedDomainName = DomainName
                mstrUserName = String.Empty
                mstrPassword = String.Empty
                ' The controller name is read back from AssignedDomainController afterwards, and
                ' every "\\" is stripped, e.g. "\\DC01 " becomes "DC01".
                ObjARKReports.GetDCName(DomainName, path, AssignedDomainController)
                ObjARKReports = Nothing
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim()
                ' An unresolved controller is only logged; the pass continues and later calls
                ' receive an empty controller name.
                If AssignedDomainController = String.Empty Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFolderPermissions")
                End If
            End If

            ' Start from not-connected and ask for a connection object; ConnectToComputer receives
            ' both values.
            EnumerateFolderStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
            blnIsGetConnectionObject = True

            If IsInteractive = "Y" Then
                If String.IsNullOrEmpty(AssignedDomainName) = False Then
                    ' Stored credentials for the domain are tried first, and the local-binding
                    ' flag is kept for ConnectToComputer.
                    NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, mstrUserName, mstrPassword)
                    IsLocalMachine = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding
                End If
                ' HasRights is evaluated every time because And does not short-circuit; the
                ' connection manager is consulted only when rights are lacking and no stored user
                ' name or password was found.
                If HasRights("") = False And String.IsNullOrEmpty(mstrUserName) And String.IsNullOrEmpty(mstrPassword) Then
                    vCoreObject = _ObjCMConnectionManager.GetConnectionStatus(AssignedDomainName)

                    Dim objConnectInfo As Object = Nothing
                    ' Credentials already held by the connection manager replace the empty ones
                    ' before connecting.
                    If _ObjCMConnectionManager.GetConnectionObject(AssignedDomainName, objConnectInfo) Then
                        mstrUserName = objConnectInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        mstrPassword = objConnectInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                        objConnectInfo = Nothing
                    End If

                    ' When the user cancelled the login, no connection is attempted and
                    ' mblnIsConnected keeps its earlier value.
                    If Not vCoreObject = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled Then
                        mblnIsConnected = mFunctions.ConnectToComputer(_ObjCMConnectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", mstrUserName, mstrPassword, vInputTable, blnIsGetConnectionObject, MainWindowHandle, EnumerateFolderStatus, blnIsEncryptReport, vUserName, IsLocalMachine)
                        ' When ConnectToComputer sets this flag, credentials are read again so the
                        ' values used afterwards are those the connection manager now holds.
                        If blnIsEncryptReport = True Then
                            If _ObjCMConnectionManager.GetConnectionObject(AssignedDomainName, objInfo) Then
                                mstrUserName = objInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                mstrPassword = objInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                objInfo = Nothing
                            End If

                        End If
                    End If
                Else
                    mblnIsConnected = True
                End If
            Else
                mblnIsInteractive = HasRights("")     'for schedule conn mgr gives data or not
            End If

            ' Shows the root folder as both the current folder and the current task.
            WriteProcessInfo(mstrSubFolder, mstrSubFolder)

            ' The root is always reported first, with the resolved domain name.
            GetGroupFilePath(path, mstrSubFolder, blnIsIncludeFiles, AssignedDomainName)

            ' Three outcomes: subfolders True with intFiles 0 recurses through ProcessDirectory;
            ' nonzero intFiles reports each folder FindFolders returns; subfolders False with
            ' intFiles 0 reports only the root.
            If strSubFolder = True And intFiles = 0 Then
                ProcessDirectory(strSubFolder, mstrSubFolder, path, blnIsIncludeFiles, DomainName)
            Else
                If intFiles <> 0 Then
                    FindFolders(ResultFileName, intFiles, objSubFoldersCollection)
                    For Each strSkipListFile As String In objSubFoldersCollection
                        WriteProcessInfo(mstrSubFolder, System.IO.Path.GetFileName(strSkipListFile))
                        ' The root was already reported above, so it is skipped here; this
                        ' comparison is ordinal and case-sensitive.
                        If String.Equals(strSkipListFile, mstrSubFolder) Then
                            Continue For
                        End If
                        ' Listed folders get the caller's DomainName rather than
                        ' AssignedDomainName.
                        GetGroupFilePath(path, strSkipListFile, blnIsIncludeFiles, DomainName)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Both branches end the sub, so no exception leaves this method. An access-denied
            ' error only gets a different log message.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetsubfolderAppliedPolicy")
                Exit Sub
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetsubfolderAppliedPolicy")
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' A non-empty Message replaces only the current-task text and leaves the processing text
    ''' alone. Otherwise it writes, e.g. for ("C:\Data", "Sub"), "Current folder: C:\Data" and
    ''' "Currently processing: Sub", or just "Sub" when blnIsPick is True. The return value is never
    ''' assigned, so callers get False.
    ''' </summary>
    Private Function WriteProcessInfo(ByVal Path As String, ByVal CurrentTask As String, Optional ByVal Message As String = "", Optional ByVal ShowTaskStatus As Boolean = False, Optional ByVal blnIsPick As Boolean = False) As Boolean
        ' Any value other than "N", including an empty string, selects the RichTextBox pair, which
        ' is updated only when both are set.
        If mstrUseForm <> "N" Then
            If Not mobjLabelCurrentTask Is Nothing AndAlso Not mobjLabelProcessingTask Is Nothing Then
                If Not Message = "" Then
                    mobjLabelCurrentTask.Text = Message
                    Exit Function
                Else
                    mobjLabelCurrentTask.Text = ""
                    mobjLabelCurrentTask.Text = "Current folder: " & Path

                    mobjLabelProcessingTask.Text = ""

                    If blnIsPick = False Then
                        mobjLabelProcessingTask.Text = "Currently processing: " & CurrentTask
                    Else
                        mobjLabelProcessingTask.Text = CurrentTask
                    End If

                End If
            End If
        Else
            If Not Me.mtxtCurrentTask Is Nothing AndAlso Not mtxtCurrentTask Is Nothing Then
                If Not Message = "" Then
                    Me.mtxtCurrentTask.Text = Message
                    Exit Function
                Else
                    Me.mtxtCurrentTask.Text = ""
                    Me.mtxtCurrentTask.Text = "Current folder: " & Path
                    Me.mtxtProcessingTask.Text = ""

                    If blnIsPick = False Then
                        mtxtProcessingTask.Text = "Currently processing: " & CurrentTask
                    Else
                        mtxtProcessingTask.Text = CurrentTask
                    End If
                End If
            End If

        End If
    End Function
    ''' <summary>
    ''' Forwards the description to the processing dialog; the path argument is not used and the
    ''' result is the default False.
    ''' </summary>
    Private Function WriteProgressStatusInfo(ByVal strReportDescription As String, ByVal strPath As String) As Boolean
        objProcessingDlg.SetReportDescription(strReportDescription)
    End Function
    ''' <summary>
    ''' True only when strPath2 has at least one access rule and every rule, explicit or inherited,
    ''' is inherited. False for the same path as strPath1 (case-insensitive), for an empty rule
    ''' list, or after a logged error. Example: [inherited, inherited] gives True; [inherited,
    ''' explicit] gives False at the second rule.
    ''' </summary>
    Private Function IsEqualACL_SubFoldeer(ByVal strPath1 As String, ByVal strPath2 As String) As Boolean
        Dim objSubDirectorySecurity As DirectorySecurity = Nothing
        Dim objAuthorizationcollection As AuthorizationRuleCollection = Nothing
        Dim ReturnValue As Boolean = False
        Dim rule As FileSystemAccessRule = Nothing
        Dim ienum As System.Collections.IEnumerator = Nothing
        Try
            If String.Equals(strPath1, strPath2, StringComparison.InvariantCultureIgnoreCase) Then
                Return False
                Exit Function
            End If
            objSubDirectorySecurity = System.IO.Directory.GetAccessControl(strPath2)
            objAuthorizationcollection = objSubDirectorySecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))

            ienum = objAuthorizationcollection.GetEnumerator
            While (ienum.MoveNext)
                rule = CType(ienum.Current, FileSystemAccessRule)
                ' The first explicit rule decides the result, so no later rule needs to be read.
                If rule.IsInherited = True Then
                    ReturnValue = True
                Else
                    ReturnValue = False
                    Return ReturnValue
                    Exit Function
                End If
            End While
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckISEqualACl")
        Finally
            objSubDirectorySecurity = Nothing
            objAuthorizationcollection = Nothing
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' True when the directory has no explicit access rules, i.e. everything is inherited; the root
    ''' folder and read errors give False.
    ''' </summary>
    Private Function IsEqualACE_SubFoleder(ByVal strPath1 As String) As Boolean
        Dim objSubDirectorySecurity As DirectorySecurity = Nothing
        Dim objAuthorizationcollection As AuthorizationRuleCollection = Nothing
        Dim ReturnValue As Boolean = False
        Try
            If String.Equals(strPath1, mstrSubFolder, StringComparison.InvariantCultureIgnoreCase) Then
                Return ReturnValue
                Exit Function
            End If
            objSubDirectorySecurity = System.IO.Directory.GetAccessControl(strPath1)
            ' includeExplicit True, includeInherited False: only explicit rules are counted.
            objAuthorizationcollection = objSubDirectorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
            If objAuthorizationcollection Is Nothing = False Then
                If objAuthorizationcollection.Count > 0 Then
                    ReturnValue = False
                Else
                    ReturnValue = True
                End If
            Else
                ReturnValue = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACE")
        Finally
            objAuthorizationcollection = Nothing
            objSubDirectorySecurity = Nothing
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Compares a subfolder's access rules with the root's. Calling it with the root caches the
    ''' root's rules in the class-level parent collection and returns False, so the root must be
    ''' checked first. Otherwise a missing cache raises an error that is logged and returns False.
    ''' </summary>
    Private Function IsEqualACE_WithParent(ByVal strPath1 As String) As Boolean
        Dim objSubDirectorySecurity As DirectorySecurity = Nothing
        Dim objAuthorizationcollection As AuthorizationRuleCollection = Nothing
        Dim ReturnValue As Boolean = False
        Dim list As New List(Of String) 'create for checking the Acl of directpry
        Dim ActualValue As String
        Dim previousValue As String
        Dim previousAccessType As String
        Dim ActualAccessType As String
        Dim ReturnValue1 As Boolean = False

        Try
            If String.Equals(strPath1, mstrSubFolder, StringComparison.InvariantCultureIgnoreCase) Then
                objparentdirectorysecurity = System.IO.Directory.GetAccessControl(mstrSubFolder)
                objAuthorizationcollectionforparent = objparentdirectorysecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If
            ' Same condition as above; kept separate so the cache is filled before returning.
            If String.Equals(strPath1, mstrSubFolder, StringComparison.InvariantCultureIgnoreCase) Then
                Return ReturnValue
                Exit Function
            End If
            objSubDirectorySecurity = System.IO.Directory.GetAccessControl(strPath1)
            objAuthorizationcollection = objSubDirectorySecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            Dim rule As FileSystemAccessRule
            ' SIDs of every rule on the subfolder; parent SIDs are looked up here with an ordinal,
            ' case-sensitive Contains.
            For Each rule In objAuthorizationcollection
                list.Add(rule.IdentityReference.Value.ToString())
            Next
            If objAuthorizationcollection Is Nothing = False Then
                ' A different rule count means different permissions, e.g. root 3 rules, subfolder
                ' 4 gives False.
                If objAuthorizationcollection.Count <> objAuthorizationcollectionforparent.Count Then
                    ReturnValue1 = False
                Else
                    ' ReturnValue works as a stop flag: after a rights or access-type mismatch it
                    ' is True, and the next outer pass exits. ReturnValue1 carries the result,
                    ' which is the last value assigned.
                    For Each subdirectoarrule As FileSystemAccessRule In objAuthorizationcollection
                        If subdirectoarrule.IsInherited = True Then
                            If ReturnValue = True Then
                                Exit For
                            Else
                                ' For each root rule: a SID absent from the subfolder gives False
                                ' and ends this inner loop. A root rule with the same SID as the
                                ' current subfolder rule must match its rights and Allow/Deny
                                ' text. Example: both Allow FullControl keeps True; Allow
                                ' ReadAndExecute against Allow FullControl gives False.
                                For Each parentdirectoaryrule As FileSystemAccessRule In objAuthorizationcollectionforparent
                                    ActualValue = parentdirectoaryrule.IdentityReference.Value.ToString()
                                    previousValue = subdirectoarrule.IdentityReference.Value.ToString()
                                    If list.Contains(ActualValue) Then
                                        ReturnValue1 = True
                                        If String.Equals(previousValue, ActualValue, System.StringComparison.InvariantCultureIgnoreCase) Then
                                            ActualAccessType = parentdirectoaryrule.AccessControlType.ToString()
                                            previousAccessType = subdirectoarrule.AccessControlType.ToString()
                                            Dim permmisiiontoActualvalue = parentdirectoaryrule.FileSystemRights.ToString()
                                            Dim permisiiontopreviousvalue = subdirectoarrule.FileSystemRights.ToString()
                                            If String.Equals(permisiiontopreviousvalue, permmisiiontoActualvalue, System.StringComparison.InvariantCultureIgnoreCase) And String.Equals(previousAccessType, ActualAccessType, System.StringComparison.InvariantCultureIgnoreCase) Then
                                                ReturnValue1 = True
                                            Else
                                                ReturnValue1 = False
                                                ReturnValue = True
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        ReturnValue1 = False
                                        Exit For
                                    End If
                                Next
                            End If
                        Else
                            ' An explicit rule on the subfolder means it does not simply mirror
                            ' the root, so the check stops with False.
                            ReturnValue1 = False
                            Exit For
                        End If
                    Next
                End If
            Else
                ' Reached only when the rule collection is Nothing, which counts as equal.
                ReturnValue1 = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACEVulnerability")
        Finally
            objAuthorizationcollection = Nothing
            objSubDirectorySecurity = Nothing
        End Try
        Return ReturnValue1
    End Function
    ''' <summary>
    ''' File counterpart of IsEqualACE_SubFoleder: True when the file carries no explicit access
    ''' rules.
    ''' </summary>
    Private Function IsEqualACE_SubFoleder_File(ByVal strPath1 As String) As Boolean
        Dim objSubDirectorySecurity As FileSecurity = Nothing
        Dim objAuthorizationcollection As AuthorizationRuleCollection = Nothing
        Dim ReturnValue As Boolean = False
        Try
            If String.Equals(strPath1, mstrSubFolder, StringComparison.InvariantCultureIgnoreCase) Then
                Return ReturnValue
                Exit Function
            End If
            objSubDirectorySecurity = System.IO.File.GetAccessControl(strPath1)
            objAuthorizationcollection = objSubDirectorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
            If objAuthorizationcollection Is Nothing = False Then
                If objAuthorizationcollection.Count > 0 Then
                    ReturnValue = False
                Else
                    ReturnValue = True
                End If
            Else
                ReturnValue = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACE_File")
        Finally
            objAuthorizationcollection = Nothing
            objSubDirectorySecurity = Nothing
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' True when the file has no explicit audit (SACL) entries. Reading the audit section needs the
    ''' security privilege, and a read failure is logged and returns False.
    ''' </summary>
    Private Function IsEqualACE_SubFoleder_File_Audit(ByVal strPath1 As String) As Boolean
        Dim objSubDirectorySecurity As FileSecurity = Nothing
        Dim objAuthorizationcollection As AuthorizationRuleCollection = Nothing
        Dim ReturnValue As Boolean = False
        Try
            If String.Equals(strPath1, mstrSubFolder, StringComparison.InvariantCultureIgnoreCase) Then
                Return ReturnValue
                Exit Function
            End If

            ' Only the Audit and Owner sections are requested; the access rules are not needed
            ' here.
            objSubDirectorySecurity = File.GetAccessControl(strPath1, AccessControlSections.Audit Or AccessControlSections.Owner)
            objAuthorizationcollection = objSubDirectorySecurity.GetAuditRules(True, False, GetType(SecurityIdentifier))
            If objAuthorizationcollection Is Nothing = False Then
                If objAuthorizationcollection.Count > 0 Then
                    ReturnValue = False
                Else
                    ReturnValue = True
                End If
            Else
                ReturnValue = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACEForFileAudit")
        Finally
            objAuthorizationcollection = Nothing
            objSubDirectorySecurity = Nothing
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Directory counterpart of the file audit check: True when the folder has no explicit audit
    ''' rules.
    ''' </summary>
    Private Function IsEqualACE_SubFoleder_Audit(ByVal strPath1 As String) As Boolean
        Dim objSubDirectorySecurity As DirectorySecurity = Nothing
        Dim objAuthorizationcollection As AuthorizationRuleCollection = Nothing
        Dim ReturnValue As Boolean = False
        Try
            If String.Equals(strPath1, mstrSubFolder, StringComparison.InvariantCultureIgnoreCase) Then
                Return ReturnValue
                Exit Function
            End If

            objSubDirectorySecurity = Directory.GetAccessControl(strPath1, AccessControlSections.Audit)
            objAuthorizationcollection = objSubDirectorySecurity.GetAuditRules(True, False, GetType(SecurityIdentifier))
            If objAuthorizationcollection Is Nothing = False Then
                If objAuthorizationcollection.Count > 0 Then
                    ReturnValue = False
                Else
                    ReturnValue = True
                End If
            Else
                ReturnValue = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsEqualACEForAudit")
        Finally
            objAuthorizationcollection = Nothing
            objSubDirectorySecurity = Nothing
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' File version of the all-rules-inherited check: True when the file has at least one rule and
    ''' every rule is inherited. Unlike the directory version, the same-path test here is ordinal
    ''' and case-sensitive.
    ''' </summary>
    Private Function CheckISEqualAclFile(ByVal strPAth1 As String, ByVal strpath2 As String) As Boolean
        Dim objSubDirectorySecurity As FileSecurity = Nothing
        Dim objAuthorizationcollection As AuthorizationRuleCollection = Nothing
        Dim ReturnValue As Boolean = False
        Dim rule As FileSystemAccessRule = Nothing
        Dim ienum As System.Collections.IEnumerator = Nothing
        Dim strAccount As String = String.Empty

        Try

            ' strAccount is initialised just above and not changed before this test.
            If strAccount = TYPE_FOLDER Then
                ReturnValue = IsEqualACE_SubFoleder(strpath2)
            Else
                If String.Equals(strPAth1, strpath2) Then

                    Return False
                    Exit Function
                End If
                objSubDirectorySecurity = System.IO.File.GetAccessControl(strpath2)
                objAuthorizationcollection = objSubDirectorySecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
                ienum = objAuthorizationcollection.GetEnumerator
                While (ienum.MoveNext)
                    rule = CType(ienum.Current, FileSystemAccessRule)
                    If rule.IsInherited = True Then
                        ReturnValue = True
                    Else
                        ReturnValue = False
                        ' GoTo leaves the Try block, so Finally runs before jumping to the shared
                        ' Return with False.
                        GoTo 1
                        Exit Function
                    End If
                End While
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckISEqualAClFile")
        Finally
            objSubDirectorySecurity = Nothing
            objAuthorizationcollection = Nothing
            strAccount = Nothing
        End Try
1:      Return ReturnValue
    End Function
    ''' <summary>
    ''' Translates the folder owner's SID into strAccountName and uses UNKNOWN_ACCOUNT when
    ''' translation yields nothing. On an exception the ByRef argument keeps whatever value it held
    ''' before.
    ''' </summary>
    Private Sub GetOwnerName(ByVal mfDirectorySecurity As DirectorySecurity, ByVal strPath As String, ByRef strAccountName As String)
        Dim ownerSid As SecurityIdentifier
        Dim strpropertyName As String = String.Empty
        Try

            ownerSid = mfDirectorySecurity.GetOwner(GetType(SecurityIdentifier))
            TranslateAccountSid(ownerSid, strPath, strAccountName, strpropertyName, "")

            If String.IsNullOrEmpty(strAccountName) Then
                strAccountName = UNKNOWN_ACCOUNT
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetOwnerName")
        Finally
            strpropertyName = Nothing
            ownerSid = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' File counterpart of GetOwnerName with the same fallback and error handling.
    ''' </summary>
    Private Sub GetFileOwnerName(ByVal mfDirectorySecurity As FileSecurity, ByVal strPath As String, ByRef strAccountName As String)
        Dim ownerSid As SecurityIdentifier
        Dim strpropertyName As String = String.Empty

        Try
            ownerSid = mfDirectorySecurity.GetOwner(GetType(SecurityIdentifier))
            TranslateAccountSid(ownerSid, strPath, strAccountName, strpropertyName, "")
            If String.IsNullOrEmpty(strAccountName) Then
                strAccountName = UNKNOWN_ACCOUNT
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFileOwnerName")
        Finally
            strpropertyName = Nothing
            ownerSid = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Looks up a domain controller's host name in the local NTFSSABR.ark database. Returns "" when
    ''' the connection fails or no DC row exists; the missing-DC case is logged with code 995.
    ''' </summary>
    Private Function GetDomainController(ByRef strDomainName As String) As String
        Dim strConstr As String
        Dim strDomainController As String
        Dim strSQL As String

        strDomainController = ""
        ' Single quotes are doubled for the SQL literal, e.g. "O'Net" becomes "O''Net".
        strSQL = "Select * from tblServers1 where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"

        strConstr = CurrentPath("NTFSSABR.ark")
        ' When the table has no rows for the domain, a COM helper first fills it by enumerating
        ' the domain's computers, so the query below can find a DC.
        If Not mFunctions.HasData(strSQL, strConstr) Then
            Dim loADInfo As Object
            loADInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            loADInfo.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
            loADInfo.GetComputersInDomainx(strDomainName, CurrentPath("NTFSSABR.ark"))
            loADInfo = Nothing
        End If
        Dim gcn As Object
        Dim rs As Object

        gcn = CreateObject("ADODB.Connection")
        rs = CreateObject("ADODB.Recordset")

        If mGlob.OpenConnection(gcn, CurrentPath("NTFSSABR.ark")) = True Then

            ' 3 is ADO's adUseClient, matching the cursor location passed to OpenRecordSet.
            rs.CursorLocation = 3

            If mGlob.OpenRecordSet(rs, "Select * from tblServers1 where [Domain Name]='" & Replace(strDomainName, "'", "''") & "' and [Server Type] = 'DC'", gcn, mGlob.CursorTypeEnum.adOpenDynamic, mGlob.LockTypeEnum.adLockPessimistic, mGlob.CursorLocationEnum.adUseClient) Then

                ' Only the first matching DC row is used.
                If Not rs.EOF Then
                    strDomainController = rs("Host Name").Value
                Else
                    WriteToLog(995, strDomainName & " : Could not find domain controller for this domain.", "frmARKBuiltinReport", "GetDCName")
                End If
                Call mGlob.CloseRecordset(rs)
            End If

            Call mGlob.CloseConnection(gcn)
        End If
        rs = Nothing
        gcn = Nothing

        Return strDomainController
    End Function
End Class
