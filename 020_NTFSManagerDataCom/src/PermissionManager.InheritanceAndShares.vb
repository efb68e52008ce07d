Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.CollectorInterOpService


Partial Public Class PermissionManager

    Private storedFolderAcl As DirectorySecurity
    Private targetFolderInfo As DirectoryInfo
    Private targetFileInfo As FileInfo
    Private modifierAccountName As String                          'to store the modifier name value
    ''' <summary>
    ''' The collection is rebuilt on every GetSharesFromHost call.
    ''' </summary>
    Private hostShares As ShareCollection                 'contains the value for shares from that host

    'Private sub to delete the report data in the database
    Private Sub ZapDataTable()
        Dim lBlnRetVal As Boolean
        Dim GobjConn As Object = Nothing
        Dim lStrSQL As String = String.Empty
        Try
            ' There is no condition, so every stored report row is deleted.
            lStrSQL = "Delete from [tblManagerReports]"
            ' The Access backend uses a local data file. The other backend opens a connection
            ' keyed to this computer's name.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Dim strPath = "PermissionManager.dat"
                lBlnRetVal = mGlob.OpenConnection(GobjConn, mGlob.CurrentPath(strPath, True))
                GobjConn.Execute(lStrSQL)
                mGlob.CloseConnection(GobjConn)
            Else
                lBlnRetVal = mGlob.OpenDBConnectionEx(GobjConn, "NTFSSecurityManager-" & My.Computer.Name)
                GobjConn.Execute(lStrSQL)
                mGlob.CloseDBConnectionEx(GobjConn)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            ' ErrorDescription keeps each distinct message once for the user, while the log
            ' gets every occurrence.
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ZapDataTable")
            If GobjConn IsNot Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mGlob.CloseConnection(GobjConn)
                Else
                    mGlob.CloseDBConnectionEx(GobjConn)
                End If
            End If
        End Try
    End Sub

    'public sub used to put the access rules of the given security object in canonical order
    Public Sub CanonicalizeDacl(objectSecurity As NativeObjectSecurity)
        'Throw error  objectSecurity is null
        If (objectSecurity Is Nothing) Then
            Throw New ArgumentNullException("objectSecurity")
        End If
        If (objectSecurity.AreAccessRulesCanonical = True) Then
        Else
            ' Create a new Dacl ordered as explained in "Remarks" section of the article "AccessControlList Class" in MSDN.
            ' The new Dacl will contain the same ACEs as the old one, just in a specific order.
            Dim rawSd As New RawSecurityDescriptor(objectSecurity.GetSecurityDescriptorSddlForm(AccessControlSections.Access))
            ' Explicit deny ACEs go first, then explicit allow, then all inherited ACEs.
            ' Inherited ACEs keep their original relative order, so the nearer parent's
            ' entries still come before those of ancestors further up.
            Dim explicitDeniedList As New List(Of CommonAce)
            Dim explicitDeniedObjectList As New List(Of CommonAce)
            Dim inheritedList As New List(Of CommonAce)
            Dim explicitAllowedList As New List(Of CommonAce)
            Dim explicitAllowedObjectList As New List(Of CommonAce)
            For Each Ace As CommonAce In rawSd.DiscretionaryAcl
                If (Ace.AceFlags And AceFlags.Inherited) = AceFlags.Inherited Then
                    inheritedList.Add(Ace)
                Else
                    Select Case Ace.AceType
                        Case AceType.AccessAllowed
                            explicitAllowedList.Add(Ace)
                        Case AceType.AccessDenied
                            explicitDeniedList.Add(Ace)
                        Case AceType.AccessAllowedObject
                            explicitAllowedObjectList.Add(Ace)
                        Case AceType.AccessDeniedObject
                            explicitDeniedObjectList.Add(Ace)
                    End Select
                End If
            Next Ace
            Dim aceIndex As Integer = 0
            ' Capacity is the original ACE count. Each InsertAce appends at aceIndex, so the
            ' lists are written in the order of the loops below.
            Dim newDacl As New RawAcl(rawSd.DiscretionaryAcl.Revision, rawSd.DiscretionaryAcl.Count)
            Dim i As Integer = 0
            For i = 0 To explicitDeniedList.Count - 1 Step 1
                newDacl.InsertAce(aceIndex, explicitDeniedList(i))
                aceIndex += 1
            Next i
            For i = 0 To explicitDeniedObjectList.Count - 1 Step 1
                newDacl.InsertAce(aceIndex, explicitDeniedObjectList(i))
                aceIndex += 1
            Next i
            For i = 0 To explicitAllowedList.Count - 1 Step 1
                newDacl.InsertAce(aceIndex, explicitAllowedList(i))
                aceIndex += 1
            Next i
            For i = 0 To explicitAllowedObjectList.Count - 1 Step 1
                newDacl.InsertAce(aceIndex, explicitAllowedObjectList(i))
                aceIndex += 1
            Next i
            For i = 0 To inheritedList.Count - 1 Step 1
                newDacl.InsertAce(aceIndex, inheritedList(i))
                aceIndex += 1
            Next i

            ' If any ACE did not land in one of the five lists, the rebuilt list is shorter
            ' than the original, so the object is left unchanged rather than written back with
            ' ACEs missing.
            If (aceIndex <> rawSd.DiscretionaryAcl.Count) Then
                Return
            End If
            rawSd.DiscretionaryAcl = newDacl
            objectSecurity.SetSecurityDescriptorSddlForm(rawSd.GetSddlForm(AccessControlSections.Access), AccessControlSections.Access)
        End If
    End Sub


    'public sub used to copy the inheritance
    Public Sub CopyInheritance()
        Try
            For Each lstr_keys As String In SharedFolderList
                SetStausTextnew(lstr_keys, String.Empty, "Copying inheritance from this object's parent...", String.Empty)
                If Directory.Exists(lstr_keys) Then 'checks to find whether the selected path is folder
                    currentFolderAcl = Directory.GetAccessControl(lstr_keys, AccessControlSections.Access) 'reads the current permission of the selected folder
                    If currentFolderAcl.AreAccessRulesProtected = False Then  ' checks whether the Inheritance is enabled
                        ' With True, True the object stops inheriting, and the rules it
                        ' inherited are kept as explicit copies. Removing them would need
                        ' False as the second argument.
                        currentFolderAcl.SetAccessRuleProtection(True, True)  'Protect the rules and keep a copy of the inherited ones
                        Directory.SetAccessControl(lstr_keys, currentFolderAcl) 'Set the permission with the modified inheritance flag 
                        ' The descriptor is read again after the write so that ordering is
                        ' checked on what was actually stored, not on the in-memory copy.
                        storedFolderAcl = Directory.GetAccessControl(lstr_keys, AccessControlSections.Access)
                        If Not storedFolderAcl.AreAccessRulesCanonical = True Then
                            CanonicalizeDacl(storedFolderAcl)
                            Directory.SetAccessControl(lstr_keys, storedFolderAcl)
                        End If
                    Else
                        IsErrorFreeStatus = False
                        If Not ErrorDescription.Contains("Unable to Copy the Inherited permission for the folder " & lstr_keys) Then
                            ErrorDescription.Add("Unable to Copy the Inherited permission for the folder " & lstr_keys)
                        End If
                        WriteToLog(0, "Unable to Copy the Inherited permission for the folder " & lstr_keys, "DataCom-Permission Manager", "CopyInheritance")
                        Continue For
                    End If
                Else
                    currentFileAcl = File.GetAccessControl(lstr_keys, AccessControlSections.Access) 'Reads the current permission
                    If currentFileAcl.AreAccessRulesProtected = False Then 'checks whether the Inheritance is enabled
                        currentFileAcl.SetAccessRuleProtection(True, True) 'Protect the rules and keep a copy of the inherited ones
                        File.SetAccessControl(lstr_keys, currentFileAcl) 'Set the permission with the modified inheritance flag
                        currentFileAcl = File.GetAccessControl(lstr_keys, AccessControlSections.Access)
                        If Not currentFileAcl.AreAccessRulesCanonical = True Then
                            CanonicalizeDacl(currentFileAcl)
                            File.SetAccessControl(lstr_keys, currentFileAcl)
                        End If
                    Else
                        IsErrorFreeStatus = False
                        If Not ErrorDescription.Contains("Unable to Copy the Inherited permission for the folder " & lstr_keys) Then
                            ErrorDescription.Add("Unable to Copy the Inherited permission for the folder " & lstr_keys)
                        End If
                        WriteToLog(0, "Unable to Copy the Inherited permission for the folder " & lstr_keys, "DataCom-Permission Manager", "CopyInheritance")
                        Continue For
                    End If
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CopyInheritance")
        End Try
    End Sub


    'Public Sub used to remove the copy of the inheritance
    Public Sub RemoveInheritance()
        Try
            For Each lstr_keys As String In SharedFolderList
                SetStausTextnew(currentSharedPath, String.Empty, "Removing inheritance from this object's parent...", String.Empty)
                RemoveSelectedShareInheritance(lstr_keys) 'This will remove the copy of the inheritance
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveInheritance")
        End Try
    End Sub
    'Public sub used to allow inheritance from parent
    Public Sub AllowInheritance()
        Try
            For Each lstr_keys As String In SharedFolderList
                SetStausTextnew(lstr_keys, String.Empty, "Allowing inheritance from this object's parent...", String.Empty)
                CheckandAllowInheritance(lstr_keys, True) 'This will apply the inheritance from the parent
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AllowInheritance")
        End Try
    End Sub

    'This function is used to find the list of shares present in the host found from the path
    Public Sub GetSharesFromHost(ByVal strpath As String)
        ' The collection is shared state. It is emptied first so shares from a previously
        ' queried host are never matched against this path.
        hostShares.Clear()
        hostShares.ShareCount = 0
        Dim totalAvailable As Integer
        Dim resumeHandle As Integer
        Dim shareInfoType As Integer
        Dim resultCode As Integer
        Dim bufPtr As IntPtr
        Dim hostname As String = String.Empty
        ' Level 2 returns each share's local path, which CheckandapplyShareinheritance needs.
        ' At level 1 there is no path, so a placeholder text is stored instead.
        shareInfoType = 2
        resumeHandle = 0
        bufPtr = IntPtr.Zero
        Dim readCount As Integer
        Try
            hostname = GetServerNameFromUNCPath(strpath)
            ' A preferred length of -1 asks for all entries in one buffer. A nonzero result or
            ' zero shares leaves hostShares empty, which the caller later reports as not found.
            resultCode = NetShareEnum(hostname, shareInfoType, bufPtr, -1, totalAvailable, readCount, resumeHandle)
            If ((0 = resultCode) AndAlso (totalAvailable > 0)) Then
                Dim shareInfoDataType As Type = CType(IIf(2 = shareInfoType, GetType(SHARE_INFO_2), GetType(SHARE_INFO_1)), Type)
                Dim shareInfoSize = Marshal.SizeOf(shareInfoDataType)
                Dim current = 0
                ' Entries sit back to back, so entry n is at bufPtr + n * shareInfoSize. The
                ' address is kept as Int64 so the sum does not overflow with 64-bit pointers.
                Dim id As Long = bufPtr.ToInt64()

                While (current < totalAvailable)
                    Dim shiPtr = New IntPtr(id)
                    If (1 = shareInfoType) Then
                        Dim shi1 = CType(Marshal.PtrToStructure(shiPtr, shareInfoDataType), SHARE_INFO_1)
                        hostShares.Add(shi1.netname, "Access Denied", shi1.ShareType, shi1.Remark)
                    Else
                        Dim shi2 = CType(Marshal.PtrToStructure(shiPtr, shareInfoDataType), SHARE_INFO_2)
                        hostShares.Add(shi2.shi2_netname, shi2.shi2_path, shi2.shi2_type, shi2.shi2_remark)
                    End If

                    current = (current + 1)
                    id = (id + shareInfoSize)
                End While
            End If
        Finally
            If (IntPtr.Zero <> bufPtr) Then
                NetApiBufferFree(bufPtr)
            End If

        End Try
        ' This runs whether or not enumeration succeeded. An empty collection ends in the
        ' not-found report there.
        CheckandapplyShareinheritance(strpath, hostShares)
    End Sub

    'This function is used to check the current directory inheritance and apply it
    Private Sub CheckandAllowInheritance(ByVal CurrentPathDir As String, ByVal blnAllowInheritance As Boolean)
        Dim lstrCount As Integer
        Dim str As String
        Try
            ' Callers pass False when the path's rules were already protected. In that case
            ' nothing is done, so a protected path never gets share inheritance reapplied.
            If blnAllowInheritance Then
                lstrCount = 0
                ' The backslash count decides the route. "\\srv\Data" has 3 and is handled as
                ' a share root through the host's share list. "\\srv\Data\Sub" has 4 and gets
                ' inheritance applied directly.
                If CurrentPathDir.Contains("\") Then
                    For Each str In CurrentPathDir
                        If String.Equals(str, "\") Then
                            lstrCount = lstrCount + 1
                        End If
                    Next
                End If
                If lstrCount <= 3 Then
                    GetSharesFromHost(CurrentPathDir)
                Else
                    Allowrootfolderpermission(CurrentPathDir)
                End If
            Else
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "checkInheritanceandApply")
        End Try
    End Sub
    'Private Sub used to check for the inheritance availability and apply if available in the main path
    Private Sub CheckandapplyShareinheritance(CurrentPathDir As String, value As ShareCollection)
        Dim lstrFile As String = String.Empty
        Dim lstrCount As Integer = 0
        Dim lstrLocalPath As String = String.Empty
        Dim lstrhost As String = String.Empty
        Dim lstrNewPath As String
        Try
            If Directory.Exists(CurrentPathDir) Or File.Exists(CurrentPathDir) Then
                lstrFile = Path.GetFileName(CurrentPathDir)
                'Finding the host name from the URL
                lstrhost = "\\" & GetServerNameFromUNCPath(CurrentPathDir)
                If value.ShareCount > 0 Then
                    'parsing the local path from the share to apply the permissions
                    For lstrCount = 0 To value.Shares.Length - 1
                        ' Only a disk share (type 0) whose name equals the last path segment,
                        ' ignoring case, is accepted. For "\\srv\Data" the share must be named
                        ' "Data". The first match wins.
                        If String.Equals(lstrFile, value.Shares(lstrCount).Name, StringComparison.InvariantCultureIgnoreCase) And value.Shares(lstrCount).Type = 0 Then
                            lstrFile = value.Shares(lstrCount).Name
                            lstrLocalPath = value.Shares(lstrCount).Path
                            Exit For
                        End If
                    Next
                End If
                ' A share's local path such as "D:\Data" becomes "D$\Data". Combined with
                ' "\\srv" below, this gives "\\srv\D$\Data", the same folder reached through
                ' the drive's administrative share.
                lstrLocalPath = lstrLocalPath.Replace(":", "$")
                If Not String.IsNullOrWhiteSpace(lstrLocalPath) Then
                    'Preparing the UNC path with the parsed local path
                    lstrNewPath = Path.Combine(lstrhost, lstrLocalPath)
                    'Apply the available share inheritance
                    Allowrootfolderpermission(lstrNewPath)
                Else
                    ' The label is reached in two ways: when the path does not exist, or when
                    ' no disk share matched or the share list was empty. Both are reported as
                    ' "not found".
                    GoTo ErrorHandler
                End If
                ' Exit here keeps a successful run from falling through into the not-found
                ' handling below.
                Exit Sub
            End If
ErrorHandler:
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(CurrentPathDir & " not found") Then
                ErrorDescription.Add(CurrentPathDir & " not found")
            End If
            WriteToLog(Err.Number, CurrentPathDir & " not found", "DataCom-Permission Manager", "CheckandAllowInheritance")
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckandAllowInheritance")
        End Try
    End Sub


#Region "RemoveAdvancedEmptyRightsAccount"
    Public Sub RemoveAdvancedEmptyRightsAccount()
        Try
            SetStausTextnew(SharedFolder, String.Empty, "Updating the permissions...", String.Empty)
            ' A path that exists as a directory never takes the file branch.
            If Directory.Exists(SharedFolder) Then
                RemoveAdvancedEmptyRightsAccountfromDir(SharedFolder)
            ElseIf File.Exists(SharedFolder) Then
                RemoveAdvancedEmptyRightsAccountfromFile(SharedFolder)
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(SharedFolder & " not found") Then
                    ErrorDescription.Add(SharedFolder & " not found")
                End If
                WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "RemoveAdvancedEmptyRightsAccount")
                Exit Sub
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAdvancedEmptyRightsAccount")
        End Try
    End Sub


    'This subroutine remove the access rule for the selected directory which has empty rights in the advanced permission
    Private Sub RemoveAdvancedEmptyRightsAccountfromDir(ByVal strPath As String)
        Try
            'Collecting the Directory path to modify the properties
            targetFolderInfo = New DirectoryInfo(strPath)
            'Reading the current permission level
            currentFolderAcl = Directory.GetAccessControl(strPath, AccessControlSections.Access)

            'Check whether this path already in the inheritance preseved to preserve the while setting permission
            If currentFolderAcl.AreAccessRulesProtected = True Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If

            'Setting the status while changing the permission of the directory path
            SetStausTextnew(strPath, SelectedAccountname, "Updating the permissions...", String.Empty)
            'Getting the SID value for the current account 
            currentAccountSid = SelectedAccountSid.ToString
            'In Multi-user
            For Each MultiIndex As Integer In lstSelectedIndex
                Dim newAccessRule As FileSystemAccessRule = New FileSystemAccessRule(New SecurityIdentifier(currentAccountSid), FileSystemRights.FullControl, CType(Inheritenceflag, InheritanceFlags), CType(Propagationflag, PropagationFlags), CType(NTFSSecurityManagementSuiteCommon.mGlob.shareEnum.Shares(MultiIndex).AccessType, AccessControlType))
                ' The same SID is removed once for each selected index, each time with that
                ' index's access type.
                currentFolderAcl.RemoveAccessRule(newAccessRule)
                ' The descriptor is written after every removal. If a later removal fails, the
                ' earlier ones stay applied.
                targetFolderInfo.SetAccessControl(currentFolderAcl)
            Next MultiIndex
            ' Local paths have no host share to consult, so only network paths reach the share
            ' inheritance step.
            If IslocalDrive Then 'Checking the selected path is LOCAL or NETWORK, if it is a local then skip the share based security settings
            Else
                'Checking whether their is any permission change for the share permission while modifying the permission of the folder
                CheckandAllowInheritance(strPath, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAdvancedEmptyRightsAccountfromDir")
        End Try
    End Sub

    'This subroutine remove the access rule for the selected file which has empty rights in the advanced permission
    Private Sub RemoveAdvancedEmptyRightsAccountfromFile(ByVal strPath As String)
        Try
            'Collecting the file path to modify the properties
            targetFileInfo = New FileInfo(strPath)
            'Reading the current permission level
            currentFileAcl = File.GetAccessControl(strPath, AccessControlSections.Access)
            'Check whether this path already in the inheritance preseved to preserve the while setting permission
            If currentFileAcl.AreAccessRulesProtected = True Then
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            'Setting the status while changing the permission of the file path
            SetStausTextnew(strPath, SelectedAccountname, "Updating the permissions...", String.Empty)
            'Getting the SID value for the current account 
            currentAccountSid = SelectedAccountSid.ToString
            'In Multi-user
            For Each MultiIndex As Integer In lstSelectedIndex
                Dim newAccessRule As FileSystemAccessRule = New FileSystemAccessRule(New SecurityIdentifier(currentAccountSid), FileSystemRights.FullControl, CType(Inheritenceflag, InheritanceFlags), CType(Propagationflag, PropagationFlags), CType(NTFSSecurityManagementSuiteCommon.mGlob.shareEnum.Shares(MultiIndex).AccessType, AccessControlType))
                ' The same SID is removed once for each selected index, each time with that
                ' index's access type.
                currentFileAcl.RemoveAccessRule(newAccessRule)
                ' The descriptor is written after every removal. If a later removal fails, the
                ' earlier ones stay applied.
                targetFileInfo.SetAccessControl(currentFileAcl)
            Next MultiIndex
            If IslocalDrive Then 'Checking the selected path is LOCAL or NETWORK, if it is a local then skip the share based security settings
            Else
                'Checking whether their is any permission change for the share permission while modifying the permission of the folder
                CheckandAllowInheritance(strPath, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAdvancedEmptyRightsAccountfromFile")
        End Try
    End Sub

#End Region


#Region "ModifierAccountstoRemove"
    Public Sub RemoveSelectedModifierAccountstoRemove()
        statusRootPath = SharedFolder
        SetStausTextnew(SharedFolder, String.Empty, "Removing the selected account...", String.Empty)
        ' A path that exists as a directory never takes the file branch. This sub has no Try,
        ' so any exception goes to the caller.
        If Directory.Exists(SharedFolder) Then
            RemoveSelectedModifierAccountstoRemoveforDir()
        ElseIf File.Exists(SharedFolder) Then
            RemoveSelectedModifierAccountstoRemoveforFile()
        Else
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(SharedFolder & " not found") Then
                ErrorDescription.Add(SharedFolder & " not found")
            End If
            WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "RemoveSelectedModifierAccountstoRemove")
        End If
    End Sub

#End Region

#Region "AddModifierAccounts"

    'This sub to add the selected modifier account
    Public Sub AddSelectedModifierAccounts()
        SetStausTextnew(SharedFolder, String.Empty, "Adding permissions for the selected accounts...", String.Empty)
        ' A path that exists as a directory never takes the file branch. This sub has no Try,
        ' so any exception goes to the caller.
        If Directory.Exists(SharedFolder) Then ' Checking whether the selected path is a directory
            AddSelectedModifierAccountsforDir()
        ElseIf File.Exists(SharedFolder) Then
            AddSelectedModifierAccountsforFile() ' checking whether the selected path is a file
        Else
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(SharedFolder & " not found") Then
                ErrorDescription.Add(SharedFolder & " not found")
            End If
            WriteToLog(Err.Number, SharedFolder & " not found", "DataCom-Permission Manager", "AddSelectedModifierAccounts")
            Exit Sub
        End If

    End Sub

    'Private function used to add the selected account to the permission list of the folder
    Private Sub AddSelectedModifierAccountsforDir()
        Dim Accessrule As FileSystemAccessRule
        Try
            targetFolderInfo = New DirectoryInfo(SharedFolder) ' Colleting the selected path to assign the permission
            currentFolderAcl = Directory.GetAccessControl(SharedFolder, AccessControlSections.Access) ' Reading the current permission level
            If currentFolderAcl.AreAccessRulesProtected = True Then 'Checking whether this path already in the inheritance preseved to preserve the while setting permission
                blnInheritanceEnabled = False
            Else
                blnInheritanceEnabled = True
            End If
            For Each store In SelectedAccounts
                modifierAccountName = store.Trim
                SetStausTextnew(SharedFolder, modifierAccountName, "Adding permissions for the selected accounts...", String.Empty)
                currentAccountSid = GetSidValue(modifierAccountName, SharedFolder)
                ' An account whose SID cannot be resolved is reported and skipped, while the
                ' remaining accounts are still added.
                If currentAccountSid <> String.Empty Then ' Checking whether the sid value is aquired for the account
                    If CheckUserandShareDomainName(SharedFolder, modifierAccountName) = False Then ' Checking whether the domains around the share path and the user account is equivalent
                        If CheckTrustedDomain(SharedFolder, modifierAccountName) = False Then 'Checking whether a trust relationship exists between the domains
                            ' A domain mismatch without trust is only a warning.
                            ' IsErrorFreeStatus is left unchanged and the rule is still added.
                            ErrorDescription.Add("The domains for the share path """ & SharedFolder & """ and the user name """ & modifierAccountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ") 'Consolidating the error massage
                            WriteToLog(Err.Number, "The domains for the share path """ & SharedFolder & """ and the user name """ & modifierAccountName & """ are different. The account will be displayed as SID only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddSelectedModifierAccountsforDir")
                        End If
                    End If
                    'Creating the access rule allowing the read and execute permission for the account
                    Accessrule = New FileSystemAccessRule(New SecurityIdentifier(currentAccountSid), FileSystemRights.ReadAndExecute, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
                    ' Rules collect in the in-memory descriptor. Nothing is written to disk
                    ' until the call after the loop.
                    currentFolderAcl.AddAccessRule(Accessrule)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to add the account " & """" & modifierAccountName & """" & " to the directory " & """" & SharedFolder & """" & " permission list.") Then
                        ErrorDescription.Add("Unable to add the account " & """" & modifierAccountName & """" & " to the directory " & """" & SharedFolder & """" & " permission list.")
                    End If
                    WriteToLog(Err.Number, "Unable to add the account " & """" & modifierAccountName & """" & " to the directory " & """" & SharedFolder & """" & " permission list.", "DataCom-Permission Manager", "AddSelectedModifierAccountsforDir")
                End If
            Next
            setDirectoryController(currentFolderAcl, targetFolderInfo) 'Calling setDirectoryController() to set the permission
            If IslocalDrive Then 'Checking the selected path is LOCAL or NETWORK, if it is a local then skip the share based security settings
            Else
                'Checking whether their is any permission change for the share permission while modifying the permission of the folder
                CheckandAllowInheritance(SharedFolder, blnInheritanceEnabled)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AddSelectedModifierAccountsforDir")
        End Try
    End Sub

#End Region


End Class
