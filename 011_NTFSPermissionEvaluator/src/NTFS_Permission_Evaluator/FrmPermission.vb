' Runs one share-permission action, chosen by SharePermissionDatabase.ActionPerformed, against
' every share row loaded into _aceInfo, then reports the outcome and closes the form. Load fills
' _aceInfo, Shown starts a BackgroundWorker, and DoWork calls Collect. Collect resets the report
' lists and the error dictionary, then dispatches to one of six action methods. Each action method
' reads a share's account rows from the database, turns the chosen rows into Win32_Trustee and
' Win32_Ace instances, wraps them in a Win32_SecurityDescriptor and calls Win32_Share.SetShareInfo
' over WMI on the share's server. The action methods share the report lists and the error
' dictionary, and they update the status label through Invoke when they run off the UI thread.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsShareEvaluator
Imports System.Security.Principal
Imports System.Management

Namespace NTFS_Permission_Evaluator
''' <summary>
''' The form is a one-shot dialog: Load runs, then Shown, then one background run of Collect, after
''' which the form closes itself. Within this class, only the Shown handler starts the work.
''' </summary>
Public Class FrmPermission
    ''' <summary>
    ''' Holds the share rows to process, one per share, each read for ServerName, SharePath,
    ''' DomainName and ConnectAsUserName. Only Load adds to it; the action methods iterate it
    ''' without changing it, and Collect passes it to the permission log.
    ''' </summary>
    Dim _aceInfo As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of NTFSSecurityManagementSuiteCommon.ACE_Information)

    ''' <summary>
    ''' Declared WithEvents so objbgworker_Dowork can attach through Handles. Its DoWork runs on a
    ''' thread-pool thread, which is why every label update in the action methods checks
    ''' InvokeRequired.
    ''' </summary>
    Private WithEvents objbgworker As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' These report lists are created empty by Collect before each action, so nothing may use them
    ''' before Collect runs. Each action appends a value only when the list does not already contain
    ''' it, so each list holds distinct values in first-seen order. Contains on strings is
    ''' case-sensitive, so "Read" and "read" would both appear.
    ''' </summary>
    Private _accountList As List(Of String)
    Private _permissionList As List(Of String)
    Private _accessTypeList As List(Of String)
    ''' <summary>
    ''' Holds failure messages for the final status report. The key is the message text, so a
    ''' repeated failure for the same path is stored only once. Every value the action methods add
    ''' is True, which Collect reads as a failure.
    ''' </summary>
    Private _errorList As Dictionary(Of String, Boolean)

    ''' <summary>
    ''' Shown fires once, when the form is first displayed, so the job starts once.
    ''' </summary>
    Private Sub frmPermission_Activated(sender As Object, e As EventArgs) Handles Me.Shown
        StartCollect()
    End Sub

    ''' <summary>
    ''' Runs before Shown, so _aceInfo is already filled when the worker starts. The marquee style
    ''' gives an indeterminate bar because the action methods report no percentage.
    ''' </summary>
    Private Sub frmPermission_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            ' Read all share from Database to _aceInfo
            Call SharePermissionDatabase.ReadSpecifiedSharesFromDB(_aceInfo, SharePermissionDatabase.ActionPerformed)
            ' An empty result is only recorded. The form still shows and the worker still runs,
            ' but every action loop then has no shares to visit, so Collect goes straight to the
            ' report and the close.
            If _aceInfo.Count = 0 Then
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, "Error occured for " + SharePermissionDatabase.ActionPerformed + "task", "NTFS Share Evaluator", "frmPermission_Load")
            End If

            StatusProgressBar.Visible = True
            StatusProgressBar.Style = ProgressBarStyle.Marquee
            LblStatus.Visible = True
        Catch exp As Exception
            ' Any exception while reading shares or setting up the progress controls is recorded
            ' and swallowed, so the form still opens and Shown still starts the worker.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, exp.Message, "NTFS Share Evaluator", "frmPermission_Load")
        End Try

    End Sub

    ''' <summary>
    ''' Creates the worker on first use and starts it; DoWork then runs Collect off the UI thread.
    ''' RunWorkerAsync throws InvalidOperationException if the worker is already busy, and that
    ''' exception lands in the Catch here and is only recorded.
    ''' </summary>
    Private Sub StartCollect()
        Try
            If IsNothing(objbgworker) = True Then
                objbgworker = New System.ComponentModel.BackgroundWorker()
            End If

            objbgworker.RunWorkerAsync()

        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, exp.Message, NTFSSecurityManagementSuiteCommon.mGlob.gstrModuleName, "GenerateReport-FrmMonitor")
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites each share's permissions so that the DACL holds one ACE per row returned by
    ''' GetSelectedAccountsFromDB, built from that row's user, permission and allow/deny value.
    ''' Accounts on the share that are not among those rows get no ACE. Example: rows (DOM\alice,
    ''' Read, Allow) and (DOM\bob, Full Control, Deny) give two ACEs, with masks 1179817 and 2032127
    ''' and types 0 and 1.
    ''' </summary>
    Private Sub ApplyPermissionForExistingAccounts()
        Dim strServerName As String = String.Empty
        Dim strFullDirectoryPath As String = String.Empty
        Dim mSharesPermissions As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim accountname As String = ""
        Dim strAccountDomainName As String = ""
        ' Collects the Win32_Ace objects for one share. It is a List(Of Object), so ToArray yields
        ' the Object() array that is assigned to the descriptor's DACL.
        Dim inputParameters = New List(Of Object)
        Dim strDirectoryName As String = ""
        Dim strDomainName As String = String.Empty
        Dim ConnectAsUserName = String.Empty
        Dim strPassword As String = String.Empty
        Dim objShares As NTFSSecurityManagementSuiteCommon.ACE_Information
        Dim intMaximumusers As Integer
        Dim arrACLBinary() As Byte
        Dim srname() As String
        Dim strSid As String
        Dim objSDSub As SecurityIdentifier
        Dim intReturn As Integer
        Try

            ' Each pass handles one share. inputParameters and mSharesPermissions are reused
            ' across passes, so both are cleared first to keep the previous share's rows and ACEs
            ' out of this descriptor.
            For Each objShares In _aceInfo
                inputParameters.Clear()
                mSharesPermissions.Clear()
                strDomainName = objShares.DomainName
                strServerName = objShares.ServerName
                strFullDirectoryPath = objShares.SharePath
                intMaximumusers = objShares.Maximumusers
                ' The share name used in the WMI path is the last segment of SharePath, so
                ' "D:\Data\Finance" gives "Finance". A path ending in a separator gives an empty
                ' name from Path.GetFileName.
                strDirectoryName = IO.Path.GetFileName(objShares.SharePath)
                ConnectAsUserName = objShares.ConnectAsUserName

                ' Fills the list passed in with the rows stored for this server and full path.
                Call SharePermissionDatabase.GetSelectedAccountsFromDB(strServerName, strFullDirectoryPath, mSharesPermissions)

                ' This runs on the worker thread, so the label is set through Invoke. Invoke waits
                ' for the UI thread, so the lambda sees the path of the current share.
                If LblStatus.InvokeRequired Then
                    LblStatus.Invoke(New MethodInvoker(Sub() LblStatus.Text = "Applying permission to all existing accounts for " & strFullDirectoryPath))
                Else

                    LblStatus.Text = "Applying permission to all existing accounts for " & strFullDirectoryPath
                End If

                For Each objs In mSharesPermissions
                    ' The report lists are filled from every selected row, including rows that are
                    ' skipped below for a missing SID.
                    If _accountList.Contains(objs.UserName) = False Then
                        _accountList.Add(objs.UserName)
                    End If

                    If _permissionList.Contains(objs.Permission) = False Then
                        _permissionList.Add(objs.Permission)
                    End If

                    ' IIf evaluates both branches and returns Object, hence the CStr. True maps to
                    ' "Allow" and False to "Deny".
                    Dim accounttype As String = CStr(IIf(objs.AllowORDeny = True, "Allow", "Deny"))
                    If _accessTypeList.Contains(accounttype) = False Then
                        _accessTypeList.Add(accounttype)
                    End If

                    ' The SID is first looked up by name against the share's server, and the SID
                    ' stored in the row is only a fallback. If both are empty, the row contributes
                    ' no ACE and no _errorList entry, only a log line.
                    strSid = NTFSSecurityManagementSuiteCommon.mGlob.GetAccountSid(objs.UserName, strServerName)
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                        strSid = objs.SID
                    End If

                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                        mGlob.WriteToLog(Err.Number, "Sid value empty for " & objs.UserName, "NTFS Share Evaluator", "ApplyPermissionForExistingAccounts")
                        Continue For
                    End If

                    ' SecurityIdentifier parses the string form and throws ArgumentException on a
                    ' malformed value. That exception is not caught inside the share loop, so the
                    ' outer Catch ends processing of all remaining shares.
                    objSDSub = New SecurityIdentifier(strSid)
                    ' The array is sized to exactly BinaryLength, because Win32_Trustee.SID takes
                    ' the binary SID and GetBinaryForm writes it starting at offset 0.
                    ReDim arrACLBinary(objSDSub.BinaryLength - 1)
                    objSDSub.GetBinaryForm(arrACLBinary, 0)

                    strAccountDomainName = objs.DomainName
                    ' Only the part after the backslash becomes the trustee name, so "DOM\alice"
                    ' gives "alice". A name without a backslash is used whole. A name with two or
                    ' more backslashes splits into three or more parts, and the first part is
                    ' used.
                    srname = objs.UserName.Split("\"c)
                    If srname.Length = 2 Then
                        accountname = srname(1)
                    Else
                        accountname = srname(0)
                    End If

                    ' The trustee carries domain, name and binary SID for the ACE below. The
                    ' domain comes from the row's DomainName, not from the prefix of UserName.
                    Dim wmiTrustee As New System.Management.ManagementClass("Win32_Trustee")
                    wmiTrustee("Domain") = strAccountDomainName
                    wmiTrustee("Name") = accountname
                    wmiTrustee("SID") = arrACLBinary


                    Dim wmiAce As New System.Management.ManagementClass("Win32_Ace")
                    ' Maps the permission name to an access mask, and "Change" and "Read and
                    ' Change" get the same value, 1245631. The comparison is exact and
                    ' case-sensitive. A name outside these four leaves AccessMask unset on this
                    ' ACE.
                    If objs.Permission = "Full Control" Then
                        wmiAce("AccessMask") = 2032127
                    ElseIf objs.Permission = "Read" Then
                        wmiAce("AccessMask") = 1179817
                    ElseIf objs.Permission = "Change" Then
                        wmiAce("AccessMask") = 1245631
                    ElseIf objs.Permission = "Read and Change" Then
                        wmiAce("AccessMask") = 1245631
                    End If

                    ' Win32_Ace.AceType 0 is an access-allowed ACE and 1 is access-denied, so
                    ' AllowORDeny True selects allow.
                    If objs.AllowORDeny = True Then
                        wmiAce("AceType") = 0
                    Else
                        wmiAce("AceType") = 1
                    End If

                    ' Every ACE in this file gets AceFlags 3. ACEs are appended in row order, so
                    ' the DACL follows the order in which the database returned the rows.
                    wmiAce("AceFlags") = 3
                    wmiAce("Trustee") = wmiTrustee
                    inputParameters.Add(wmiAce)
                Next

                ' The collected ACEs become the DACL of this descriptor, and ControlFlags is 4 for
                ' every descriptor in this file. When every row was skipped, the array is empty
                ' and the descriptor is still sent.
                Dim wmiSecurityDescriptor As New System.Management.ManagementClass("Win32_SecurityDescriptor")
                wmiSecurityDescriptor("ControlFlags") = 4
                wmiSecurityDescriptor("DACL") = inputParameters.ToArray

                ' Builds a WMI object path such as \\SRV01\root\cimv2:Win32_Share.Name=<name>,
                ' keyed by the share name taken from SharePath. The name passes through
                ' mGlob.Quotes before it is appended.
                Dim objectFullName As String = "\\" + strServerName + "\root\cimv2:Win32_Share.Name=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strDirectoryName)

                ' Creating the ManagementObject does not contact the server; the connection
                ' happens at MgtScope.Connect below or at InvokeMethod.
                Dim wmiDir As New Management.ManagementObject(objectFullName)
                Dim MgtScope As New ManagementScope

                Dim connoption As New ConnectionOptions

                ' When the share's domain equals the current user's domain, ignoring case, the
                ' scope connects with the process's own credentials. Otherwise it connects as the
                ' share's ConnectAsUserName, using the password from the profile.
                If String.Equals(strDomainName, Environment.UserDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    MgtScope.Path = New ManagementPath("\\" + strServerName + "\root\cimv2")
                    MgtScope.Connect()
                Else
                    connoption.Username = ConnectAsUserName

                    ' The password comes back through the argument. An empty password is recorded,
                    ' but it is still used for the Connect call that follows.
                    ADConnectionManager.GetPasswordFromProfile(ConnectAsUserName, strPassword)
                    If String.IsNullOrEmpty(strPassword) Then
                        mGlob.WriteToLog(Err.Number, "Password becomes empty for" + ConnectAsUserName, "NTFS Share Evaluator", "ApplyPermissionForExistingAccounts")
                    End If
                    connoption.Password = strPassword
                    MgtScope.Options = connoption

                    MgtScope.Path = New ManagementPath("\\" + strServerName + "\root\cimv2")
                    ' Connect throws on failure, for example when access is denied or the server
                    ' is unreachable. The call sits outside the inner Try, so such a failure ends
                    ' the remaining shares through the outer Catch and adds nothing to _errorList.
                    MgtScope.Connect()
                End If

                ' After a successful Connect, IsConnected is True and the object is bound to this
                ' scope, so that the credentials chosen above apply to the method call.
                If MgtScope.IsConnected Then
                    wmiDir.Scope = MgtScope
                End If

                Try
                    ' SetShareInfo takes MaximumAllowed, Description and Access, in that order.
                    ' Here the user limit is passed as Nothing, the description as an empty string
                    ' and the new descriptor as Access. A return value of 0 means success.
                    intReturn = Convert.ToInt32(wmiDir.InvokeMethod("SetShareInfo", New Object() {Nothing, "", wmiSecurityDescriptor}))
                    If intReturn = 0 Then
                        ' This Try sits directly in the share loop, so Continue For moves to the
                        ' next share. The error branch is the only code it skips.
                        Continue For
                    Else
                        ' A non-zero WMI return is stored once per path under a fixed message; the
                        ' return code itself goes only to the log.
                        If Not (_errorList.ContainsKey("Unable to assign the share permissions to the directory-" + strFullDirectoryPath)) Then
                            _errorList.Add("Unable to assign the share permissions to the directory-" + strFullDirectoryPath, True)
                        End If
                        mGlob.WriteToLog(intReturn, "Error Occured for-" & strFullDirectoryPath, "NTFS Share Evaluator", "ApplyPermissionForExistingAccounts")
                    End If

                Catch ex As Exception
                    ' Exceptions from InvokeMethod are stored under their message plus the path,
                    ' so different exceptions for one share give separate entries. The loop then
                    ' goes on to the next share.
                    If Not (_errorList.ContainsKey(ex.Message + " - " + strFullDirectoryPath)) Then
                        _errorList.Add(ex.Message + " - " + strFullDirectoryPath, True)
                    End If
                    mGlob.WriteToLog(Err.Number, ex.Message & "For - " & strFullDirectoryPath, "NTFS Share Evaluator", "ApplyPermissionForExistingAccounts")
                End Try
            Next
        Catch ex As Exception
            ' Reached only by failures outside the inner Try, such as a database call, SID parsing
            ' or Connect. These failures stop the remaining shares and leave _errorList unchanged,
            ' so Collect can still report success.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFS Share Evaluator", "ApplyPermissionForExistingAccounts")
        End Try

    End Sub

    ''' <summary>
    ''' Keeps every account currently recorded for the share and changes only those that also appear
    ''' among the selected rows. For each existing row, the first selected row with the same user
    ''' name, ignoring case, supplies the permission and allow/deny value. Without such a row, the
    ''' existing values are kept. Selected users that are absent from the existing rows get no ACE.
    ''' Example: existing (DOM\a, Read, Allow) and (DOM\b, Full Control, Allow), with selected
    ''' (dom\b, Read, Deny), give the ACEs a Read Allow and b Read Deny.
    ''' </summary>
    Private Sub ApplyPermissionForSelectedAccounts()
        Dim strServerName As String = String.Empty
        Dim strFullDirectoryPath As String = String.Empty
        Dim mSharesPermissions As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim accountname As String = ""
        Dim strAccountDomainName As String = ""
        Dim inputParameters = New List(Of Object)
        Dim strDomainName As String = String.Empty
        Dim ConnectAsUserName = String.Empty
        Dim strPassword As String = String.Empty
        Dim strDirectoryName As String = ""
        Dim existingACList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim mFilesharePermissions As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim objShares As NTFSSecurityManagementSuiteCommon.ACE_Information
        Dim intMaximumusers As Integer
        Dim arrACLBinary() As Byte
        Dim srname() As String
        Dim strSid, ACEAccountSid As String
        Dim objSDSub As SecurityIdentifier
        Dim intReturn As Integer
        Dim mSharepermission As Boolean
        Dim strPermissionname As String
        Try
            For Each objShares In _aceInfo
                inputParameters.Clear()
                mSharesPermissions.Clear()
                existingACList.Clear()
                strServerName = objShares.ServerName
                strFullDirectoryPath = objShares.SharePath
                intMaximumusers = objShares.Maximumusers
                strDomainName = objShares.DomainName
                ConnectAsUserName = objShares.ConnectAsUserName
                strDirectoryName = IO.Path.GetFileName(objShares.SharePath)

                ' The existing rows drive the ACE list, while the selected rows only override
                ' values; both calls fill the lists passed in.
                Call SharePermissionDatabase.ReadAllAccountsFromDB(strServerName, strFullDirectoryPath, existingACList)
                Call SharePermissionDatabase.GetSelectedAccountsFromDB(strServerName, strFullDirectoryPath, mSharesPermissions)

                If LblStatus.InvokeRequired Then
                    LblStatus.Invoke(New MethodInvoker(Sub() LblStatus.Text = "Applying permission for specific user or group accounts in " & strFullDirectoryPath))
                Else

                    LblStatus.Text = "Applying permission for specific user or group accounts in " & strFullDirectoryPath
                End If

                inputParameters.Clear()

                ' mFilesharePermissions collects the selected rows for this one account, so it is
                ' cleared for each existing row. When there are several, only its first element is
                ' used.
                For Each objs In existingACList
                    mFilesharePermissions.Clear()
                    ACEAccountSid = LCase(objs.UserName)
                    For Each obj In mSharesPermissions
                        If String.Equals(obj.UserName, objs.UserName, StringComparison.InvariantCultureIgnoreCase) Then
                            mSharepermission = True
                            mFilesharePermissions.Add(obj)
                        End If
                    Next

                    ' Only accounts with a selected override feed the report lists. An account
                    ' kept with its existing values is written to the DACL but not reported.
                    If mFilesharePermissions.Count = 0 Then
                        strPermissionname = objs.Permission
                        mSharepermission = objs.AllowORDeny
                    Else
                        strPermissionname = mFilesharePermissions(0).Permission
                        mSharepermission = mFilesharePermissions(0).AllowORDeny
                        If _accountList.Contains(objs.UserName) = False Then
                            _accountList.Add(objs.UserName)
                        End If
                        If _permissionList.Contains(strPermissionname) = False Then
                            _permissionList.Add(strPermissionname)
                        End If
                        Dim accounttype As String = CStr(IIf(mSharepermission = True, "Allow", "Deny"))
                        If _accessTypeList.Contains(accounttype) = False Then
                            _accessTypeList.Add(accounttype)
                        End If
                    End If

                    ' The SID is resolved as in the other methods, except that the stored SID goes
                    ' through ToString. If the stored SID is Nothing, that call throws, and the
                    ' outer Catch ends all remaining shares.
                    strSid = NTFSSecurityManagementSuiteCommon.mGlob.GetAccountSid(objs.UserName, strServerName)
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                        strSid = objs.SID.ToString
                    End If

                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                        mGlob.WriteToLog(Err.Number, "Sid value empty for " & objs.UserName, "NTFS Share Evaluator", "ApplyPermissionForSelectedAccounts")
                        Continue For
                    End If

                    objSDSub = New SecurityIdentifier(strSid)
                    ReDim arrACLBinary(objSDSub.BinaryLength - 1)
                    objSDSub.GetBinaryForm(arrACLBinary, 0)

                    strAccountDomainName = objs.DomainName
                    ' The trustee domain always comes from the row's DomainName here. Unlike in
                    ' AddNewAccounts, an empty DomainName is not filled from the "DOMAIN\" prefix.
                    srname = objs.UserName.Split("\"c)

                    If srname.Length = 2 Then
                        accountname = srname(1)
                    Else
                        accountname = srname(0)
                    End If


                    Dim wmiTrustee As New System.Management.ManagementClass("Win32_Trustee")
                    wmiTrustee("Domain") = strAccountDomainName
                    wmiTrustee("Name") = accountname
                    wmiTrustee("SID") = arrACLBinary

                    Dim wmiAce As New System.Management.ManagementClass("Win32_Ace")
                    ' Uses the override permission when one was found, so an account can keep its
                    ' place while its mask changes. Names outside the four listed leave AccessMask
                    ' unset.
                    If strPermissionname = "Full Control" Then
                        wmiAce("AccessMask") = 2032127
                    ElseIf strPermissionname = "Read" Then
                        wmiAce("AccessMask") = 1179817
                    ElseIf strPermissionname = "Change" Then
                        wmiAce("AccessMask") = 1245631
                    ElseIf strPermissionname = "Read and Change" Then
                        wmiAce("AccessMask") = 1245631
                    End If

                    If mSharepermission = True Then
                        wmiAce("AceType") = 0
                    Else
                        wmiAce("AceType") = 1
                    End If

                    wmiAce("AceFlags") = 3
                    wmiAce("Trustee") = wmiTrustee
                    inputParameters.Add(wmiAce)
                Next

                ' The descriptor lists every existing account whose SID could be resolved, so an
                ' existing account is dropped only when its SID cannot be found.
                Dim wmiSecurityDescriptor As New System.Management.ManagementClass("Win32_SecurityDescriptor")
                wmiSecurityDescriptor("ControlFlags") = 4
                wmiSecurityDescriptor("DACL") = inputParameters.ToArray

                Dim objectFullName As String = "\\" + strServerName + "\root\cimv2:Win32_Share.Name=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strDirectoryName)

                Dim wmiDir As New Management.ManagementObject(objectFullName)
                Dim MgtScope As New ManagementScope

                Dim connoption As New ConnectionOptions


                ' Credentials are chosen per share, so shares in other domains each use their own
                ' ConnectAsUserName and profile password.
                If String.Equals(strDomainName, Environment.UserDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    MgtScope.Path = New ManagementPath("\\" + strServerName + "\root\cimv2")
                    MgtScope.Connect()
                Else
                    connoption.Username = ConnectAsUserName

                    ADConnectionManager.GetPasswordFromProfile(ConnectAsUserName, strPassword)
                    If String.IsNullOrEmpty(strPassword) Then
                        mGlob.WriteToLog(Err.Number, "Password becomes empty for" + ConnectAsUserName, "NTFS Share Evaluator", "ApplyPermissionForExistingAccounts")
                    End If

                    connoption.Password = strPassword
                    MgtScope.Options = connoption

                    MgtScope.Path = New ManagementPath("\\" + strServerName + "\root\cimv2")
                    MgtScope.Connect()
                End If

                If MgtScope.IsConnected Then
                    wmiDir.Scope = MgtScope
                End If

                Try
                    ' Same call shape as in ApplyPermissionForExistingAccounts; a zero return
                    ' moves on to the next share.
                    intReturn = Convert.ToInt32(wmiDir.InvokeMethod("SetShareInfo", New Object() {Nothing, "", wmiSecurityDescriptor}))
                    If intReturn = 0 Then
                        Continue For
                    Else
                        If Not (_errorList.ContainsKey("Unable to assign the share permissions to the directory-" + strFullDirectoryPath)) Then
                            _errorList.Add("Unable to assign the share permissions to the directory-" + strFullDirectoryPath, True)
                        End If
                        mGlob.WriteToLog(intReturn, "Error Occured for-" & strFullDirectoryPath, "NTFS Share Evaluator", "ApplyPermissionForSelectedAccounts")
                    End If

                Catch ex As Exception
                    If Not (_errorList.ContainsKey(ex.Message + " - " + strFullDirectoryPath)) Then
                        _errorList.Add(ex.Message + " - " + strFullDirectoryPath, True)
                    End If
                    mGlob.WriteToLog(Err.Number, ex.Message & "For - " & strFullDirectoryPath, "NTFS Share Evaluator", "ApplyPermissionForSelectedAccounts")
                End Try
            Next
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFS Share Evaluator", "ApplyPermissionForSelectedAccounts")
        End Try

    End Sub

    ''' <summary>
    ''' Adds the selected accounts to each share while keeping the accounts already there.
    ''' AccountCompare merges the existing rows with the selected rows, and the merged list becomes
    ''' the whole DACL written with SetShareInfo. A missing SID is recorded in _errorList as well as
    ''' skipped; the other action methods only pass a missing SID to WriteToLog.
    ''' </summary>
    Private Sub AddNewAccounts()
        Dim strServerName As String = String.Empty
        Dim strFullDirectoryPath As String = String.Empty
        Dim mSharesPermissions As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim accountname As String = ""
        Dim strAccountDomainName As String = ""
        Dim inputParameters = New List(Of Object)
        Dim strDirectoryName As String = ""
        Dim prevAccountList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim mFilesharePermissions As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim newAccountsList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim strDomainName As String = String.Empty
        Dim ConnectAsUserName = String.Empty
        Dim strPassword As String = String.Empty
        Dim objShares As NTFSSecurityManagementSuiteCommon.ACE_Information
        Dim intMaximumusers As Integer
        Dim arrACLBinary() As Byte
        Dim srname() As String
        Dim strSid As String
        Dim objSDSub As SecurityIdentifier
        Dim intReturn As Integer
        Dim mSharepermission As Boolean
        Dim strPermissionname As String
        Try
            For Each objShares In _aceInfo
                strServerName = objShares.ServerName
                strFullDirectoryPath = objShares.SharePath
                strDirectoryName = IO.Path.GetFileName(objShares.SharePath)
                intMaximumusers = objShares.Maximumusers
                strDomainName = objShares.DomainName
                ConnectAsUserName = objShares.ConnectAsUserName

                ' The four lists are reused across shares, and AccountCompare appends to
                ' newAccountsList. Clearing them here keeps one share's accounts out of the next
                ' share's descriptor.
                prevAccountList.Clear()
                mSharesPermissions.Clear()
                newAccountsList.Clear()
                inputParameters.Clear()

                Call SharePermissionDatabase.ReadAllAccountsFromDB(strServerName, strFullDirectoryPath, prevAccountList)
                Call SharePermissionDatabase.GetSelectedAccountsFromDB(strServerName, strFullDirectoryPath, mSharesPermissions)

                ' newAccountsList receives the existing accounts, each replaced by its selected
                ' row when the same user was selected, plus the selected users that were not
                ' already present. See AccountCompare for the rules and a worked example.
                Call AccountCompare(prevAccountList, mSharesPermissions, newAccountsList)

                ' The report lists are filled from all selected rows before any SID is resolved,
                ' so a selected user whose SID later fails still appears in the report.
                For Each obj In mSharesPermissions
                    mSharepermission = obj.AllowORDeny
                    strPermissionname = obj.Permission

                    If _accountList.Contains(obj.UserName) = False Then
                        _accountList.Add(obj.UserName)
                    End If

                    If _permissionList.Contains(strPermissionname) = False Then
                        _permissionList.Add(strPermissionname)
                    End If

                    Dim accounttype As String = CStr(IIf(mSharepermission = True, "Allow", "Deny"))
                    If _accessTypeList.Contains(accounttype) = False Then
                        _accessTypeList.Add(accounttype)
                    End If

                Next

                If LblStatus.InvokeRequired Then
                    LblStatus.Invoke(New MethodInvoker(Sub() LblStatus.Text = "Adding new accounts user or group accounts in " & strFullDirectoryPath))
                Else

                    LblStatus.Text = "Adding new accounts user or group accounts in " & strFullDirectoryPath
                End If

                inputParameters.Clear()

                ' The ACE loop runs over the merged list, so existing accounts are written back,
                ' with their own or overriding values, alongside the new ones.
                For Each objs In newAccountsList
                    mSharepermission = objs.AllowORDeny
                    strPermissionname = objs.Permission
                    strSid = NTFSSecurityManagementSuiteCommon.mGlob.GetAccountSid(objs.UserName, strServerName)
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                        strSid = objs.SID
                    End If

                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                        mGlob.WriteToLog(Err.Number, "Sid value empty for " & objs.UserName, "NTFS Share Evaluator", "ApplyPermissionForSelectedAccounts")
                        ' A missing SID is stored under a per-account message, so the final status
                        ' names the account that could not be added and the share it was meant
                        ' for.
                        If Not (_errorList.ContainsKey("Unable to add the account " + objs.UserName + " to the directory " + strFullDirectoryPath)) Then
                            _errorList.Add("Unable to add the account " + objs.UserName + " to the directory " + strFullDirectoryPath, True)
                        End If
                        Continue For
                    End If

                    objSDSub = New SecurityIdentifier(strSid)
                    ReDim arrACLBinary(objSDSub.BinaryLength - 1)
                    objSDSub.GetBinaryForm(arrACLBinary, 0)

                    strAccountDomainName = objs.DomainName
                    srname = objs.UserName.Split("\"c)

                    ' For "DOM\carol" with an empty DomainName, the trustee gets Domain "DOM" and
                    ' Name "carol". A DomainName that is already present wins over the prefix.
                    If srname.Length = 2 Then
                        accountname = srname(1)
                        If mGlob.ISEmpty(strAccountDomainName) Then
                            strAccountDomainName = srname(0)
                        End If
                    Else
                        accountname = srname(0)
                    End If

                    Dim wmiTrustee As New System.Management.ManagementClass("Win32_Trustee")
                    wmiTrustee("Domain") = strAccountDomainName
                    wmiTrustee("Name") = accountname
                    wmiTrustee("SID") = arrACLBinary

                    Dim wmiAce As New System.Management.ManagementClass("Win32_Ace")
                    If strPermissionname = "Full Control" Then
                        wmiAce("AccessMask") = 2032127
                    ElseIf strPermissionname = "Read" Then
                        wmiAce("AccessMask") = 1179817
                    ElseIf strPermissionname = "Change" Then
                        wmiAce("AccessMask") = 1245631
                    ElseIf strPermissionname = "Read and Change" Then
                        wmiAce("AccessMask") = 1245631
                    End If

                    If mSharepermission = True Then
                        wmiAce("AceType") = 0
                    Else
                        wmiAce("AceType") = 1
                    End If

                    wmiAce("AceFlags") = 3
                    wmiAce("Trustee") = wmiTrustee
                    inputParameters.Add(wmiAce)
                Next

                Dim wmiSecurityDescriptor As New System.Management.ManagementClass("Win32_SecurityDescriptor")
                wmiSecurityDescriptor("ControlFlags") = 4
                wmiSecurityDescriptor("DACL") = inputParameters.ToArray

                Dim objectFullName As String = "\\" + strServerName + "\root\cimv2:Win32_Share.Name=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strDirectoryName)

                Dim wmiDir As New Management.ManagementObject(objectFullName)
                Dim MgtScope As New ManagementScope

                Dim connoption As New ConnectionOptions
                If String.Equals(strDomainName, Environment.UserDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    MgtScope.Path = New ManagementPath("\\" + strServerName + "\root\cimv2")
                    MgtScope.Connect()
                Else
                    connoption.Username = ConnectAsUserName

                    ADConnectionManager.GetPasswordFromProfile(ConnectAsUserName, strPassword)
                    If String.IsNullOrEmpty(strPassword) Then
                        mGlob.WriteToLog(Err.Number, "Password becomes empty for" + ConnectAsUserName, "NTFS Share Evaluator", "AddNewAccounts")
                    End If
                    connoption.Password = strPassword
                    MgtScope.Options = connoption

                    MgtScope.Path = New ManagementPath("\\" + strServerName + "\root\cimv2")
                    MgtScope.Connect()
                End If

                If MgtScope.IsConnected Then
                    wmiDir.Scope = MgtScope
                End If

                Try
                    ' Same SetShareInfo call as the other actions, with the merged DACL; a zero
                    ' return moves on to the next share.
                    intReturn = Convert.ToInt32(wmiDir.InvokeMethod("SetShareInfo", New Object() {Nothing, "", wmiSecurityDescriptor}))
                    If intReturn = 0 Then
                        Continue For
                    Else
                        If Not (_errorList.ContainsKey("Unable to assign the share permissions to the directory-" + strFullDirectoryPath)) Then
                            _errorList.Add("Unable to assign the share permissions to the directory-" + strFullDirectoryPath, True)
                        End If
                        mGlob.WriteToLog(intReturn, "Error Occured for-" & strFullDirectoryPath, "NTFS Share Evaluator", "AddNewAccounts")
                    End If

                Catch ex As Exception
                    If Not (_errorList.ContainsKey(ex.Message + " - " + strFullDirectoryPath)) Then
                        _errorList.Add(ex.Message + " - " + strFullDirectoryPath, True)
                    End If
                    mGlob.WriteToLog(Err.Number, ex.Message & "For - " & strFullDirectoryPath, "NTFS Share Evaluator", "ApplyPermissionForExistingAccounts")
                End Try
            Next
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFS Share Evaluator", "AddNewAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the merged account list for AddNewAccounts. The first pass keys every existing user
    ''' name, lowercased, as "All". The second pass keys every selected name not yet present as
    ''' "New". Both branches of each inner If add the same key, so the only thing that matters is
    ''' whether the inner list has at least one element. With an empty selected list, no "All" keys
    ''' are made. With an empty existing list, no "New" keys are made.
    ''' </summary>
    Private Sub AccountCompare(existingACList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information), selectedAcList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information), ByRef newAcList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information))

        Dim newElements As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        ' Maps a lowercased user name to "All" (already on the share) or "New" (only selected).
        ' The ContainsKey checks make each name appear once.
        Dim newAccountslist As New Dictionary(Of String, String)
        Dim existingAccountslist As List(Of Dictionary(Of String, String)) = New List(Of Dictionary(Of String, String))

        Try

            For Each objs In existingACList
                For Each obj In selectedAcList
                    If String.Equals(objs.UserName, obj.UserName, StringComparison.InvariantCultureIgnoreCase) Then
                        If newAccountslist.ContainsKey(LCase(objs.UserName)) = False Then
                            newAccountslist.Add(LCase(objs.UserName), "All")
                        End If
                    Else
                        If newAccountslist.ContainsKey(LCase(objs.UserName)) = False Then
                            newAccountslist.Add(LCase(objs.UserName), "All")
                        End If
                    End If
                Next
            Next

            For Each objs In selectedAcList
                For Each obj In existingACList
                    If String.Equals(objs.UserName, obj.UserName, StringComparison.InvariantCultureIgnoreCase) Then
                        If newAccountslist.ContainsKey(LCase(objs.UserName)) = False Then
                            newAccountslist.Add(LCase(objs.UserName), "New")
                        End If
                    Else
                        If newAccountslist.ContainsKey(LCase(objs.UserName)) = False Then
                            newAccountslist.Add(LCase(objs.UserName), "New")
                        End If
                    End If
                Next
            Next


            ' Example: existing (DOM\A, Read, Allow) and (DOM\B, Full Control, Allow); selected
            ' (dom\b, Change, Deny) and (DOM\C, Read, Allow). The keys are dom\a All, dom\b All
            ' and dom\c New. The output holds DOM\A's existing row, dom\b's selected row (Change,
            ' Deny) and DOM\C's selected row, in the dictionary's enumeration order.
            For Each obj In newAccountslist
                Select Case obj.Value
                    Case "All"

                        ' For an "All" key, each existing row with that name adds one entry: the
                        ' first selected row for the same name if there is one, otherwise the
                        ' existing row itself. Two existing rows for one user therefore add two
                        ' entries.
                        For Each objs In existingACList
                            If String.Equals(obj.Key, objs.UserName, StringComparison.InvariantCultureIgnoreCase) Then
                                Dim sharepermlist = selectedAcList.Where(Function(state) (String.Equals(state.UserName, obj.Key, StringComparison.InvariantCultureIgnoreCase))).ToList
                                If sharepermlist.Count > 0 Then
                                    If IsNothing(sharepermlist(0)) = False Then
                                        newAcList.Add(sharepermlist(0))
                                    End If
                                Else
                                    newAcList.Add(objs)
                                End If
                            End If
                        Next

                    ' For a "New" key, every selected row with that name is added, so a user
                    ' selected twice gives two ACEs.
                    Case "New"

                        For Each objs In selectedAcList
                            If String.Equals(obj.Key, objs.UserName, StringComparison.InvariantCultureIgnoreCase) Then
                                newAcList.Add(objs)
                            End If
                        Next
                End Select

            Next

        Catch exp As Exception
            ' An exception leaves newAcList holding whatever was added so far, and AddNewAccounts
            ' still writes that partial list as the share's DACL.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, exp.Message, "NTFS Share Evaluator", "GetAccountsForRemoveExistingPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Removes from each share the accounts whose current entry matches a removal row on user,
    ''' permission and allow/deny, then writes the remaining accounts back as the DACL. The current
    ''' accounts come from ReadAllAccountsFromDB and the removal rows from GetRemoveAccountsFromDB.
    ''' AccountMatch keeps the existing rows that have no exact match.
    ''' </summary>
    Private Sub RemoveAccountForExistingPermissions()
        Dim strServerName As String = String.Empty
        Dim strFullDirectoryPath As String = String.Empty
        Dim mSharesPermissions As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim accountname As String = ""
        Dim strAccountDomainName As String = ""
        Dim inputParameters = New List(Of Object)
        Dim strDirectoryName As String = ""
        Dim existingACList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim removedAccountsList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim strDomainName As String = String.Empty
        Dim ConnectAsUserName = String.Empty
        Dim strPassword As String = String.Empty
        Dim objShares As NTFSSecurityManagementSuiteCommon.ACE_Information
        Dim intMaximumusers As Integer
        Dim arrACLBinary() As Byte
        Dim srname() As String
        Dim strSid As String
        Dim objSDSub As SecurityIdentifier
        Dim intReturn As Integer
        Dim mSharepermission As Boolean
        Dim strPermissionname As String
        Try

            For Each objShares In _aceInfo
                existingACList.Clear()
                mSharesPermissions.Clear()
                removedAccountsList.Clear()
                inputParameters.Clear()

                strServerName = objShares.ServerName
                strFullDirectoryPath = objShares.SharePath
                strDirectoryName = IO.Path.GetFileName(objShares.SharePath)
                intMaximumusers = objShares.Maximumusers
                strDomainName = objShares.DomainName
                ConnectAsUserName = objShares.ConnectAsUserName

                'Retrieve Existing ACL from Database based on ServerName and StrDirectoryRootPath
                Call SharePermissionDatabase.ReadAllAccountsFromDB(strServerName, strFullDirectoryPath, existingACList)
                'Get the selected user list from Database based on ServerName and StrDirectoryRootPath and Action Performed
                Call SharePermissionDatabase.GetRemoveAccountsFromDB(strServerName, strFullDirectoryPath, mSharesPermissions)

                inputParameters.Clear()

                If mSharesPermissions.Count() > 0 Then
                    ' The report lists take the removal rows' own permission and allow/deny
                    ' values.
                    For Each objs In mSharesPermissions
                        If _accountList.Contains(objs.UserName) = False Then
                            _accountList.Add(objs.UserName)
                        End If

                        If _permissionList.Contains(objs.Permission) = False Then
                            _permissionList.Add(objs.Permission)
                        End If

                        Dim accounttype As String = CStr(IIf(objs.AllowORDeny = True, "Allow", "Deny"))
                        If _accessTypeList.Contains(accounttype) = False Then
                            _accessTypeList.Add(accounttype)
                        End If
                    Next
                End If

                ' Runs on the worker thread, so the label text is set through Invoke.
                If LblStatus.InvokeRequired Then
                    LblStatus.Invoke(New MethodInvoker(Sub() LblStatus.Text = "Removing user or group accounts in " & strFullDirectoryPath))
                Else

                    LblStatus.Text = "Removing user or group accounts in " & strFullDirectoryPath
                End If

                ' And evaluates both counts. With either list empty, nothing is compared, the
                ' share path goes to WriteToLog and removedAccountsList stays empty, which skips
                ' the WMI call below. Despite its name, removedAccountsList receives the existing
                ' rows to keep.
                If existingACList.Count > 0 And mSharesPermissions.Count > 0 Then
                    Call AccountMatch(existingACList, mSharesPermissions, removedAccountsList)

                Else
                    mGlob.WriteToLog(Err.Number, "error occured for-" & strFullDirectoryPath, "NTFS Share Evaluator", "RemoveAccountForExistingPermissions-account")
                End If

                ' When every existing row matched, no row remains, so this test is False and the
                ' share gets no SetShareInfo call; its permissions stay as they were.
                If removedAccountsList.Count > 0 Then

                    ' Each kept row becomes an ACE with its existing permission and allow/deny
                    ' value, so the DACL is the share's current list minus the matched accounts.
                    For Each objs In removedAccountsList

                        strPermissionname = objs.Permission
                        mSharepermission = objs.AllowORDeny

                        strSid = NTFSSecurityManagementSuiteCommon.mGlob.GetAccountSid(objs.UserName, strServerName)
                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                            strSid = objs.SID
                        End If

                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                            mGlob.WriteToLog(Err.Number, "Sid value empty for " & objs.UserName, "NTFS Share Evaluator", "RemoveAccountForExistingPermissions")
                            Continue For
                        End If

                        objSDSub = New SecurityIdentifier(strSid)
                        ReDim arrACLBinary(objSDSub.BinaryLength - 1)
                        objSDSub.GetBinaryForm(arrACLBinary, 0)

                        strAccountDomainName = objs.DomainName
                        srname = objs.UserName.Split("\"c)
                        If srname.Length = 2 Then
                            accountname = srname(1)
                        Else
                            accountname = srname(0)
                        End If


                        Dim wmiTrustee As New System.Management.ManagementClass("Win32_Trustee")
                        wmiTrustee("Domain") = strAccountDomainName
                        wmiTrustee("Name") = accountname
                        wmiTrustee("SID") = arrACLBinary


                        Dim wmiAce As New System.Management.ManagementClass("Win32_Ace")
                        If strPermissionname = "Full Control" Then
                            wmiAce("AccessMask") = 2032127
                        ElseIf strPermissionname = "Read" Then
                            wmiAce("AccessMask") = 1179817
                        ElseIf strPermissionname = "Change" Then
                            wmiAce("AccessMask") = 1245631
                        ElseIf strPermissionname = "Read and Change" Then
                            wmiAce("AccessMask") = 1245631
                        End If

                        If mSharepermission = True Then
                            wmiAce("AceType") = 0
                        Else
                            wmiAce("AceType") = 1
                        End If

                        wmiAce("AceFlags") = 3
                        wmiAce("Trustee") = wmiTrustee
                        inputParameters.Add(wmiAce)
                    Next

                    Dim wmiSecurityDescriptor As New System.Management.ManagementClass("Win32_SecurityDescriptor")
                    wmiSecurityDescriptor("ControlFlags") = 4
                    wmiSecurityDescriptor("DACL") = inputParameters.ToArray

                    Dim objectFullName As String = "\\" + strServerName + "\root\cimv2:Win32_Share.Name=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strDirectoryName)

                    Dim wmiDir As New Management.ManagementObject(objectFullName)
                    Dim MgtScope As New ManagementScope

                    Dim connoption As New ConnectionOptions

                    If String.Equals(strDomainName, Environment.UserDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                        MgtScope.Path = New ManagementPath("\\" + strServerName + "\root\cimv2")
                        MgtScope.Connect()
                    Else
                        connoption.Username = ConnectAsUserName

                        ADConnectionManager.GetPasswordFromProfile(ConnectAsUserName, strPassword)
                        If String.IsNullOrEmpty(strPassword) Then
                            mGlob.WriteToLog(Err.Number, "Password becomes empty for" + ConnectAsUserName, "NTFS Share Evaluator", "ApplyPermissionForExistingAccounts")
                        End If

                        connoption.Password = strPassword
                        MgtScope.Options = connoption

                        MgtScope.Path = New ManagementPath("\\" + strServerName + "\root\cimv2")
                        MgtScope.Connect()
                    End If

                    If MgtScope.IsConnected Then
                        wmiDir.Scope = MgtScope
                    End If

                    Try
                        intReturn = Convert.ToInt32(wmiDir.InvokeMethod("SetShareInfo", New Object() {Nothing, "", wmiSecurityDescriptor}))
                        If intReturn = 0 Then
                            ' The ACE loop has already ended, so this Continue For targets the
                            ' share loop.
                            Continue For
                        Else
                            If Not (_errorList.ContainsKey("Unable to assign the share permissions to the directory-" + strFullDirectoryPath)) Then
                                _errorList.Add("Unable to assign the share permissions to the directory-" + strFullDirectoryPath, True)
                            End If
                            mGlob.WriteToLog(intReturn, "Error Occured for-" & strFullDirectoryPath, "NTFS Share Evaluator", "RemoveAccountForExistingPermissions")
                        End If

                    Catch ex As Exception
                        If Not (_errorList.ContainsKey(ex.Message + " - " + strFullDirectoryPath)) Then
                            _errorList.Add(ex.Message + " - " + strFullDirectoryPath, True)
                        End If
                        mGlob.WriteToLog(Err.Number, ex.Message, "NTFS Share Evaluator", "RemoveAccountForExistingPermissions")
                    End Try
                End If
            Next

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFS Share Evaluator", "RemoveAccountForExistingPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the existing rows that no selected row matches exactly. A match needs the same user
    ''' name, permission name and allow/deny value, all compared ignoring case, with "Change"
    ''' treated as "Read and Change" on both sides. Example: existing (DOM\x, Change, Allow) and
    ''' (DOM\y, Read, Allow), with selected (dom\x, Read and Change, Allow), make x match, so only y
    ''' is added to newAcList. A selected (dom\y, Read, Deny) would not match y, because the
    ''' allow/deny value differs.
    ''' </summary>
    Private Sub AccountMatch(existingACList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information), selectedACList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information), ByRef newAcList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information))
        Dim shareperm As New List(Of NTFSSecurityManagementSuiteCommon.ACE_Information)
        Dim existingChange As String
        Dim existingAccount As String
        Dim existingPermission As String
        Dim selectedPermission As String
        Try

            'Check permission of accounts whose  names are existing in selected user list
            For Each objs In existingACList
                For Each obj In selectedACList
                    ' existingChange and selectedPermission come from the existing row (objs),
                    ' while existingAccount and existingPermission come from the selected row
                    ' (obj). Each comparison below pairs one value from each side, so the result
                    ' is symmetric.
                    existingChange = CStr(IIf(objs.AllowORDeny = True, "Allow", "Deny"))
                    existingAccount = CStr(IIf(obj.AllowORDeny = True, "Allow", "Deny"))
                    existingPermission = obj.Permission
                    selectedPermission = objs.Permission

                    'To handle change and read and change issue
                    If String.Equals("Change", existingPermission, StringComparison.InvariantCultureIgnoreCase) Then
                        existingPermission = "Read and Change"
                    End If
                    If String.Equals("Change", selectedPermission, StringComparison.InvariantCultureIgnoreCase) Then
                        selectedPermission = "Read and Change"
                    End If

                    ' And, not AndAlso, so all three comparisons always run; none of them has side
                    ' effects.
                    If String.Equals(obj.UserName, objs.UserName, StringComparison.InvariantCultureIgnoreCase) And String.Equals(existingPermission, selectedPermission, StringComparison.InvariantCultureIgnoreCase) And String.Equals(existingChange, existingAccount, StringComparison.InvariantCultureIgnoreCase) Then
                        shareperm.Add(obj)
                    End If
                Next

                ' shareperm counts matches only for the current existing row, so it is cleared
                ' after each one. A row with any match is dropped.
                If shareperm.Count = 0 Then
                    newAcList.Add(objs)
                End If
                shareperm.Clear()
            Next

        Catch exp As Exception
            ' On an exception, the caller uses the partial keep-list as the new DACL.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, exp.Message, "NTFS Share Evaluator", "GetAccountsForRemoveExistingPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the existing rows whose user name appears in no selected row, ignoring case;
    ''' permission and allow/deny are not compared. Example: existing DOM\a, DOM\b and DOM\c, with
    ''' selected dom\b, give newAcList DOM\a and DOM\c.
    ''' </summary>
    Private Sub AccountCompareForRemove(existingACList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information), selectedACList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information), ByRef newAcList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information))
        Dim shareperm As New List(Of NTFSSecurityManagementSuiteCommon.ACE_Information)
        Try
            For Each objs In existingACList

                For Each obj In selectedACList
                    If String.Equals(obj.UserName, objs.UserName, StringComparison.InvariantCultureIgnoreCase) Then
                        shareperm.Add(obj)
                    End If
                Next

                If shareperm.Count = 0 Then
                    newAcList.Add(objs)
                End If
                shareperm.Clear()
            Next
        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, exp.Message, "NTFS Share Evaluator", "GetAccountsForRemoveExistingPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the named accounts from each share, whatever their permission, and writes the rest
    ''' back. The existing rows come from ReadAllAccountsFromDB and the names to remove from
    ''' GetRemoveAccountsFromDB. AccountCompareForRemove keeps the existing rows with no matching
    ''' name. A share that lacks either list, or that would be left with no accounts, gets no
    ''' SetShareInfo call.
    ''' </summary>
    Private Sub RemoveAccountForSelectedPermissions()
        Dim strServerName As String = String.Empty
        Dim strFullDirectoryPath As String = String.Empty
        Dim mSharesPermissions As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim accountname As String = ""
        Dim strAccountDomainName As String = ""
        Dim inputParameters = New List(Of Object)
        Dim strDirectoryName As String = ""
        Dim existingACList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim removedAccountsList As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim strDomainName As String = String.Empty
        Dim ConnectAsUserName = String.Empty
        Dim strPassword As String = String.Empty
        Dim objShares As NTFSSecurityManagementSuiteCommon.ACE_Information
        Dim intMaximumusers As Integer
        Dim arrACLBinary() As Byte
        Dim srname() As String
        Dim strSid As String
        Dim objSDSub As SecurityIdentifier
        Dim intReturn As Integer
        Dim mSharepermission As Boolean
        Dim strPermissionname As String
        Try

            For Each objShares In _aceInfo
                existingACList.Clear()
                mSharesPermissions.Clear()
                removedAccountsList.Clear()
                inputParameters.Clear()

                strServerName = objShares.ServerName
                strFullDirectoryPath = objShares.SharePath
                intMaximumusers = objShares.Maximumusers
                strDirectoryName = IO.Path.GetFileName(objShares.SharePath)
                strDomainName = objShares.DomainName
                ConnectAsUserName = objShares.ConnectAsUserName
                'Retrieve Existing ACL from Database based on ServerName and StrDirectoryRootPath
                Call SharePermissionDatabase.ReadAllAccountsFromDB(strServerName, strFullDirectoryPath, existingACList)
                'Get the selected user list from Database based on ServerName and StrDirectoryRootPath and Action Performed
                Call SharePermissionDatabase.GetRemoveAccountsFromDB(strServerName, strFullDirectoryPath, mSharesPermissions)

                inputParameters.Clear()

                If mSharesPermissions.Count() > 0 Then
                    For Each objs In mSharesPermissions
                        If _accountList.Contains(objs.UserName) = False Then
                            _accountList.Add(objs.UserName)
                        End If

                        Try
                            ' Each removal row is updated in place with the permission and
                            ' allow/deny value of the matching existing account, so the report
                            ' shows what was on the share rather than what the removal row held.
                            ' Any exception in this lookup is ignored, and the row keeps its own
                            ' values.
                            Dim sharepermlist = existingACList.Where(Function(shareperm) (String.Equals(shareperm.UserName, objs.UserName, StringComparison.InvariantCultureIgnoreCase))).ToList

                            If sharepermlist.Count > 0 Then
                                objs.Permission = sharepermlist(0).Permission
                                objs.AllowORDeny = sharepermlist(0).AllowORDeny
                            End If
                        Catch exp As Exception
                        End Try

                        If _permissionList.Contains(objs.Permission) = False Then
                            _permissionList.Add(objs.Permission)
                        End If

                        Dim accounttype As String = CStr(IIf(objs.AllowORDeny = True, "Allow", "Deny"))
                        If _accessTypeList.Contains(accounttype) = False Then
                            _accessTypeList.Add(accounttype)
                        End If

                    Next
                End If

                If LblStatus.InvokeRequired Then
                    LblStatus.Invoke(New MethodInvoker(Sub() LblStatus.Text = "Removing user or group accounts in " & strFullDirectoryPath))
                Else
                    LblStatus.Text = "Removing user or group accounts in " & strFullDirectoryPath
                End If

                ' With either list empty, nothing is compared and removedAccountsList stays empty,
                ' which skips the WMI call for this share.
                If existingACList.Count > 0 And mSharesPermissions.Count > 0 Then

                    Call AccountCompareForRemove(existingACList, mSharesPermissions, removedAccountsList)

                Else
                    mGlob.WriteToLog(Err.Number, "error occured for-" & strFullDirectoryPath, "NTFS Share Evaluator", "RemoveSpecificAccounts-account")
                End If

                If removedAccountsList.Count > 0 Then

                    ' The kept rows keep their existing permission and allow/deny value, so only
                    ' the named accounts disappear from the DACL.
                    For Each objs In removedAccountsList

                        strPermissionname = objs.Permission
                        mSharepermission = objs.AllowORDeny

                        strSid = NTFSSecurityManagementSuiteCommon.mGlob.GetAccountSid(objs.UserName, strServerName)
                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                            strSid = objs.SID
                        End If

                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                            mGlob.WriteToLog(Err.Number, "Sid value empty for " & objs.UserName, "NTFS Share Evaluator", "ApplyPermissionForSelectedAccounts")
                            Continue For
                        End If

                        objSDSub = New SecurityIdentifier(strSid)
                        ReDim arrACLBinary(objSDSub.BinaryLength - 1)
                        objSDSub.GetBinaryForm(arrACLBinary, 0)

                        strAccountDomainName = objs.DomainName
                        srname = objs.UserName.Split("\"c)
                        If srname.Length = 2 Then
                            accountname = srname(1)
                        Else
                            accountname = srname(0)
                        End If


                        Dim wmiTrustee As New System.Management.ManagementClass("Win32_Trustee")
                        wmiTrustee("Domain") = strAccountDomainName
                        wmiTrustee("Name") = accountname
                        wmiTrustee("SID") = arrACLBinary

                        Dim wmiAce As New System.Management.ManagementClass("Win32_Ace")
                        If strPermissionname = "Full Control" Then
                            wmiAce("AccessMask") = 2032127
                        ElseIf strPermissionname = "Read" Then
                            wmiAce("AccessMask") = 1179817
                        ElseIf strPermissionname = "Change" Then
                            wmiAce("AccessMask") = 1245631
                        ElseIf strPermissionname = "Read and Change" Then
                            wmiAce("AccessMask") = 1245631
                        End If

                        If mSharepermission = True Then
                            wmiAce("AceType") = 0
                        Else
                            wmiAce("AceType") = 1
                        End If

                        wmiAce("AceFlags") = 3
                        wmiAce("Trustee") = wmiTrustee
                        inputParameters.Add(wmiAce)
                    Next

                    Dim wmiSecurityDescriptor As New System.Management.ManagementClass("Win32_SecurityDescriptor")
                    wmiSecurityDescriptor("ControlFlags") = 4
                    wmiSecurityDescriptor("DACL") = inputParameters.ToArray

                    Dim objectFullName As String = "\\" + strServerName + "\root\cimv2:Win32_Share.Name=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strDirectoryName)

                    Dim wmiDir As New Management.ManagementObject(objectFullName)
                    Dim MgtScope As New ManagementScope

                    Dim connoption As New ConnectionOptions

                    If String.Equals(strDomainName, Environment.UserDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                        MgtScope.Path = New ManagementPath("\\" + strServerName + "\root\cimv2")
                        MgtScope.Connect()
                    Else

                        connoption.Username = ConnectAsUserName

                        ADConnectionManager.GetPasswordFromProfile(ConnectAsUserName, strPassword)
                        If String.IsNullOrEmpty(strPassword) Then
                            mGlob.WriteToLog(Err.Number, "Password becomes empty for" + ConnectAsUserName, "NTFS Share Evaluator", "ApplyPermissionForExistingAccounts")
                        End If

                        connoption.Password = strPassword
                        MgtScope.Options = connoption

                        MgtScope.Path = New ManagementPath("\\" + strServerName + "\root\cimv2")
                        MgtScope.Connect()
                    End If

                    If MgtScope.IsConnected Then
                        wmiDir.Scope = MgtScope
                    End If

                    Try
                        ' Same SetShareInfo call as the other actions; a zero return moves on to
                        ' the next share.
                        intReturn = Convert.ToInt32(wmiDir.InvokeMethod("SetShareInfo", New Object() {Nothing, "", wmiSecurityDescriptor}))
                        If intReturn = 0 Then
                            Continue For
                        Else
                            If Not (_errorList.ContainsKey("Unable to assign the share permissions to the directory-" + strFullDirectoryPath)) Then
                                _errorList.Add("Unable to assign the share permissions to the directory-" + strFullDirectoryPath, True)
                            End If
                            mGlob.WriteToLog(intReturn, "Error Occured for-" & strFullDirectoryPath, "NTFS Share Evaluator", "RemoveSpecificAccounts")
                        End If

                    Catch ex As Exception
                        If Not (_errorList.ContainsKey(ex.Message + " - " + strFullDirectoryPath)) Then
                            _errorList.Add(ex.Message + " - " + strFullDirectoryPath, True)
                        End If
                        mGlob.WriteToLog(Err.Number, ex.Message + "For - " + strFullDirectoryPath, "NTFS Share Evaluator", "RemoveSpecificAccounts")
                    End Try
                End If
            Next

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFS Share Evaluator", "RemoveSpecificAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each share's DACL with a single allow ACE for Everyone with the Read mask, or with
    ''' an empty DACL when the Everyone SID cannot be resolved on that server. Unlike the other
    ''' actions, it reads no account rows and adds nothing to the report lists. It also neither sets
    ''' a scope nor connects with alternate credentials, so the call uses the default connection for
    ''' the server in the object path.
    ''' </summary>
    Private Sub RemoveAllAccounts()

        Dim strServerName As String = String.Empty
        Dim strFullDirectoryPath As String = String.Empty
        Dim strDirectoryName As String = ""
        Dim mSharesPermissions As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information) = New List(Of ACE_Information)
        Dim strBinarySD As String = ""
        Dim accountname As String = ""
        Dim strDomainName As String = ""
        Dim inputParameters = New List(Of Object)
        Dim objShares As NTFSSecurityManagementSuiteCommon.ACE_Information
        Dim arrACLBinary() As Byte
        Dim strSid As String
        Dim objSDSub As SecurityIdentifier
        Dim intReturn As Integer
        Try

            For Each objShares In _aceInfo
                inputParameters.Clear()

                strServerName = objShares.ServerName
                strFullDirectoryPath = objShares.SharePath
                strDirectoryName = IO.Path.GetFileName(objShares.SharePath)

                If LblStatus.InvokeRequired Then
                    LblStatus.Invoke(New MethodInvoker(Sub() LblStatus.Text = "Removing user or group accounts in " & strFullDirectoryPath))
                Else
                    LblStatus.Text = "Removing user or group accounts in " & strFullDirectoryPath
                End If

                ' The SID is looked up by the name "Everyone" on the share's server. There is no
                ' stored fallback here.
                strSid = NTFSSecurityManagementSuiteCommon.mGlob.GetAccountSid("Everyone", strServerName)
                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strSid) Then
                    mGlob.WriteToLog(Err.Number, "Sid value empty for Everyone", "NTFS Share Evaluator", "RemoveAllAccounts")
                Else
                    objSDSub = New SecurityIdentifier(strSid)
                    ReDim arrACLBinary(objSDSub.BinaryLength - 1)
                    objSDSub.GetBinaryForm(arrACLBinary, 0)

                    ' The Everyone trustee is sent with an empty domain; the SID bytes identify
                    ' it.
                    strDomainName = ""

                    Dim wmiTrustee As New System.Management.ManagementClass("Win32_Trustee")
                    wmiTrustee("Domain") = strDomainName
                    wmiTrustee("Name") = "Everyone"
                    wmiTrustee("SID") = arrACLBinary

                    Dim wmiAce As New System.Management.ManagementClass("Win32_Ace")
                    ' This is the same value the other methods map from "Read".
                    wmiAce("AccessMask") = 1179817  ' Read
                    wmiAce("AceType") = 0
                    wmiAce("AceFlags") = 3
                    wmiAce("Trustee") = wmiTrustee
                    inputParameters.Add(wmiAce)
                End If

                Dim wmiSecurityDescriptor As New System.Management.ManagementClass("Win32_SecurityDescriptor")
                wmiSecurityDescriptor("ControlFlags") = 4
                ' If the lookup failed, the DACL array is empty and the descriptor is still sent.
                wmiSecurityDescriptor("DACL") = inputParameters.ToArray

                Dim objectFullName As String = "\\" + strServerName + "\root\cimv2:Win32_Share.Name=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strDirectoryName)

                Dim wmiDir As New Management.ManagementObject(objectFullName)
                ' Int32.MaxValue is passed as MaximumAllowed, where the other methods pass
                ' Nothing. This call has no Try of its own, so an exception ends the remaining
                ' shares through the outer Catch without adding to _errorList.
                intReturn = Convert.ToInt32(wmiDir.InvokeMethod("SetShareInfo", New Object() {Int32.MaxValue, "", wmiSecurityDescriptor}))
                If intReturn <> 0 Then
                    ' Errors here use the key "Error Occured for-" plus the path, a different
                    ' message from the one the other actions use.
                    If Not (_errorList.ContainsKey("Error Occured for-" & strFullDirectoryPath)) Then
                        _errorList.Add("Error Occured for-" & strFullDirectoryPath, True)
                    End If
                    mGlob.WriteToLog(intReturn, "Error Occured for-" & strFullDirectoryPath, "NTFS Share Evaluator", "RemoveAllAccounts")
                End If

            Next

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFS Share Evaluator", "RemoveAllAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Collect has its own Catch and Finally, so this Catch sees only
    ''' exceptions that escape them.
    ''' </summary>
    Private Sub objbgworker_Dowork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles objbgworker.DoWork
        Try
            Call Collect()
        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, exp.Message, NTFSSecurityManagementSuiteCommon.mGlob.gstrModuleName, "objbgworker_Dowork")
        End Try
    End Sub

    ''' <summary>
    ''' Resets the shared report state, runs the one action named by ActionPerformed, then produces
    ''' the permission log and the task status from what that action gathered. The string
    ''' comparisons are exact and case-sensitive. A value matching none of the six leaves mFooter
    ''' empty and runs no action, but the log and status report are still produced, with status
    ''' True.
    ''' </summary>
    Private Sub Collect()
        Try
            If LblStatus.InvokeRequired Then
                LblStatus.Invoke(New MethodInvoker(Sub() LblStatus.Text = "Collecting data..."))
            Else
                LblStatus.Text = "Collecting data..."
            End If

            ' Creating the lists here, before the dispatch, is required: the action methods call
            ' Contains and Add on them without checking for Nothing, and only this method creates
            ' them.
            _permissionList = New List(Of String)
            _accountList = New List(Of String)
            _accessTypeList = New List(Of String)
            _errorList = New Dictionary(Of String, Boolean)
            Dim mFooter As New List(Of String)
            If SharePermissionDatabase.ActionPerformed = "Apply Permission For Existing Accounts" Then
                mFooter.Add("Apply above access permissions to all existing accounts in share(s)")
                ApplyPermissionForExistingAccounts()
            ElseIf SharePermissionDatabase.ActionPerformed = "Apply Permission For Selected Accounts" Then
                mFooter.Add("Select specific users of the share(s) and apply the access permissions above")
                ApplyPermissionForSelectedAccounts()
            ElseIf SharePermissionDatabase.ActionPerformed = "Add New Accounts" Then
                mFooter.Add("Add new accounts to the share(s) with the above access permissions")
                AddNewAccounts()
            ElseIf SharePermissionDatabase.ActionPerformed = "Remove Account For Existing Permissions" Then
                mFooter.Add("Remove accounts having the above access permissions")
                RemoveAccountForExistingPermissions()
            ElseIf SharePermissionDatabase.ActionPerformed = "Remove Specific Accounts" Then
                mFooter.Add("Remove specific accounts from the share(s)")
                RemoveAccountForSelectedPermissions()
            ElseIf SharePermissionDatabase.ActionPerformed = "Remove All Accounts" Then
                mFooter.Add("Remove all existing accounts from the share(s)")
                RemoveAllAccounts()
            End If

            Dim strerrormessage As List(Of String) = New List(Of String)

            Dim strPermission As String
            ' Only the first access type collected is passed on, so if an action saw both Allow
            ' and Deny rows, the one met first is reported. With no rows, an empty string is
            ' passed.
            If _accessTypeList.Count > 0 Then
                strPermission = _accessTypeList(0).ToString
            Else
                strPermission = ""
            End If

            ' Passes _aceInfo, the account list, the permission list and the footer describing the
            ' action to ManageSharePermissionlognew, together with the single access-type string.
            mGlob.ManageSharePermissionlognew("<Manage Share Permission>", _aceInfo, _accountList, _permissionList, strPermission, "", "", mFooter)

            Dim status As Boolean = True

            ' Any True entry makes status False and adds its key to the message list. The action
            ' methods add only True, so a non-empty _errorList always gives a failure.
            For Each kvp As KeyValuePair(Of String, Boolean) In _errorList
                Dim value As Boolean = kvp.Value
                If value = True Then
                    status = False
                    strerrormessage.Add(kvp.Key)
                End If
            Next

            ' Called once per run, after the action. Failures that only reached WriteToLog do not
            ' affect the status passed here.
            mGlob.TaskStatusReport(status, strerrormessage)
        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, exp.Message, "NTFS Share Evaluator", "Collect")

        Finally
            ' Close runs in Finally, on the form's own thread, so that the dialog, which has no
            ' control box, also closes after an exception.
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
        End Try

    End Sub

End Class
End Namespace
