' Resolves account SIDs to names, finds groups and users in Active Directory through the assigned
' domain controller, opens or authenticates connections to remote servers, and records one file's
' or folder's permissions in the report tables. ShowConnectAsDialog stores the verified user name
' and password in mstrDomainUserName and mstrDomainPassword. The two directory lookups use those
' values only when mblnHasRights is False; otherwise they bind as the running process.
' ConnectDialog relies on GetErrorInfo's exact message text to tell success, cancellation and
' failure apart. GetFileObjectEffectivePermission calls GetInitialPath first and then derives
' every name it stores from strShareUNCPath and the returned type.
#Region "Imports"

Imports System.DirectoryServices
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.SqlClient.SqlConnection
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal

Imports NTFSSecurityManagementSuiteCommon.CustomEventlog

Imports NTFSAuditorDataCom.Connectivity
Imports NTFSAuditorDataCom.CredentialManager

Imports System.ComponentModel
Imports DocumentFormat.OpenXml
Imports Pelvera.NTFSAuditor.DynamicAccessControl
#End Region

Partial Public Class BuiltinReports
#Region "Variables"
    ''' <summary>
    ''' Passed as the report database name to SetErrorInfo when the user cancels the connection
    ''' prompt in ConnectDialog.
    ''' </summary>
    Private mstrReportDBName As String

    'A boolean value to represent the status of 'Use windows user credentials'.

    'To indicate the status of 'Multi domain support'
#End Region

