' Removes the explicit access rules of the accounts in SelectedReplaceAccounts from one file or
' directory, and revokes central access policies from the paths in SharedFolderList. Each removal
' method reads the ACL, records whether its rules are protected, resolves each account to a SID
' string with GetSidValue, hands matching explicit rules to ReplaceAClEntriesinFiles or
' ReplaceAClEntries, and then calls CheckandAllowInheritance with the recorded flag if anything
' changed or failed in the rule loop. The Root variants reject accounts whose rules are inherited
' and hand over one rule per pass, while the others hand over every explicit rule. Caught
' exceptions clear IsErrorFreeStatus, add a message to ErrorDescription unless it is already
' there, and go to WriteToLog. All methods share the class fields below, and every call overwrites
' them.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class PermissionManager

#Region "Variables"

    ''' <summary>
    ''' Created once per PermissionManager instance. RevokeSpecifiedCAP uses its
    ''' GetAppliedCAPonFolders to read the policy name applied to a path.
    ''' </summary>
    Private GetDAC As DynamicAccessControl.GetDAC = New DynamicAccessControl.GetDAC

    ''' <summary>
    ''' Set False when a removal starts and True after any replace call or any error caught in the
    ''' rule loop. It decides whether CheckandAllowInheritance runs at the end.
    ''' </summary>
    Private ACLchanged As Boolean
    ''' <summary>
    ''' Holds the opposite of AreAccessRulesProtected: True while the ACL still inherits from its
    ''' parent, False when it is protected. It is captured before any change, so
    ''' CheckandAllowInheritance receives the state the object had on entry.
    ''' </summary>
    Private IsInheritanceDisabled As Boolean

    ''' <summary>
    ''' Directory descriptor read with only the Access section. The directory loops enumerate it and
    ''' pass it to ReplaceAClEntries.
    ''' </summary>
    Private DirectorycurrentACL As DirectorySecurity
    ''' <summary>
    ''' File descriptor read with only the Access section. The file loops enumerate it and pass it
    ''' to ReplaceAClEntriesinFiles.
    ''' </summary>
    Private FilecurrentACL As FileSecurity

    ''' <summary>
    ''' Serves as the loop variable of the explicit-rule loops, so after a loop it still refers to
    ''' the last rule visited.
    ''' </summary>
    Private currentAccessrule As FileSystemAccessRule

    ''' <summary>
    ''' These five fields copy the rule under inspection at the top of each inner iteration. In
    ''' these methods only CurrentFileSystemRight is passed on, to the replace calls.
    ''' </summary>
    Private CurrentFileSystemAccessType As AccessControlType
    Private CurrentFileSystemInheritanceFlags As InheritanceFlags
    Private CurrentFileSystemPropagationFlags As PropagationFlags
    Private CurrentFileSystemRight As FileSystemRights
    Private CurrentTrusteeAccount As String

    ''' <summary>
    ''' SID string of the account being processed. It is compared with String.Empty to decide
    ''' whether the account resolved.
    ''' </summary>
    Private targetaccountsid As String

    ''' <summary>
    ''' Share path last reported through SetStausTextnew by the revoke loops.
    ''' </summary>
    Private currentStatus As String

#End Region

