' Supports a permissions-editing form: it turns share ACE data and allow/deny rights masks into
' display text, works out inheritance and propagation flags from the "apply onto" choice, resolves
' account names to string SIDs on remote or local machines, and fills the folder tree. The
' permission-text functions share the _shortKeyNames dictionary and pass it to BuildAllowDenyText,
' using key 0 for the allow text and key 1 for the deny text. SID lookup moves from GetSidValue to
' GetAccountSid and then to CheckSessionStatus, ShowWindowsConnectionDialog and
' IsRegistryAccessAllowed when a lookup returns nothing. Tree nodes get a "#FOLDER#" child so they
' show as expandable before their contents are listed.
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds allow/deny text for one account from mGlob.shareEnum.Shares. Only explicit entries
    ''' count: not inherited, inheritance flag 3 (ContainerInherit 1 + ObjectInherit 2), propagation
    ''' 0 and standard rights. The account name is matched without regard to case.
    ''' </summary>
    Private Function GetDirectPermissionsForAccount(sSearchusername As String) As String
        Try
            ' _shortKeyNames is shared with GetPermissionsFromShareIndexes, so it must be cleared
            ' before each build.
            _shortKeyNames.Clear()
            Dim nIndex As Integer
            For nIndex = 0 To mGlob.shareEnum.Shares.Length - 1
                If String.Equals(sSearchusername, mGlob.shareEnum.Shares(nIndex).AccountName, StringComparison.InvariantCultureIgnoreCase) = True Then
                    If mGlob.shareEnum.Shares(nIndex).Isinherited = False And mGlob.shareEnum.Shares(nIndex).inheritanceflag = 3 And mGlob.shareEnum.Shares(nIndex).Propagationflag = 0 And HasStandardRights(mGlob.shareEnum.Shares(nIndex).Permissions) = True Then
                        If mGlob.shareEnum.Shares(nIndex).AccessType = 0 Then
                            ' AccessType 0 goes under key 0, which BuildAllowDenyText prints as
                            ' allow. The first match wins and later duplicates are ignored.
                            If _shortKeyNames.ContainsKey(0) = False Then _shortKeyNames.Add(0, BuildRightsText(mGlob.shareEnum.Shares(nIndex).Permissions))
                        Else
                            ' Any other AccessType is filed under key 1 and printed as deny.
                            If _shortKeyNames.ContainsKey(1) = False Then _shortKeyNames.Add(1, BuildRightsText(mGlob.shareEnum.Shares(nIndex).Permissions))
                        End If
                    End If
                End If
            Next
            Return BuildAllowDenyText(_shortKeyNames)
        Catch ex As Exception
            ' After logging, the function returns Nothing, not an empty string.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "permissionsBeforeUpdate")
        End Try
    End Function

    ''' <summary>
    ''' Works like GetDirectPermissionsForAccount, but takes share indexes chosen by the caller and
    ''' skips only the account and flag filters. Every index must be within Shares, or the catch
    ''' logs the error and the result is Nothing.
    ''' </summary>
    Private Function GetPermissionsFromShareIndexes(lstpermissiontobeDisplayed As List(Of Integer)) As String
        Try
            _shortKeyNames.Clear()
            Dim nIndex As Integer
            For Each nIndex In lstpermissiontobeDisplayed
                If mGlob.shareEnum.Shares(nIndex).Isinherited = False Then
                    If mGlob.shareEnum.Shares(nIndex).AccessType = 0 Then
                        ' Only the first non-inherited entry of each kind is kept; later ones
                        ' are skipped.
                        If _shortKeyNames.ContainsKey(0) = False Then _shortKeyNames.Add(0, BuildRightsText(mGlob.shareEnum.Shares(nIndex).Permissions))
                    Else
                        ' Non-zero AccessType entries are deny text, kept once under key 1.
                        If _shortKeyNames.ContainsKey(1) = False Then _shortKeyNames.Add(1, BuildRightsText(mGlob.shareEnum.Shares(nIndex).Permissions))
                    End If
                End If
            Next
            Return BuildAllowDenyText(_shortKeyNames)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "permissionsBeforeUpdateforAdvance")
        End Try
    End Function

    ''' <summary>
    ''' Joins the texts under keys 0 and 1 into one line. For example, {0:"Read"} gives "Allow
    ''' Permissions:Read   ", and {0:"Read",1:"Write"} adds "Deny permissions:Write   ".
    ''' </summary>
    Private Function BuildAllowDenyText(ByVal lstpermissions As Dictionary(Of Short, String)) As String
        Dim sbPermissions As New System.Text.StringBuilder
        Dim sAllowPermission As String = String.Empty
        Dim sDenyPermission As String = String.Empty
        Try
            ' A missing key leaves the variable Nothing, and VB string comparison treats Nothing
            ' as equal to String.Empty, so the section is skipped.
            lstpermissions.TryGetValue(0, sAllowPermission)
            If sAllowPermission <> String.Empty Then
                sbPermissions.Append("Allow Permissions:").Append(sAllowPermission).Append("   ")
            End If

            lstpermissions.TryGetValue(1, sDenyPermission)
            If sDenyPermission <> String.Empty Then
                sbPermissions.Append("Deny permissions:").Append(sDenyPermission).Append("   ")
            End If

            Return sbPermissions.ToString
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeperateAllowandDenypermission")
        End Try
    End Function

    ''' <summary>
    ''' Function to describe the existing Allow and Deny permissions
    ''' </summary>
    ''' <returns>String </returns>
    Private Function DescribeAllowAndDenyMask() As String
        ' If both masks are zero, no branch runs: an empty string comes back and _oldPermissions
        ' and _newPermissions keep their earlier values.
        Dim ExistingPermission As String = String.Empty
        ' This branch runs when both the allow mask and the deny mask are non-zero.
        If GetBasicAllowRights() <> 0 And GetBasicDenyRights() <> 0 Then
            ' In the both case, _oldPermissions holds the full combined text and _newPermissions
            ' is left unchanged.
            ExistingPermission = "Allow permissions:" & GetBasicAllowRights().ToString & "   Deny permissions:" & GetBasicDenyRights().ToString
            _oldPermissions = ExistingPermission
        ElseIf (GetBasicAllowRights() Or GetBasicDenyRights()) <> 0 Then
            ' Nothing compared with a number means zero, so this tests whether the allow mask is
            ' non-zero. If it is zero, only the deny mask can be set here.
            If GetBasicAllowRights() <> Nothing Then
                ExistingPermission = "Allow permissions:" & GetBasicAllowRights().ToString
                _newPermissions = "Allow"
                ' In the single-mode case, _oldPermissions holds only the mask value without its
                ' label, and _newPermissions records which mode it was.
                _oldPermissions = GetBasicAllowRights().ToString
            Else
                ExistingPermission = "Deny permissions:" & GetBasicDenyRights().ToString
                _newPermissions = "Deny"
                _oldPermissions = GetBasicDenyRights().ToString
            End If
        End If
        Return ExistingPermission
    End Function

    ''' <summary>
    ''' Function to describe the existing advanced Allow and Deny permissions
    ''' </summary>
    Private Function CheckforExistingAllowandDenyfolderPermission() As String
        ' Advanced-rights counterpart of DescribeAllowAndDenyMask. It has the same three outcomes
        ' and the same side effects on _oldPermissions and _newPermissions.
        Dim ExistingPermission As String = String.Empty
        If GetAdvancedAllowRights() <> 0 And GetAdvancedDenyRights() <> 0 Then
            ExistingPermission = "Allow permissions:" & GetAdvancedAllowRights().ToString & "   Deny permissions:" & GetAdvancedDenyRights().ToString
            _oldPermissions = ExistingPermission
        ElseIf (GetAdvancedAllowRights() Or GetAdvancedDenyRights()) <> 0 Then
            ' Allow takes precedence: the deny branch is reached only when the advanced allow mask
            ' is zero.
            If (GetAdvancedAllowRights() <> Nothing) Then
                ExistingPermission = "Allow permissions:" & GetAdvancedAllowRights().ToString
                _newPermissions = "Allow"
                _oldPermissions = GetAdvancedAllowRights().ToString
            Else
                ExistingPermission = "Deny permissions:" & GetAdvancedDenyRights().ToString
                _newPermissions = "Deny"
                _oldPermissions = GetAdvancedDenyRights().ToString
            End If
        End If
        Return ExistingPermission
    End Function
    ''' <summary>
    ''' Function to determine whether Allow, Deny or both permissions exist
    ''' </summary>
    ''' <returns>String </returns>
    Private Function GetAccessModeLabel() As String
        ' Returns an empty string when both masks are zero.
        Dim ExistingPermission As String = String.Empty
        ' Same rule as DescribeAllowAndDenyMask: "Both" needs both masks to be non-zero.
        If GetBasicAllowRights() <> 0 And GetBasicDenyRights() <> 0 Then
            ExistingPermission = "Both"
        ElseIf (GetBasicAllowRights() Or GetBasicDenyRights()) <> 0 Then
            If GetBasicAllowRights() <> Nothing Then
                ExistingPermission = "Allow"
            Else
                ExistingPermission = "Deny"
            End If
        End If
        Return ExistingPermission
    End Function

    ''' <summary>
    ''' Unlike GetAccessModeLabel, this has no "Both" result. When both advanced masks are non-zero
    ''' it returns "Allow".
    ''' </summary>
    Private Function GetAccessModeLabelAlt() As String
        Dim ExistingPermission As String = String.Empty
        If (GetAdvancedAllowRights() Or GetAdvancedDenyRights()) <> 0 Then
            If GetAdvancedAllowRights() <> Nothing Then
                ExistingPermission = "Allow"
            Else
                ExistingPermission = "Deny"
            End If
        End If
        Return ExistingPermission
    End Function

    ''' <summary>
    ''' function to get sid value
    ''' </summary>
    ''' <param name="username">The username</param>
    ''' <param name="path">The path</param>
    ''' <returns>string</returns>
    Public Function GetSidValue(ByVal username As String, ByVal path As String) As String
        ' Tries three machines in turn and stops at the first that returns a SID. For example,
        ' with path "\\srv1\share" and account "CORP\jdoe", it tries srv1, then CORP, then the
        ' local computer name. If none succeeds, it returns an empty string.
        Dim sidval As String = String.Empty
        Dim sidString As String = String.Empty
        Try
            ' _searchText is form state. After the call it holds the last machine name tried.
            _searchText = GetServerNameFromUNCPath(path)
            sidString = GetAccountSid(username, _searchText)
            If sidString <> Nothing Then
                sidval = sidString
            Else
                _searchText = GetServerNameFromAccount(username)
                sidString = GetAccountSid(username, _searchText)
                If sidString <> Nothing Then
                    sidval = sidString
                Else
                    _searchText = System.Environment.MachineName
                    If _searchText <> Nothing Then
                        sidString = GetAccountSid(username, _searchText)
                        If sidString <> Nothing Then sidval = sidString
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failures mark the run as not error-free and add each distinct message once to
            ' ErrorDescription.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSidValue")
        End Try
        Return sidval
    End Function
    ''' <summary>
    ''' Function to get computer name/domain name from account
    ''' </summary>
    Private Function GetDomainNameFromAccount(ByVal user As String) As String
        ' Returns the part before the first backslash only when the backslash is not the first
        ' character. For example, "CORP\jdoe" gives "CORP", while "jdoe" and "\jdoe" give an empty
        ' string.
        Dim Domainname As String = String.Empty
        Try
            If user.IndexOf("\") > 0 Then
                Dim arrUser() As String
                arrUser = Split(user, "\")
                Domainname = arrUser(0)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDomainNameFromAccount")
        End Try
        Return Domainname
    End Function
    ''' <summary>
    ''' return server name from account
    ''' </summary>
    Public Function GetServerNameFromAccount(ByVal Accountname As String) As String
        ' Returns the text before the first backslash. An account with no backslash comes back
        ' whole: "jdoe" gives "jdoe", so GetSidValue then looks the name up on a machine with that
        ' name.
        Dim servername As String = String.Empty
        Try
            Dim lhsplit() As String
            lhsplit = Split(Accountname, "\")
            servername = lhsplit(0)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerNameFromAccount")
        End Try
        Return servername
    End Function

    ''' <summary>
    ''' Resolves an account on systemname to its string SID, or returns an empty string.
    ''' LookupAccountName is called twice: first with an empty SID buffer to learn the needed size
    ''' in Groulen, then with a buffer of that size.
    ''' </summary>
    Public Function GetAccountSid(ByVal username As String, ByVal systemname As String) As String
        Dim GrouSid As String = String.Empty
        Dim Groulen As Integer
        Dim emptySid As System.IntPtr
        Dim lpcbSid As System.IntPtr
        Dim reflen As Integer
        Dim peUsed As Integer
        Dim f As New Text.StringBuilder
        Dim res As Boolean
        Dim ConvertedString As String = String.Empty
        Try
            Dim domainName As String = Nothing
            res = LookupAccountName(systemname, username, emptySid, Groulen, domainName, reflen, peUsed)
            ' The buffer is sized from the first call's Groulen, so the first call must run even
            ' though its result is ignored.
            Dim lsid As IntPtr = Marshal.AllocHGlobal(Groulen)
            f.EnsureCapacity(reflen)
            domainName = CStr(reflen)
            res = LookupAccountName(systemname, username, lsid, Groulen, domainName, reflen, peUsed)
            Dim ssid As String
            If (res) Then
                ' ConvertSidToStringSid returns a pointer to the text form of the SID, which is
                ' copied into a managed string before the pointer is freed.
                If (ConvertSidToStringSid(lsid, lpcbSid)) Then
                    ssid = Marshal.PtrToStringAuto(lpcbSid)
                    ConvertedString = ssid
                    Marshal.FreeHGlobal(lpcbSid)
                End If
            End If
            Marshal.FreeHGlobal(lsid)
            ' An empty result triggers one retry. The retry runs only if a session to the machine
            ' can be set up or already works and its remote registry opens. It repeats the same
            ' two-call lookup.
            If (ConvertedString = "") Then
                If CheckSessionStatus(systemname, _isPowerExport) Then
                    If IsRegistryAccessAllowed(systemname, DEFAULT_REGISTRY_PATH) Then
                        domainName = Nothing
                        res = LookupAccountName(systemname, username, emptySid, Groulen, domainName, reflen, peUsed)
                        lsid = Marshal.AllocHGlobal(Groulen)
                        f.EnsureCapacity(reflen)
                        domainName = CStr(reflen)
                        res = LookupAccountName(systemname, username, lsid, Groulen, domainName, reflen, peUsed)
                        If (res) Then
                            If (ConvertSidToStringSid(lsid, lpcbSid)) Then
                                ssid = Marshal.PtrToStringAuto(lpcbSid)
                                ConvertedString = ssid
                                Marshal.FreeHGlobal(lpcbSid)
                            End If
                        End If
                        Marshal.FreeHGlobal(lsid)
                    End If
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetAccountSid")
        End Try
        Return ConvertedString
    End Function
    ''' <summary>
    ''' Function to check the Session status
    ''' </summary>
    Public Function CheckSessionStatus(ByVal servername As String, ByVal ispowerexport As String) As Boolean
        ' The function's own name is the return value, so an exception leaves it False.
        CheckSessionStatus = False
        Try
            ' With "Y", a failed registry check may show a connection prompt. Otherwise only the
            ' registry check decides and no prompt is shown.
            If ispowerexport = "Y" Then
                If IsRegistryAccessAllowed(servername, DEFAULT_REGISTRY_PATH) Then CheckSessionStatus = True : Exit Function
                If ShowWindowsConnectionDialog(0, servername) Then
                    CheckSessionStatus = True
                Else
                    CheckSessionStatus = False
                End If
                Exit Function
            Else
                If IsRegistryAccessAllowed(servername, DEFAULT_REGISTRY_PATH) Then CheckSessionStatus = True
            End If
        Catch ex As Exception
            ' Errors here are shown in a message box rather than written to the log.
            MessageBox.Show(ex.Message.ToString, "Checkconenctionstatus")
        End Try
    End Function
    ''' <summary>
    ''' This function is used for establishing session between the source and destination 
    ''' machine so that call to the destination machine registry methods are allowed
    ''' </summary>
    Public Function ShowWindowsConnectionDialog(ByVal handle As Integer, ByVal Servername As String) As Boolean
        ' Connects to \\Servername only when its remote registry cannot already be opened. It
        ' returns True if the registry was reachable or the connection succeeded.
        Dim result As Integer
        Dim netResource As NetResource = New NetResource
        Dim connected As Boolean = False
        Dim remoteName As String = String.Empty
        Try
            remoteName = "\\" & Servername
            netResource.dwType = 1
            netResource.lpRemoteName = remoteName
            Dim registryPath As String = DEFAULT_REGISTRY_PATH
            If (IsRegistryAccessAllowed(Servername, registryPath) = False) Then
                ' The flags are passed as given. A non-zero return code is turned into an
                ' exception by ThrowIfWin32Error.
                result = WNetAddConnection3(handle, netResource, Nothing, Nothing, 9)
                ThrowIfWin32Error(result)
                connected = True
            Else
                connected = True
            End If
        Catch ex As Exception
            ' On any failure, any connection to the name is cancelled and False is returned.
            result = WNetCancelConnection2(remoteName, 0, True)
            connected = False
        End Try
        Return connected
    End Function
    Private Sub ThrowIfWin32Error(ByVal result As Integer)
        ' Zero means success. Any other Win32 code is raised as a Win32Exception that carries that
        ' code.
        If result <> 0 Then Throw New ComponentModel.Win32Exception(result)
    End Sub
    ''' <summary>
    ''' Function is used to check  open remote Regkey Machine
    ''' </summary>
    ''' <returns>true or false</returns>
    Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean
        ' Returns True only if the remote LocalMachine hive opens. A missing subkey still counts
        ' as success, because OpenSubKey then returns Nothing instead of throwing.
        Dim accessAllowed As Boolean = False
        Dim result As Boolean
        Try
            Dim registryKey As Microsoft.Win32.RegistryKey
            Using baseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, strHostName)
                registryKey = baseKey.OpenSubKey(Registrypath, False)
                If Not registryKey Is Nothing Then registryKey.Close()
            End Using
            accessAllowed = True
            ' result stays False unless this line is reached, and that is what the function
            ' returns.
            result = accessAllowed
        Catch ex As Exception
            Dim errornumber As Long = Err.Number
            Dim errordescription As String = Err.Description
            If Err.Number() = 5 Then
                errordescription = "Access is Denied for" & Space(1) & strHostName
            Else
                errordescription = errordescription & strHostName
            End If
            accessAllowed = False
        End Try
        Return result
    End Function

    Private Sub AddPathItem(ByVal Foldername As String)
        ' A path that is neither an existing directory nor an existing file is ignored without any
        ' message.
        If IO.Directory.Exists(Foldername) Then
            LoadDirectoryAccounts(Foldername)
        ElseIf IO.File.Exists(Foldername) Then
            LoadFileAccounts(Foldername)
        End If
    End Sub

    Public Function GetSelectedApplyonto() As String
        ' Returns the combo box text. A case-insensitive match of the default option is replaced
        ' by its canonical spelling, so "this folder, subfolders and files" comes back as "This
        ' folder, subfolders and files".
        Dim SelectedApplyonto As String = String.Empty
        Try
            If String.Equals(cmboxRightsOption.Text.ToString, "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase) = False Then
                SelectedApplyonto = cmboxRightsOption.Text.ToString
            Else
                SelectedApplyonto = "This folder, subfolders and files"
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSelectedAceType")
        End Try
        Return SelectedApplyonto
    End Function
    ''' <summary>
    ''' Fills both flags through ByRef. "Files only" on a path that is not a directory gives 0 and
    ''' 0, because a single file has nothing to pass inheritance to. Every other choice, and "Files
    ''' only" on a directory, uses the two lookup functions.
    ''' </summary>
    Private Sub GetInheritanceAndPropagationFlags(ByVal SelectApplyonto As String, ByVal ResourcePath As String, ByVal ImmediateDir As Boolean, ByRef Inheritanceflag As Short, ByRef propagationflag As Short)
        If (String.Equals("Files only", SelectApplyonto, StringComparison.InvariantCultureIgnoreCase) = True) Then
            If (IO.Directory.Exists(ResourcePath) = True) Then
                Inheritanceflag = GetselectedInheritenceflag(SelectApplyonto)
                propagationflag = GetselectedPropagationflag(SelectApplyonto, ImmediateDir)
            Else
                Inheritanceflag = 0
                propagationflag = 0
            End If
        Else
            Inheritanceflag = GetselectedInheritenceflag(SelectApplyonto)
            propagationflag = GetselectedPropagationflag(SelectApplyonto, ImmediateDir)
        End If
    End Sub
    ''' <summary>
    ''' Function to get Inheritence flags
    ''' </summary>
    ''' <param name="SelectedApplyonto">The applyonto</param>
    ''' <returns>integer</returns>
    Public Function GetselectedInheritenceflag(ByVal SelectedApplyonto As String) As Integer
        ' Builds InheritanceFlags by adding members to a start value of 0. Each branch adds
        ' distinct bits, so adding acts like Or. For example, "Subfolders and files only" gives 1
        ' + 2 = 3, and "Files only" gives 2.
        Dim iflag As InheritanceFlags
        Dim blnValue As Boolean = True
        If blnValue = (String.Equals(SelectedApplyonto, "This folder only", StringComparison.InvariantCultureIgnoreCase) = True) Then
            iflag += InheritanceFlags.None
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase) = True) Then
            iflag += InheritanceFlags.ContainerInherit
            iflag += InheritanceFlags.ObjectInherit
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "This folder and subfolders", StringComparison.InvariantCultureIgnoreCase) = True) Then
            iflag += InheritanceFlags.ContainerInherit
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "This folder and files", StringComparison.InvariantCultureIgnoreCase) = True) Then
            iflag += InheritanceFlags.ObjectInherit
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "Subfolders and files only", StringComparison.InvariantCultureIgnoreCase) = True) Then
            iflag += InheritanceFlags.ContainerInherit
            iflag += InheritanceFlags.ObjectInherit
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "Subfolders only", StringComparison.InvariantCultureIgnoreCase) = True) Then
            iflag += InheritanceFlags.ContainerInherit
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "Files only", StringComparison.InvariantCultureIgnoreCase) = True) Then
            iflag += InheritanceFlags.ObjectInherit
        Else
            iflag += InheritanceFlags.ContainerInherit
            iflag += InheritanceFlags.ObjectInherit
        End If
        Return iflag
    End Function
    ''' <summary>
    ''' Function to get selected propagation flags
    ''' </summary>
    ''' <param name="applyonto">The applyonto</param>
    ''' <returns>integer</returns>
    Public Function GetselectedPropagationflag(ByVal applyonto As String, ByVal ImmediateDir As Boolean) As Integer
        ' ImmediateDir adds 1, NoPropagateInherit, to the base value. For example, "Subfolders
        ' only" gives InheritOnly 2 + 1 = 3, and "This folder only" gives 0 + 1 = 1.
        Dim pflag As System.Security.AccessControl.PropagationFlags
        If ImmediateDir = False Then
            pflag = CollectPropagationflag(applyonto)
        Else
            pflag = CollectPropagationflag(applyonto) + 1
        End If
        Return pflag
    End Function
    ''' <summary>
    ''' The three "only" choices that leave out the folder itself return InheritOnly (2). Every
    ''' other choice, including unknown text, returns None (0).
    ''' </summary>
    Public Function CollectPropagationflag(ByVal SelectedApplyonto As String) As Integer
        Dim pflag As System.Security.AccessControl.PropagationFlags
        Dim blnValue As Boolean = True
        If blnValue = (String.Equals(SelectedApplyonto, "This folder only", StringComparison.InvariantCultureIgnoreCase) = True) Then
            pflag += PropagationFlags.None
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase) = True) Then
            pflag += PropagationFlags.None
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "This folder and subfolders", StringComparison.InvariantCultureIgnoreCase) = True) Then
            pflag += PropagationFlags.None
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "This folder and files", StringComparison.InvariantCultureIgnoreCase) = True) Then
            pflag += PropagationFlags.None
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "Subfolders and files only", StringComparison.InvariantCultureIgnoreCase) = True) Then
            pflag += PropagationFlags.InheritOnly
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "Subfolders only", StringComparison.InvariantCultureIgnoreCase) = True) Then
            pflag += PropagationFlags.InheritOnly
        ElseIf blnValue = (String.Equals(SelectedApplyonto, "Files only", StringComparison.InvariantCultureIgnoreCase) = True) Then
            pflag += PropagationFlags.InheritOnly
        Else
            pflag += PropagationFlags.None
        End If
        Return pflag
    End Function

    ''' <summary>
    ''' Errors anywhere jump to L0 and are logged. The trailing backslash is removed first, so
    ''' "\\srv\share\" is added as "\\srv\share".
    ''' </summary>
    Private Sub OnAddFolderClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo L0
        Dim FilePath As String = ""
        Dim RetComputer As String = ""
        Dim ComputerName As String = ""
        Dim pstrDCName As String = "", pstrDomain As String = ""
        Dim bytToken As Object = Nothing
        'Folder Path
        FilePath = Me.ServerNameTextBox.Text
        If Strings.Right(FilePath, 1) = "\" Then
            FilePath = Mid(FilePath, 1, Len(FilePath) - 1)
        End If
        If String.Equals(FilePath.IndexOf(1), "/", StringComparison.InvariantCultureIgnoreCase) Then
            If Not ReportHelpers.IsValidUNCPath(FilePath) = True Then
                MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Exit Sub
            End If
        Else
            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(FilePath, RetComputer)
            ' The path is added only when both a domain controller name and a domain name come
            ' back. If either is empty, nothing is added and no message is shown.
            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(RetComputer, Nothing, Nothing, True, Me.Handle.ToInt32, pstrDCName, pstrDomain, bytToken)
            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pstrDCName) = False And NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pstrDomain) = False Then
                ' Files and folders are both added under the Custom node. A path that exists as
                ' neither gets a message and is not added.
                If IO.Directory.Exists(FilePath) Then
                    AddCustomFolderNode(FolderTree, FilePath)
                ElseIf IO.File.Exists(FilePath) Then
                    AddCustomFolderNode(FolderTree, FilePath)
                Else
                    MsgBox("The folder UNC path is incorrect.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            End If
        End If

        If IsNothing(bytToken) <> True Then
            bytToken = Nothing
        End If
        Exit Sub
L0:
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddFolder_Click")
    End Sub


    ''' <summary>
    ''' Adds one share node per profile entry. colSharedFoldersInfo is created the first time it is
    ''' needed.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByVal dctUserAccounts As List(Of ShareDomainWrapper))
        Try
            If dctUserAccounts.Count > 0 Then
                For Each userAccounts As ShareDomainWrapper In dctUserAccounts
                    If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection
                    AddShareNodeToTree(userAccounts.SharePath)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharesFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' The node is tagged "ScanShares" and given a "#FOLDER#" child, so the tree shows it as
    ''' expandable before its folders are listed.
    ''' </summary>
    Private Sub AddShareNodeToTree(ByRef UncPath As String)
        Try
            Dim ShareNode As TreeNode
            ShareNode = ParentNode.Nodes.Add(UncPath, UncPath, "shares", "shares")
            ShareNode.Tag = "ScanShares"
            If ShareNode.Nodes.ContainsKey("#FOLDER#") = False Then
                With ShareNode.Nodes.Add("#FOLDER#", "Searching for Folder")
                    .Tag = "#FOLDER#"
                    ShareNode.Nodes("#FOLDER#").ImageKey = "#FOLDER#"
                End With
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharesfromprofilesintoTreeview")
        End Try
    End Sub

    ''' <summary>
    ''' Creates the bold "Custom" root once, then adds nodepath under it. A path already present
    ''' gets a message and is not added again.
    ''' </summary>
    Private Sub AddCustomFolderNode(ByVal rootnode As TreeView, ByVal nodepath As String)
        Dim SHARENODE As TreeNode
        If rootnode.Nodes.ContainsKey("Custom") = False Then
            SHARENODE = rootnode.Nodes.Add("Custom", "Custom")
            SHARENODE.NodeFont = New Font(DefaultFont, FontStyle.Bold)
        End If
        If rootnode.Nodes.ContainsKey("Custom") = True Then
            If rootnode.Nodes("Custom").Nodes.ContainsKey(nodepath) = False Then
                SHARENODE = rootnode.Nodes("Custom").Nodes.Add(nodepath, nodepath, "Folder", "Folder")
            Else
                MsgBox("The share/folder UNC path is already Exist in the list.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Exit Sub
            End If
        End If
        ' SHARENODE is the node just added for nodepath. Its "#FOLDER#" child makes it expandable.
        If SHARENODE.Nodes.ContainsKey("#FOLDER#") = False Then
            SHARENODE.Nodes.Add("#FOLDER#", "Folder")
        End If
    End Sub
    ''' <summary>
    ''' sender is the tree node to fill and e is its folder path, both late-bound. Subfolders with
    ''' the System attribute are skipped.
    ''' </summary>
    Private Sub GetFolders(ByVal sender As Object, ByVal e As Object)
        Try
            Dim SubFolders() As String
            Dim SubFolder As String
            Dim tmpdir As IO.DirectoryInfo
            Dim FolderNode As TreeNode, ChildNode As TreeNode
            SubFolders = IO.Directory.GetDirectories(e & "\")
            If SubFolders.Length > 0 Then
                For Each SubFolder In SubFolders
                    tmpdir = New IO.DirectoryInfo(SubFolder)
                    If (tmpdir.Attributes And IO.FileAttributes.System) = IO.FileAttributes.System Then
                    Else
                        ChildNode = sender.Nodes.Add(SubFolder, tmpdir.Name, "Folder", "Folder")
                        FolderNode = ChildNode
                        If FolderNode.Nodes.ContainsKey("#FOLDER#") = False Then
                            With FolderNode.Nodes.Add("#FOLDER#", "Searching for Folder")
                                .Tag = "#FOLDER#"
                                FolderNode.Nodes("#FOLDER#").ImageKey = "#FOLDER#"
                            End With
                        End If
                        ' IsDirectoryEnumerated becomes True when at least one subfolder node is
                        ' added and False when there are no subfolders. If every subfolder is a
                        ' system folder, it keeps its earlier value.
                        IsDirectoryEnumerated = True
                    End If
                Next
            Else
                IsDirectoryEnumerated = False
            End If
            ' Files are listed under the same node after the subfolders, even when there are no
            ' subfolders.
            EnumerateFiles(e, sender)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetFolders")
        End Try
    End Sub


    Private Sub ShowProcessingDialog()
        ' The controller calls "EnumerateFolders" on this form by name, so that method must exist
        ' with that exact name. The dialog is modal.
        mobjProcessingDialog = New ProgressDialogController
        mobjProcessingDialog.DialogCaption = "Enumerating..."
        mobjProcessingDialog.DataCollectorObject = Me
        mobjProcessingDialog.CALLBACK_PROCEDURE_NAME = "EnumerateFolders"
        mobjProcessingDialog.ProgressDialog = Global.My.Forms.ProgressDialog
        mobjProcessingDialog.ShowDialog()
    End Sub


End Class
End Namespace