#Region "Functions"
    ''' <summary>
    ''' Uses the usual two-call LookupAccountSid pattern. The first call, with empty buffers and
    ''' zero counts, only reports the needed name and domain lengths. The second call fills buffers
    ''' of that size. Account receives "domain\name", the bare name when the domain is empty, or
    ''' UNKNOWN_ACCOUNT when both are empty.
    ''' </summary>
    Private Function TranslateAccountSidwithouttype(ByVal i_strAccountSID As String, ByVal i_strServerName As String, ByRef Account As String) As Boolean
        ' A 101-byte buffer is larger than the largest possible SID of 68 bytes, so GetBinaryForm
        ' at offset 0 always fits.
        Dim aryLngSID(100) As Byte
        Dim cbReferencedDomainName As Integer
        Dim ret As Long
        Dim lngtemp As Long
        Dim strUserName As String = ""
        ret = 0
        Dim SName As String
        Dim strName As String = String.Empty
        SName = String.Empty
        Dim sidOwner As SecurityIdentifier
        Dim cbName As Integer = 0
        cbReferencedDomainName = 0

        Try
            'Create an IdentityReference object for this user account settings.
            sidOwner = New SecurityIdentifier(i_strAccountSID)
            ' Account is cleared only after the SID string parses. If the SecurityIdentifier
            ' constructor throws, the caller's Account value is left as it was.
            Account = ""
            sidOwner.GetBinaryForm(aryLngSID, 0)

            ' In order to get the size of the buffers.
            ret = LookupAccountSid(i_strServerName, aryLngSID, strName, cbName, SName, cbReferencedDomainName, lngtemp)
            ' Each buffer is padded to one more than the reported length to leave room for the
            ' terminator. The Substring calls below use the counts returned by the second call, so
            ' the trailing padding is cut off.
            strName = StrDup(cbName + 1, " ")
            SName = StrDup(cbReferencedDomainName + 1, " ")
            ' Determine the actual account.comman name for the SID.
            ret = LookupAccountSid(i_strServerName, aryLngSID, strName, cbName, SName, cbReferencedDomainName, lngtemp)

            strUserName = SName.Substring(0, cbReferencedDomainName) & "\" & strName.Substring(0, cbName)
            ' With an empty domain the joined text is "\" plus the name. For example, "" and
            ' "SYSTEM" give "\SYSTEM", and removing every backslash then leaves "SYSTEM".
            If strUserName.StartsWith("\") Then
                strUserName = Trim(strUserName.Replace("\", ""))
            End If

            If String.IsNullOrEmpty(strUserName) Then
                Account = UNKNOWN_ACCOUNT
            Else
                Account = strUserName
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TranslateAccountSidwithouttype")
            strUserName = ""
        End Try

    End Function
    ''' <summary>
    ''' Splits a "#"-separated string and appends each piece the list does not already contain, so
    ''' existing entries and repeats are kept once. For example, "A#B#A" added to {"B"} gives
    ''' {"B","A"}. The list must already exist because Contains is called on it.
    ''' </summary>
    Private Sub SeperateUserAndGroupsFromAceListV3NTFS(i_strSID As String, ByRef o_lstGroupName As List(Of String))

        Dim aryACE() As String

        Try

            aryACE = Split(i_strSID, "#")
            Dim strElement As String
            For Each strElement In aryACE
                If Not o_lstGroupName.Contains(strElement) Then
                    o_lstGroupName.Add(strElement)

                End If
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "AddSplittedEntries")
        End Try

    End Sub
    ''' <summary>
    ''' Binds to the root of AssignedDomainController and reads its msds-principalname to learn the
    ''' domain prefix. It strips that prefix, "BUILTIN" and any slashes from the group name, then
    ''' searches for a group with that samaccountname. o_strGroupPath gets the ADsPath of the last
    ''' match. If nothing matches or an error occurs, o_strGroupPath keeps its incoming value.
    ''' </summary>
    Private Sub GetGroupPathInDomainController(i_strGroupName As String, ByRef o_strGroupPath As String)
        Dim objRootDESearch As DirectorySearcher
        Dim objDirectoryEntry As DirectoryEntry
        Dim strADsPath As String = "LDAP://"
        Dim strDomainName As String = String.Empty
        Dim strGroupName As String = String.Empty
        Dim objValue As Object
        Dim sr As SearchResult
        Try
            strGroupName = i_strGroupName

            ' For example, "BUILTIN\Administrators" becomes "\Administrators" here, and the
            ' backslash removal below leaves "Administrators".
            If strGroupName.Contains("BUILTIN") Then
                strGroupName = Trim(strGroupName.Replace("BUILTIN", ""))
            End If

            ' When mblnHasRights is True the bind uses the running process's identity; otherwise the
            ' user name and password from ShowConnectAsDialog are used.
            If mblnHasRights = True Then
                objDirectoryEntry = New DirectoryEntry(strADsPath & AssignedDomainController)
            Else
                objDirectoryEntry = New DirectoryEntry(strADsPath & AssignedDomainController, mstrDomainUserName, mstrDomainPassword)
            End If

            ' A failed attribute read is only logged. The domain name then falls back to
            ' AssignedDomainName and the search is still attempted.
            Try
                objDirectoryEntry.RefreshCache(New String() {"msds-principalname", "primarygrouptoken"})
                ' If the attribute holds more than one value, the last one is kept.
                For Each objValue In objDirectoryEntry.Properties("msds-principalname")
                    strDomainName = objValue.ToString()
                Next

            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message & " For " & AssignedDomainController & " GP: " & i_strGroupName, "Built-in Reports", "GetGroupPathInDomainController-RefreshCache")
            End Try

            If strDomainName = "" Then
                strDomainName = AssignedDomainName
                ' For example, with the domain "DOM", "DOM\Sales" loses its first "DOM" and
                ' becomes "\Sales", and the trims below leave "Sales".
                If ContainsText(strGroupName, strDomainName) Then
                    strGroupName = RemoveFirstOccurence(strGroupName, strDomainName, "")
                End If
            Else
                If ContainsText(strGroupName, strDomainName) Then
                    strGroupName = RemoveFirstOccurence(strGroupName, strDomainName, "")
                End If
            End If
            strGroupName = Trim(strGroupName.Replace("\", ""))
            strGroupName = Trim(strGroupName.Replace("/", ""))
            ' The name is escaped before it goes into the filter, so characters such as "(" or "*"
            ' in a group name cannot change the query.
            objRootDESearch = New DirectorySearcher(objDirectoryEntry, "( & (objectclass=group)(samaccountname=" & EscapeLdapFilterValue(strGroupName) & "))")

            For Each sr In objRootDESearch.FindAll()
                o_strGroupPath = sr.Path

            Next

        Catch ex As Exception
            ' These two error numbers are logged with code 5 and a message about being unable to
            ' access the domain controller with the current credentials. Every other error is
            ' logged under its own number.
            If (Err.Number = -2147016672) Or (Err.Number = -2147023570) Then
                WriteToLog(5, "Unable to access the domain controller " & AssignedDomainController & " with current credentials " & " " & ex.Message & " GP: " & i_strGroupName, "Built-in Reports", "GetGroupPathInDomainController")
            Else
                WriteToLog(Err.Number, ex.Message & " GP: " & i_strGroupName, "Built-in Reports", "GetGroupPathInDomainController")
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Same approach as GetGroupPathInDomainController, but it searches objects of class user and
    ''' does not strip "BUILTIN". o_strUserPath receives the ADsPath of the last matching user, or
    ''' keeps its incoming value when nothing is found or an error occurs.
    ''' </summary>
    Private Sub GetUserPathInDomainController(i_strUserName As String, ByRef o_strUserPath As String)
        Dim objRootDESearch As DirectorySearcher
        Dim objDirectoryEntry As DirectoryEntry
        Dim strADsPath As String = "LDAP://"
        Dim strDomainName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim objValue As Object
        Dim sr As SearchResult
        Dim strErrDescription As String = String.Empty
        Try
            strUserName = i_strUserName
            If mblnHasRights = True Then
                objDirectoryEntry = New DirectoryEntry(strADsPath & AssignedDomainController)
            Else
                objDirectoryEntry = New DirectoryEntry(strADsPath & AssignedDomainController, mstrDomainUserName, mstrDomainPassword)

            End If
            If objDirectoryEntry IsNot Nothing Then
                Try

                    objDirectoryEntry.RefreshCache(New String() {"msds-principalname"})
                    For Each objValue In objDirectoryEntry.Properties("msds-principalname")
                        strDomainName = objValue.ToString()
                    Next
                Catch ex As Exception
                    WriteToLog(Err.Number, ex.Message & " For " & AssignedDomainController & " GP: " & i_strUserName, "Built-in Reports", "GetUserPathInDomainController-RefreshCache")
                End Try

                ' Backslashes and slashes are removed only when the domain falls back to
                ' AssignedDomainName. When msds-principalname was read, only the first occurrence
                ' of the domain text is removed, and any separator is left in the name passed to
                ' the filter.
                If strDomainName = "" Then
                    strDomainName = AssignedDomainName
                    If ContainsText(strUserName, strDomainName) Then
                        strUserName = RemoveFirstOccurence(strUserName, strDomainName, "")
                    End If
                    strUserName = Trim(strUserName.Replace("\", ""))
                    strUserName = Trim(strUserName.Replace("/", ""))
                Else
                    If ContainsText(strUserName, strDomainName) Then
                        strUserName = RemoveFirstOccurence(strUserName, strDomainName, "")
                    End If
                End If
                objRootDESearch = New DirectorySearcher(objDirectoryEntry, "(& (objectclass=user)(samaccountname=" & EscapeLdapFilterValue(strUserName) & "))")
                For Each sr In objRootDESearch.FindAll()
                    o_strUserPath = sr.Path
                Next
            End If

        Catch ex As Exception
            strErrDescription = Err.Description
            ' Errors are classified here by matching their description text, not by error number,
            ' before choosing which message to log.
            If strErrDescription.Contains("An operations error occurred") Or (strErrDescription.Contains("unknown user name or bad password")) Then

                WriteToLog(5, "Unable to access the domain controller " & AssignedDomainController & " with current credentials " & " " & strErrDescription & "GP: " & i_strUserName, "Built-in Reports", "GetUserPathInDomainController")

            Else

                WriteToLog(Err.Number, strErrDescription & " GP: " & i_strUserName, "Built-in Reports", "GetUserPathInDomainController")

            End If
        Finally
            strDomainName = Nothing
            strUserName = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Asks Windows to connect to the administrative share \\server\c$. Empty user name and
    ''' password together with CONNECT_INTERACTIVE let the system prompt for credentials when
    ''' needed, and CONNECT_UPDATE_PROFILE makes the connection persistent. Returns True only when
    ''' GetErrorInfo yields an empty description, which happens for result 0. Any exception returns
    ''' False.
    ''' </summary>
    Function ConnectDialog(ByVal strServerName As String, ByVal lngParentHandle As Long) As Boolean
        Dim nr As NETRESOURCE = Nothing
        Dim Result As Integer = 0
        Dim strErrorDescription As String = String.Empty
        Dim blnconnect As Boolean = False

        Try
            nr.dwType = Connectivity.NETRESOURCEType.RESOURCETYPE_ANY
            nr.dwScope = Connectivity.NETRESOURCEScope.RESOURCE_GLOBALNET
            nr.dwDisplayType = Connectivity.NETRESOURCEDisplayType.RESOURCEDISPLAYTYPE_SERVER
            nr.dwUsage = Connectivity.NETRESOURCEUsage.RESOURCEUSAGE_CONNECTABLE
            nr.lpRemoteName = "\\" & strServerName & "\c$"
            Result = WNetAddConnection3(lngParentHandle, nr, "", "", Connectivity.CONNECT_UPDATE_PROFILE Or Connectivity.CONNECT_INTERACTIVE)


            GetErrorInfo(Result, strErrorDescription)

            ' The comparison must match GetErrorInfo's text exactly. A cancelled prompt is
            ' recorded through SetErrorInfo and then falls through to return False.
            If strErrorDescription = "The operation was cancelled by the user" Then
                SetErrorInfo(mstrReportDBName, strServerName, "Builtin-Folder Permissions", "Operation Cancelled", -1, "The operation was cancelled by the user.", "Built-in Reports", "Getenvironment Info")
            End If
            If strErrorDescription.Length = 0 Then
                blnconnect = True
            Else
                blnconnect = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ConnectDialog")
        End Try
        Return blnconnect
    End Function

    ''' <summary>
    ''' Translates a WNetAddConnection3 result into the message ConnectDialog checks. Zero leaves
    ''' the description empty. Three specific codes get their own messages, and every other code
    ''' gets " Net Connection Failed" (with a leading space). Because any nonzero code gives
    ''' non-empty text, the caller treats every nonzero code as failure.
    ''' </summary>
    Private Function GetErrorInfo(ByRef lngErrorCode As Integer, ByRef strErrorDescription As String) As Boolean
        Try
            strErrorDescription = ""

            If lngErrorCode = 0 Then
                'Usually i will set the form control values of the main form here
                'but since the ConnectServer function will be called from
                'more than one site, setting the form control value here will not
                'be a good idea.
            Else
                If lngErrorCode = 1223 Then
                    'The user cancelled the Enter Network password prompt
                    strErrorDescription = "The operation was cancelled by the user"
                ElseIf lngErrorCode = 1203 Then
                    strErrorDescription = "Network Error"
                ElseIf lngErrorCode = -2147024896 Then
                    strErrorDescription = "Access is denied"
                Else
                    'Unable to connect
                    strErrorDescription = " Net Connection Failed"
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetErrorInfo")
        End Try
    End Function
    ''' <summary>
    ''' Shows the Windows credential prompt for ServerName and checks the entered user name and
    ''' password by binding to the server through the WinNT provider. Only after that bind succeeds
    ''' are the values copied to the ByRef outputs and the module fields, and the prompt's pending
    ''' credential confirmed. Any failure, including a rejected logon, returns False and leaves
    ''' those values untouched.
    ''' </summary>
    Public Function ShowConnectAsDialog(ByVal ServerName As String, ByVal DomainName As String, ByVal lnghwnd As Long, ByRef EntredUsername As String, ByRef EnteredPassword As String) As Boolean
        Dim blnSucceeded As Boolean = False
        Dim strServerName As String
        Dim CredUIinfo As CREDUI_INFO = Nothing
        Dim strPassword1 As String = String.Empty
        Dim blnSave As Boolean
        Dim strUserName1 As String = String.Empty
        strServerName = String.Empty
        blnSave = False

        Try
            strServerName = ServerName
            blnSave = True
            CredUIinfo.hwndParent = CType(lnghwnd, IntPtr)
            CredUIinfo.cbSize = 15
            CredUIinfo.pszCaptionText = "Connect to" & Space(1) & ServerName.ToLower
            CredUIinfo.pszMessageText = "Connecting to" & Space(1) & ServerName.ToLower

            ' EXPECT_CONFIRMATION makes the credential UI hold a saved credential until
            ' ConfirmCredentials is called. GENERIC_CREDENTIALS treats the entry as a generic
            ' credential rather than a domain logon.
            Dim Flags As CREDUI_FLAGS =
                CREDUI_FLAGS.VALIDATE_USERNAME Or
                CREDUI_FLAGS.EXPECT_CONFIRMATION Or
                CREDUI_FLAGS.GENERIC_CREDENTIALS

            Dim ret As CredUIReturnCodes =
                CredUI.PromptForCredentials(CredUIinfo, strServerName, 0, strUserName1, strPassword1, blnSave, Flags)

            ' A cancelled or failed prompt returns a code other than NO_ERROR, so no bind is tried
            ' and the function returns False.
            If ret = CredUIReturnCodes.NO_ERROR Then

                CredUIinfo.cbSize = 0

                Dim Windomain As String = String.Empty
                Dim entry As New DirectoryEntry("WinNT://" & strServerName, strUserName1, strPassword1)
                ' Reading Guid forces a bind to the server with the entered credentials. A
                ' rejected logon throws here, so the ByRef outputs, mstrDomainUserName and mstrDomainPassword stay
                ' unchanged, ConfirmCredentials is skipped and the function returns False.
                Windomain = entry.Guid.ToString

                blnSucceeded = True
                EntredUsername = strUserName1
                EnteredPassword = strPassword1
                mstrDomainUserName = strUserName1
                mstrDomainPassword = strPassword1

                ' Confirming only after the bind succeeds means only credentials the server
                ' accepted are kept by the credential manager.
                CredUI.ConfirmCredentials(strServerName, True)
            End If
        Catch ex As Exception
            blnSucceeded = False
        Finally
            CredUIinfo = Nothing
        End Try
        Return blnSucceeded
    End Function

    ''' <summary>
    ''' Collects one file or folder's security data and writes it to the report tables. It works out
    ''' the share folder name, the object's own name and the owning domain, and logs the path in
    ''' non-interactive runs. Then it either stores the object's properties and splits its ACEs by
    ''' type, or writes a single "same as parent" permission row. Errors with Err.Number 0 are not
    ''' logged.
    ''' </summary>
    Private Sub GetFileObjectEffectivePermission(i_strPermTrustee As String, i_strFileName As String, i_blnExcludeInheritance As Boolean, i_strSkipadvancepermission As String)

        Dim colRules As Object = Nothing
        Dim objaccountname As Object = Nothing
        Dim strExcSPFolder As String = String.Empty
        Dim strDomName As String = String.Empty
        Dim strObjName As String = String.Empty
        Dim strOwner As String = String.Empty
        Dim strExcSPName As String = String.Empty
        Dim strType As String = String.Empty
        Dim fs As FileSecurity = Nothing
        Dim strExcSPADInfo As String = String.Empty
        Dim strExcSPAccount As String = String.Empty
        Dim strExcSP As String = String.Empty
        Dim strFinalPath As String = String.Empty
        Try

            'Get the file and folder information
            GetInitialPath(i_strFileName, strType)
            ' Path.GetFileName keeps only the last segment. For example, a share folder value
            ' ending in "\Data" gives "Data", which is stored as the folder name in every row.
            strFinalPath = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strFinalPath = System.IO.Path.GetFileName(strFinalPath)
            If strType = TYPE_FILE Then
                GetShareFolderNameFromUNCPathForFile(i_strFileName, strObjName)
                strOwner = System.IO.Path.GetFileName(strObjName)
            ElseIf strType = TYPE_FOLDER Then
                ' When the object is the share root itself, its own UNC path is used as the object
                ' name and its last segment as the name.
                If String.Equals(strShareUNCPath, i_strFileName) Then
                    strObjName = strShareUNCPath
                    strOwner = GetShareFolderNameFromUNCPath(i_strFileName)
                    strOwner = System.IO.Path.GetFileName(strOwner)

                Else
                    strObjName = GetShareFolderNameFromUNCPath(i_strFileName)
                    ' For a nested folder, GetDirectoryName drops the last segment and "\\" is put
                    ' back in front. For example, a value like "srv\share\a\b" gives
                    ' "\\srv\share\a", while strOwner becomes "b".
                    strObjName = System.IO.Path.GetDirectoryName(strObjName)
                    strObjName = "\\" & strObjName
                    strOwner = GetShareFolderNameFromUNCPath(i_strFileName)
                    strOwner = System.IO.Path.GetFileName(strOwner)

                End If
            End If


            ' GetFolderOwner fills strDomName from this security descriptor, and every row stored
            ' below carries that value.
            fs = File.GetAccessControl(i_strFileName)
            'Get Acl and Sacl accounts
            GetFolderOwner(fs, i_strPermTrustee, strDomName)


            ' In non-interactive runs each processed path is written to the open stream and to the
            ' status file before any table rows are stored.
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(i_strFileName)
                WriteToStatusFile(ValidatorInfo, i_strFileName)
            End If


            ' When AllowOnlyNonsecurityAudit is False, the full ACE breakdown runs, but only after
            ' StoreFileProperties reports success. File and folder objects use different splitting
            ' routines.
            If AllowOnlyNonsecurityAudit(i_strFileName) = False Then


                If StoreFileProperties(MainTable, i_strPermTrustee, strFinalPath, strOwner, strType, i_strFileName, strDomName, False) = True Then
                    If strType = TYPE_FILE Then
                        SeperateUserAndGroupsFromAceListUsingDictionaryFILE(strFinalPath, strOwner, i_strFileName, i_strPermTrustee, i_strSkipadvancepermission)
                    Else
                        SeperateUserAndGroupsFromAceListUsingDictionaryFOLDERFILE(strFinalPath, strOwner, i_strFileName, i_strPermTrustee, i_strSkipadvancepermission)
                    End If

                End If

            Else
                ' On this branch nothing is stored when inheritance is excluded. Otherwise one row
                ' is written with SAME_AS_PARENT as both account and folder values and YES as the
                ' third flag.
                If i_blnExcludeInheritance = False Then

                    strExcSPFolder = SAME_AS_PARENT
                    strExcSPAccount = SAME_AS_PARENT
                    strExcSP = YES
                    If Not String.IsNullOrEmpty(ReportId) Then
                        ' Report225 writes the row only when selected accounts are known to exist.
                        ' All other report IDs, and an empty ReportId, write it unconditionally.
                        If String.Equals(ReportId, "Report225", StringComparison.InvariantCultureIgnoreCase) Then
                            If mblnSelectedAccountsFound = True Then

                                StoreFileProperties(MainTable, i_strPermTrustee, strFinalPath, strOwner, strType, i_strFileName, strDomName, False)
                                StoreFolderSecurity(mstrPermissionTable, i_strPermTrustee, strFinalPath, strOwner, i_strFileName, strExcSPAccount, strExcSPFolder, strExcSP, strExcSPADInfo, "", "", "", "", False, "")
                            Else

                                ' mblnSelectedAccountsFound is read again after GetSelectedAccountsFromDB; on this
                                ' branch a row is written only if it is True at that point.
                                GetSelectedAccountsFromDB(ReportId, strShareUNCPath, MainTable, mstrPermissionTable)

                                If mblnSelectedAccountsFound = True Then

                                    StoreFileProperties(MainTable, i_strPermTrustee, strFinalPath, strOwner, strType, i_strFileName, strDomName, False)
                                    StoreFolderSecurity(mstrPermissionTable, i_strPermTrustee, strFinalPath, strOwner, i_strFileName, strExcSPAccount, strExcSPFolder, strExcSP, strExcSPADInfo, "", "", "", "", False, "")
                                End If
                            End If
                        Else

                            StoreFileProperties(MainTable, i_strPermTrustee, strFinalPath, strOwner, strType, i_strFileName, strDomName, False)
                            StoreFolderSecurity(mstrPermissionTable, i_strPermTrustee, strFinalPath, strOwner, i_strFileName, strExcSPAccount, strExcSPFolder, strExcSP, strExcSPADInfo, "", "", "", "", False, "")

                        End If
                    Else

                        StoreFileProperties(MainTable, i_strPermTrustee, strFinalPath, strOwner, strType, i_strFileName, strDomName, False)
                        StoreFolderSecurity(mstrPermissionTable, i_strPermTrustee, strFinalPath, strOwner, i_strFileName, strExcSPAccount, strExcSPFolder, strExcSP, strExcSPADInfo, "", "", "", "", False, "")

                    End If
                End If
            End If

        Catch ex As Exception
            Dim strExceptionMsg = String.Empty
            Select Case Err.Number
                Case 0
                Case Else
                    strExceptionMsg = Err.Description
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFileObjectEffectivePermission")
            End Select
        Finally

            fs = Nothing
            strObjName = Nothing
            strExcSPADInfo = Nothing
            strOwner = Nothing
            strExcSPFolder = Nothing
            strExcSP = Nothing
            strExcSPAccount = Nothing

        End Try
    End Sub

#End Region

End Class