#Region "RemoveACLSelectedReplaceAccounts"

    ''' <summary>
    ''' For a file, looks at every rule of each account, inherited ones included. Inherited rules
    ''' are reported as errors. For each explicit rule found, one matching explicit rule is passed
    ''' to ReplaceAClEntriesinFiles.
    ''' </summary>
    Private Sub RemoveRootFileSelectedReplaceAccounts(ByVal foldername As String)

        Try

            Dim aFile As New FileInfo(foldername)
            ' The protection state must be read before any replace call changes the ACL.
            FilecurrentACL = File.GetAccessControl(foldername, AccessControlSections.Access)
            ACLchanged = False
            If FilecurrentACL.AreAccessRulesProtected Then
                IsInheritanceDisabled = False
            Else
                IsInheritanceDisabled = True
            End If

            ' Accounts are handled in list order against the one descriptor read above, so one
            ' account's failure does not stop the next unless the outer Catch is reached.
            For Each account As String In SelectedReplaceAccounts

                SetStausTextnew(GetPathNameFromUNCPath(foldername), account, "Replacing permissions for the selected accounts...", String.Empty)

                targetaccountsid = GetSidValue(account, foldername)

                If targetaccountsid <> String.Empty Then

                    ' This loop includes inherited rules so that inherited grants can be detected.
                    ' New SecurityIdentifier throws ArgumentException for a malformed SID string,
                    ' and the outer Catch then ends the loop over the remaining accounts.
                    For Each currentFileAccessAccount As FileSystemAccessRule In FilecurrentACL.GetAccessRules(True, True, GetType(SecurityIdentifier))

                        If currentFileAccessAccount.IdentityReference = New SecurityIdentifier(targetaccountsid) Then

                            ' An account with both explicit and inherited rules takes both
                            ' branches: explicit rules start replace passes and inherited ones add
                            ' the error below.
                            If Not currentFileAccessAccount.IsInherited Then
                                ' Enumerates explicit rules only. Exit For leaves just this inner
                                ' loop, and the outer loop goes on over the collection it fetched
                                ' at its start. With two explicit rules for the account, each one
                                ' starts a pass. Which rule a pass hands over depends on what the
                                ' previous replace call left in FilecurrentACL.
                                For Each currentAccessrule In FilecurrentACL.GetAccessRules(True, False, GetType(SecurityIdentifier))

                                    CurrentTrusteeAccount = currentAccessrule.IdentityReference.ToString
                                    CurrentFileSystemRight = currentAccessrule.FileSystemRights
                                    CurrentFileSystemAccessType = currentAccessrule.AccessControlType
                                    CurrentFileSystemInheritanceFlags = currentAccessrule.InheritanceFlags
                                    CurrentFileSystemPropagationFlags = currentAccessrule.PropagationFlags

                                    Try

                                        ' SID strings are compared ignoring case. And evaluates
                                        ' both operands.
                                        If currentAccessrule.IsInherited = False And String.Equals(targetaccountsid, currentAccessrule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) = True Then
                                            ' Allow and Deny rules get the same call. The branches
                                            ' differ only in being listed separately.
                                            If currentAccessrule.AccessControlType = AccessControlType.Allow Then
                                                ReplaceAClEntriesinFiles(foldername, CurrentFileSystemRight, FilecurrentACL, currentAccessrule, aFile, True)
                                                ACLchanged = True
                                                Exit For
                                            ElseIf currentAccessrule.AccessControlType = AccessControlType.Deny Then
                                                ReplaceAClEntriesinFiles(foldername, CurrentFileSystemRight, FilecurrentACL, currentAccessrule, aFile, True)
                                                ACLchanged = True
                                                Exit For
                                            End If

                                        End If

                                    Catch ex As Exception

                                        ' A failure on one rule is recorded and the loop goes on.
                                        ' ACLchanged is still set, so the inheritance check runs
                                        ' afterwards.
                                        IsErrorFreeStatus = False
                                        If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
                                        WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveRootFileSelectedReplaceAccounts")
                                        ACLchanged = True
                                    End Try

                                Next

                            Else

                                ' The exact-text check keeps a single ErrorDescription entry per
                                ' account and path, but WriteToLog runs once for every inherited
                                ' rule of the account.
                                IsErrorFreeStatus = False
                                If Not ErrorDescription.Contains("Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory, because the account permissions are inherited from its parent. ") Then ErrorDescription.Add("Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory, because the account permissions are inherited from its parent. ")
                                WriteToLog(Err.Number, "Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory, because the account permissions are inherited from its parent. ", "DataCom-Permission Manager", "RemoveRootFileSelectedReplaceAccounts")
                            End If

                        End If

                    Next
                Else
                    ' An account that did not resolve to a SID is reported and skipped, and the
                    ' loop continues with the next account.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to replace '" & account & "' in the permission list of '" & foldername & "' File.") Then ErrorDescription.Add("Unable to replace '" & account & "' in the permission list of '" & foldername & "' File.")
                    WriteToLog(Err.Number, "Unable to replace '" & account & "' in the permission list of '" & foldername & "' File.", "DataCom-Permission Manager", "RemoveRootFileSelectedReplaceAccounts")
                End If
            Next

            ' Runs only when the rule loops replaced something or caught an error.
            If ACLchanged = True Then CheckandAllowInheritance(foldername, IsInheritanceDisabled)

        Catch ex As Exception

            ' Reached when reading the ACL, resolving a SID or building a SecurityIdentifier
            ' throws. Any remaining accounts are not processed.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveRootFileSelectedReplaceAccounts")
            ACLchanged = True
        End Try
    End Sub

    ''' <summary>
    ''' For a file, passes every explicit rule of each account, Allow or Deny, to
    ''' ReplaceAClEntriesinFiles. There is no inherited check and no early exit, and accounts that
    ''' only have inherited rules are left untouched without an error.
    ''' </summary>
    Private Sub RemoveFileSelectedReplaceAccounts(ByVal foldername As String)
        Try

            Dim aFile As New FileInfo(foldername)
            FilecurrentACL = File.GetAccessControl(foldername, AccessControlSections.Access)
            ACLchanged = False
            If FilecurrentACL.AreAccessRulesProtected Then
                IsInheritanceDisabled = False
            Else
                IsInheritanceDisabled = True
            End If


            For Each account As String In SelectedReplaceAccounts

                SetStausTextnew(GetPathNameFromUNCPath(foldername), account, "Replacing permissions for the selected accounts...", String.Empty)

                targetaccountsid = GetSidValue(account, foldername)

                If targetaccountsid <> String.Empty Then

                    ' A fresh collection of explicit rules is fetched for each account, so it
                    ' reflects whatever the earlier accounts' replace calls did to FilecurrentACL.
                    For Each currentAccessrule In FilecurrentACL.GetAccessRules(True, False, GetType(SecurityIdentifier))

                        CurrentTrusteeAccount = currentAccessrule.IdentityReference.ToString
                        CurrentFileSystemRight = currentAccessrule.FileSystemRights
                        CurrentFileSystemAccessType = currentAccessrule.AccessControlType
                        CurrentFileSystemInheritanceFlags = currentAccessrule.InheritanceFlags
                        CurrentFileSystemPropagationFlags = currentAccessrule.PropagationFlags

                        Try


                            ' SID strings are compared ignoring case. Every explicit rule of the
                            ' account is removed, Allow and Deny alike.
                            If currentAccessrule.IsInherited = False And String.Equals(targetaccountsid, currentAccessrule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) = True Then
                                If currentAccessrule.AccessControlType = AccessControlType.Allow Then
                                    ReplaceAClEntriesinFiles(foldername, CurrentFileSystemRight, FilecurrentACL, currentAccessrule, aFile, True)
                                    ACLchanged = True
                                ElseIf currentAccessrule.AccessControlType = AccessControlType.Deny Then
                                    ReplaceAClEntriesinFiles(foldername, CurrentFileSystemRight, FilecurrentACL, currentAccessrule, aFile, True)
                                    ACLchanged = True
                                End If
                            End If

                        Catch ex As Exception

                            ' Records the failing rule and continues with the next one.
                            IsErrorFreeStatus = False
                            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
                            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedReplaceAccounts")
                            ACLchanged = True
                        End Try
                    Next
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to replace '" & account & "' in the permission list of '" & foldername & "' File.") Then ErrorDescription.Add("Unable to replace '" & account & "' in the permission list of '" & foldername & "' File.")
                    WriteToLog(Err.Number, "Unable to replace '" & account & "' in the permission list of '" & foldername & "' File.", "DataCom-Permission Manager", "RemoveFileSelectedReplaceAccounts")
                End If
            Next

            ' Same inheritance step as in the root variant, driven by the flag captured on entry.
            If ACLchanged = True Then CheckandAllowInheritance(foldername, IsInheritanceDisabled)

        Catch ex As Exception

            ' Ends the account loop and skips the inheritance step.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedReplaceAccounts")
            ACLchanged = True
        End Try
    End Sub

    ''' <summary>
    ''' Directory counterpart of RemoveRootFileSelectedReplaceAccounts. It uses DirectoryInfo,
    ''' DirectorycurrentACL and ReplaceAClEntries, and its messages name a directory.
    ''' </summary>
    Private Sub RemoveRootDirectorySelectedReplaceAccounts(ByVal foldername As String)

        Try

            Dim aFolder As New DirectoryInfo(foldername)
            ' The protection state is read from this descriptor before it is modified.
            DirectorycurrentACL = Directory.GetAccessControl(foldername, AccessControlSections.Access)
            ACLchanged = False
            If DirectorycurrentACL.AreAccessRulesProtected Then
                IsInheritanceDisabled = False
            Else
                IsInheritanceDisabled = True
            End If

            For Each account As String In SelectedReplaceAccounts

                SetStausTextnew(GetPathNameFromUNCPath(foldername), account, "Replacing the selected accounts with permissions...", String.Empty)

                targetaccountsid = GetSidValue(account, foldername)

                If targetaccountsid <> String.Empty Then

                    ' Inherited rules are included here so that the inherited case can be
                    ' reported. A malformed SID string throws here and ends processing through the
                    ' outer Catch.
                    For Each currentFileAccessAccount As FileSystemAccessRule In DirectorycurrentACL.GetAccessRules(True, True, GetType(SecurityIdentifier))

                        If currentFileAccessAccount.IdentityReference = New SecurityIdentifier(targetaccountsid) Then

                            ' Explicit matches start an inner pass and inherited matches are
                            ' reported. An account may produce both.
                            If Not currentFileAccessAccount.IsInherited Then
                                ' Exit For ends only this pass. The outer loop keeps going over
                                ' its original collection, so each explicit match in it starts
                                ' another pass.
                                For Each currentAccessrule In DirectorycurrentACL.GetAccessRules(True, False, GetType(SecurityIdentifier))

                                    CurrentTrusteeAccount = currentAccessrule.IdentityReference.ToString
                                    CurrentFileSystemRight = currentAccessrule.FileSystemRights
                                    CurrentFileSystemAccessType = currentAccessrule.AccessControlType
                                    CurrentFileSystemInheritanceFlags = currentAccessrule.InheritanceFlags
                                    CurrentFileSystemPropagationFlags = currentAccessrule.PropagationFlags

                                    Try

                                        If currentAccessrule.IsInherited = False And String.Equals(targetaccountsid, currentAccessrule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) = True Then
                                            If currentAccessrule.AccessControlType = AccessControlType.Allow Then
                                                ReplaceAClEntries(foldername, CurrentFileSystemRight, DirectorycurrentACL, currentAccessrule, aFolder, True)
                                                ACLchanged = True
                                                Exit For
                                            ElseIf currentAccessrule.AccessControlType = AccessControlType.Deny Then
                                                ReplaceAClEntries(foldername, CurrentFileSystemRight, DirectorycurrentACL, currentAccessrule, aFolder, True)
                                                ACLchanged = True
                                                Exit For
                                            End If
                                        End If

                                    Catch ex As Exception

                                        ' Records the rule's failure and sets ACLchanged so that
                                        ' CheckandAllowInheritance still runs.
                                        IsErrorFreeStatus = False
                                        If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
                                        WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveRootDirectorySelectedReplaceAccounts")
                                        ACLchanged = True
                                    End Try
                                Next

                            Else

                                ' The message is added once per account and path, and logged once
                                ' for every inherited rule.
                                IsErrorFreeStatus = False
                                If Not ErrorDescription.Contains("Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory, because the account permissions are inherited from its parent. ") Then ErrorDescription.Add("Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory, because the account permissions are inherited from its parent. ")
                                WriteToLog(Err.Number, "Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory, because the account permissions are inherited from its parent. ", "DataCom-Permission Manager", "RemoveRootDirectorySelectedReplaceAccounts")
                            End If

                        End If

                    Next
                Else
                    ' An unresolved account is reported with a directory message and skipped.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory.") Then ErrorDescription.Add("Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory.")
                    WriteToLog(Err.Number, "Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory.", "DataCom-Permission Manager", "RemoveRootDirectorySelectedReplaceAccounts")
                End If
            Next

            ' Skipped when nothing was replaced and no rule-level error was caught.
            If ACLchanged = True Then CheckandAllowInheritance(foldername, IsInheritanceDisabled)

        Catch ex As Exception

            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveRootDirectorySelectedReplaceAccounts")
            ACLchanged = True
        End Try
    End Sub

    ''' <summary>
    ''' Directory counterpart of RemoveFileSelectedReplaceAccounts: every explicit rule of each
    ''' resolved account goes to ReplaceAClEntries. Inherited rules are ignored and not reported.
    ''' </summary>
    Private Sub RemoveDirectorySelectedReplaceAccounts(ByVal foldername As String)
        Try

            Dim aFolder As New DirectoryInfo(foldername)
            DirectorycurrentACL = Directory.GetAccessControl(foldername, AccessControlSections.Access)
            ACLchanged = False
            If DirectorycurrentACL.AreAccessRulesProtected Then
                IsInheritanceDisabled = False
            Else
                IsInheritanceDisabled = True
            End If

            For Each account As String In SelectedReplaceAccounts

                SetStausTextnew(GetPathNameFromUNCPath(foldername), account, "Replacing permissions for the selected accounts...", String.Empty)

                targetaccountsid = GetSidValue(account, foldername)

                If targetaccountsid <> String.Empty Then

                    ' Only explicit rules are returned, so inherited rules of the account never
                    ' reach the replace call.
                    For Each currentAccessrule In DirectorycurrentACL.GetAccessRules(True, False, GetType(SecurityIdentifier))

                        CurrentTrusteeAccount = currentAccessrule.IdentityReference.ToString
                        CurrentFileSystemRight = currentAccessrule.FileSystemRights
                        CurrentFileSystemAccessType = currentAccessrule.AccessControlType
                        CurrentFileSystemInheritanceFlags = currentAccessrule.InheritanceFlags
                        CurrentFileSystemPropagationFlags = currentAccessrule.PropagationFlags

                        Try

                            If currentAccessrule.IsInherited = False And String.Equals(targetaccountsid, currentAccessrule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase) = True Then
                                If currentAccessrule.AccessControlType = AccessControlType.Allow Then
                                    ReplaceAClEntries(foldername, CurrentFileSystemRight, DirectorycurrentACL, currentAccessrule, aFolder, True)
                                    ACLchanged = True
                                ElseIf currentAccessrule.AccessControlType = AccessControlType.Deny Then
                                    ReplaceAClEntries(foldername, CurrentFileSystemRight, DirectorycurrentACL, currentAccessrule, aFolder, True)
                                    ACLchanged = True
                                End If
                            End If

                        Catch ex As Exception

                            ' A rule failure does not stop the remaining rules or accounts.
                            IsErrorFreeStatus = False
                            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
                            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedReplaceAccounts")
                            ACLchanged = True
                        End Try
                    Next
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory.") Then ErrorDescription.Add("Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory.")
                    WriteToLog(Err.Number, "Unable to replace '" & account & "' in the permission list of '" & foldername & "' directory.", "DataCom-Permission Manager", "RemoveDirectorySelectedReplaceAccounts")
                End If
            Next

            ' CheckandAllowInheritance receives the protection state captured before the loops
            ' ran.
            If ACLchanged = True Then CheckandAllowInheritance(foldername, IsInheritanceDisabled)

        Catch ex As Exception

            ' Aborts all remaining work for this directory, including the inheritance step.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedReplaceAccounts")
            ACLchanged = True
        End Try
    End Sub

#End Region

#Region "RevokeCAPfromshare"

    ''' <summary>
    ''' For each path in SharedFolderList, revokes the central access policy only where the applied
    ''' policy matches policyname. Missing paths are reported and skipped.
    ''' </summary>
    Public Sub RevokeSpecifiedCAPfromshare(ByVal policyname As String)
        Dim sharepath As String

        Try

            ' RevokeSpecifiedCAP catches its own errors, so a failure on one path normally leaves
            ' the others to run.
            For Each sharepath In SharedFolderList

                currentStatus = sharepath
                SetStausTextnew(currentStatus, String.Empty, "Revoking central access policy from the shares...", String.Empty)

                ' Either a directory or a file counts as present. Or evaluates both checks.
                If Directory.Exists(sharepath) Or File.Exists(sharepath) Then

                    RevokeSpecifiedCAP(policyname, sharepath)

                Else

                    IsErrorFreeStatus = False
                    ' "<path> not found" is added to ErrorDescription only once per path.
                    If Not ErrorDescription.Contains(sharepath & " not found") Then ErrorDescription.Add(sharepath & " not found")
                    WriteToLog(Err.Number, sharepath & " not found", "DataCom-Permission Manager", "RevokeCAPfromshare")

                End If

            Next

        Catch ex As Exception

            ' Reached only for errors outside RevokeSpecifiedCAP, such as in SetStausTextnew. It
            ' ends the loop over the remaining shares.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RevokeSpecifiedCAPfromshare")

        End Try
    End Sub

    ''' <summary>
    ''' Reads the protection state, asks GetDAC which policy is applied, and runs the revoke script
    ''' and the inheritance step only when that name matches.
    ''' </summary>
    Private Sub RevokeSpecifiedCAP(ByVal policyname As String, ByVal foldername As String)

        Try

            Dim appliedCapName As String
            ' Starts empty before GetAppliedCAPonFolders is called; the call receives this
            ' variable and its value afterwards is what gets compared.
            appliedCapName = String.Empty

            Dim folder As New DirectoryInfo(foldername)
            ' Read here only for its protection state, which must be captured before the script
            ' runs.
            DirectorycurrentACL = Directory.GetAccessControl(foldername, AccessControlSections.Access)

            If DirectorycurrentACL.AreAccessRulesProtected Then
                IsInheritanceDisabled = False
            Else
                IsInheritanceDisabled = True
            End If

            GetDAC.GetAppliedCAPonFolders(foldername, appliedCapName)

            ' Case is ignored, so policyname "PolicyA" matches an applied name "policya". When the
            ' names differ, the path is left as it is with no error.
            If String.Equals(policyname, appliedCapName, StringComparison.InvariantCultureIgnoreCase) Then

                RunScriptToRevokeCAP(foldername)
                ' Must follow the script so that the inheritance state recorded before the revoke
                ' is reapplied afterwards.
                CheckandAllowInheritance(foldername, IsInheritanceDisabled)

            End If

        Catch ex As Exception

            ' Errors from reading the ACL, querying the policy or running the script are recorded,
            ' and the caller moves on to the next share.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RevokeSpecifiedCAP")

        End Try

    End Sub

    ''' <summary>
    ''' Revokes the central access policy from every existing path in SharedFolderList without
    ''' checking which policy is applied. Missing paths are reported.
    ''' </summary>
    Public Sub RevokeCAPfromshare()
        Dim sharepath As String

        Try

            For Each sharepath In SharedFolderList

                currentStatus = sharepath
                SetStausTextnew(currentStatus, String.Empty, "Revoking central access policy from the shares...", String.Empty)

                ' A path that is neither a directory nor a file is reported instead of revoked.
                If Directory.Exists(sharepath) Or File.Exists(sharepath) Then

                    RevokeCAP(sharepath)

                Else

                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(sharepath & " not found") Then ErrorDescription.Add(sharepath & " not found")
                    WriteToLog(Err.Number, sharepath & " not found", "DataCom-Permission Manager", "RevokeCAPfromshare")

                End If

            Next

        Catch ex As Exception

            ' Stops the share loop. Failures inside RevokeCAP are handled there and do not reach
            ' this Catch.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RevokeCAPfromshare")

        End Try
    End Sub

    ''' <summary>
    ''' Unconditional form of RevokeSpecifiedCAP: captures the protection state, runs the revoke
    ''' script, then calls CheckandAllowInheritance.
    ''' </summary>
    Private Sub RevokeCAP(ByVal foldername As String)

        Try

            Dim folder As New DirectoryInfo(foldername)
            DirectorycurrentACL = Directory.GetAccessControl(foldername, AccessControlSections.Access)

            If DirectorycurrentACL.AreAccessRulesProtected Then
                IsInheritanceDisabled = False
            Else
                IsInheritanceDisabled = True
            End If

            ' The script runs after the state is captured and before the inheritance step, the
            ' same order RevokeSpecifiedCAP uses.
            RunScriptToRevokeCAP(foldername)
            CheckandAllowInheritance(foldername, IsInheritanceDisabled)

        Catch ex As Exception

            ' A failure here skips the inheritance step for this path only.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RevokeCAP")

        End Try
    End Sub

#End Region

End Class
