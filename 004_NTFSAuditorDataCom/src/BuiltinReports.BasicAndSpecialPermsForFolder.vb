' Reads one folder's access rules and sorts each rule's rights text into dictionaries, grouped by
' account SID, by allow or deny, and by inherited or explicit. It then hands those dictionaries to
' one of two report writers. Between the sorting pass and the writer call, further passes over the
' same rule collection test the folder against the configured basic, common and advanced
' permission filters and the account filter, and set four local flags. Depending on the filters,
' those flags either stop the folder from being written or are passed on to the writer. Every
' mode, filter and option member it reads is class-level state read during the call, and
' mdictFilterAccounts can be cleared here as a side effect.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Partial Public Class BuiltinReports
#Region "v5.0"

    ''' <summary>
    ''' None of the ByRef parameters is reassigned in the body. sReportField1, sReportField2,
    ''' sFolderPath, sReportField4 and sReportField5 only flow through to the writer call at the
    ''' end. Any exception ends the work for this folder with a log entry, and it is not rethrown,
    ''' so the caller always sees a normal return.
    ''' </summary>
    Private Sub SeperateBasicandSpecialPermFromAceListForFolder(ByRef sReportField1 As String, ByRef sReportField2 As String, ByRef sFolderPath As String, ByRef sReportField4 As String, ByRef sReportField5 As String)

        Dim bsdDesc As String = String.Empty
        Dim sAccountName As String = String.Empty
        Dim bsdServer As String = String.Empty
        Dim Acl As DirectorySecurity = Nothing
        ' rules is filled once and read again by every later filter pass. Each pass therefore sees
        ' the same rules in the same order as the sorting loop.
        Dim rules As AuthorizationRuleCollection = Nothing
        Dim sAceTypeDesc As String = ""

        ' All four flags start False and are changed only by the filter passes below. In most
        ' passes DidGrpHaveAllowPremission is set by inherited rules and
        ' DidWellknownSidHaveAllowPremission by explicit ones, whatever the account type.
        ' DidUserHaveAllowPremission and DidUserHaveDeniedPremission mainly decide, at the end,
        ' whether a writer is called at all.
        Dim DidGrpHaveAllowPremission As Boolean = False
        Dim DidUserHaveAllowPremission As Boolean = False
        Dim DidWellknownSidHaveAllowPremission As Boolean = False
        Dim DidUserHaveDeniedPremission As Boolean = False

        ' The dictionaries come in three families, one per account kind. Group or Alias uses
        ' sAusp, sAgp and sAugp; User uses sAus, sAdug and sAdsutr; Well Known Sid uses sAwks,
        ' sAcec and sAwkz1. In each family the first dictionary maps the SID string to itself as a
        ' distinct-account set. The second holds the InterpretAccessMaskBasicRights text and the
        ' third holds the GetAceRights text, both keyed by SID plus an allow/deny and
        ' inherited/explicit suffix.
        Dim sAugp As New Dictionary(Of String, String)
        Dim sAusp As New Dictionary(Of String, String)
        Dim sPrintAcl As New List(Of String)
        Dim sAgp As New Dictionary(Of String, String)
        Dim sAus As New Dictionary(Of String, String)
        Dim sAdug As New Dictionary(Of String, String)
        Dim sAwks As New Dictionary(Of String, String)
        Dim sAcec As New Dictionary(Of String, String)
        Dim sAwkz1 As New Dictionary(Of String, String)
        Dim sAdsutr As New Dictionary(Of String, String)

        Dim sBasicperm As String = String.Empty
        Dim sCommpermiss As String = String.Empty
        Dim sWksp As String = String.Empty

        Try
            ' The server name is derived once from the folder path and passed to every
            ' TranslateAccountSid call in this method, including those in the later filter passes.
            bsdServer = GetServerNameFromUNCPath(sFolderPath)
            ' AssignedServerName is class-level state, so the value stays set after this method
            ' returns or fails.
            AssignedServerName = bsdServer
            ' Directory.GetAccessControl throws when the folder is missing or cannot be read. In
            ' that case the Catch block logs the error, and no dictionary is filled and no writer
            ' is called for this folder.
            Acl = Directory.GetAccessControl(sFolderPath)
            ' With ExcludeInheritance only explicit rules are returned, so every ar.IsInherited
            ' test below is False and only the NI-suffixed keys and the explicit-rule flags can be
            ' reached. Requesting SecurityIdentifier as the identity type is what makes the
            ' DirectCast calls below valid.
            If ExcludeInheritance Then
                rules = Acl.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                rules = Acl.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If

            ' Each rule adds to at most one family of dictionaries, chosen by allow or deny, the
            ' account type text and inheritance. A rule whose sAceTypeDesc is none of "Alias",
            ' "Group", "User" or "Well Known Sid" is not recorded anywhere.
            For Each ar As FileSystemAccessRule In rules

                ' sAceTypeDesc and sAccountName are read right after this call, and nothing else
                ' in the loop assigns them. The type text that selects the dictionary family below
                ' therefore comes only from here.
                TranslateAccountSid(DirectCast(ar.IdentityReference, SecurityIdentifier), bsdServer, sAccountName, sAceTypeDesc, "")

                Dim sInheritType As String = ""
                Dim flag As Boolean = False
                ' InterpretAccessMaskBasicRights is handed sInheritType and flag, but the next lines
                ' overwrite sInheritType with the GetAceRights result. From here on
                ' sInheritType carries the other-permission text that fills sAugp, sAdsutr and
                ' sAwkz1.
                sBasicperm = InterpretAccessMaskBasicRights(ar.FileSystemRights, flag, sInheritType)
                sCommpermiss = GetAceRights(ar.FileSystemRights)
                sWksp = sBasicperm
                sInheritType = sCommpermiss
                ' AccessControlType has only Allow and Deny, so the Else branch handles every deny
                ' rule.
                If ar.AccessControlType = AccessControlType.Allow Then
                    ' Alias and Group accounts share one family. The ContainsKey guard is needed
                    ' because Dictionary.Add throws on a duplicate key, and one SID commonly
                    ' appears in several rules.
                    If sAceTypeDesc = "Alias" Or sAceTypeDesc = "Group" Then
                        If Not sAusp.ContainsKey(ar.IdentityReference.Value) Then
                            sAusp.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If
                        ' Inherited rules are keyed with the ALLOW constant and explicit ones with
                        ' the literal "$AllowNI". An account with both kinds of rule therefore
                        ' gets two separate entries in the same dictionary.
                        If ar.IsInherited Then
                            If sAgp.ContainsKey(ar.IdentityReference.Value + ALLOW) = False Then
                                sAgp.Add(ar.IdentityReference.Value + ALLOW, sBasicperm)
                            Else
                                ' Merging a second rule for the same key puts the new text in
                                ' front of the stored text with nothing between them. For example,
                                ' texts X then Y under one key leave the value YX. Any separator
                                ' has to come from the texts themselves.
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAgp.TryGetValue(ar.IdentityReference.Value + ALLOW, existingData)
                                sb.Append(sBasicperm).Append(existingData)
                                sAgp.Item(ar.IdentityReference.Value + ALLOW) = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If

                            ' This dictionary uses the same key as the sAgp entry just above, and
                            ' both entries are written in the same branch. So every key present in
                            ' sAgp is also present in sAugp, and the reverse holds too.
                            If sAugp.ContainsKey(ar.IdentityReference.Value + ALLOW) = False Then
                                sAugp.Add(ar.IdentityReference.Value + ALLOW, sInheritType)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAugp.TryGetValue(ar.IdentityReference.Value + ALLOW, existingData)
                                sb.Append(sInheritType).Append(existingData)
                                sAugp.Item(ar.IdentityReference.Value + ALLOW) = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If
                        Else

                            ' Explicit group rules are kept under the NI suffix and merged with
                            ' the same prepend rule as the inherited branch.
                            If sAgp.ContainsKey(ar.IdentityReference.Value + "$AllowNI") = False Then
                                sAgp.Add(ar.IdentityReference.Value + "$AllowNI", sBasicperm)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAgp.TryGetValue(ar.IdentityReference.Value + "$AllowNI", existingData)
                                sb.Append(sBasicperm).Append(existingData)
                                sAgp.Item(ar.IdentityReference.Value + "$AllowNI") = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If

                            If sAugp.ContainsKey(ar.IdentityReference.Value + "$AllowNI") = False Then
                                sAugp.Add(ar.IdentityReference.Value + "$AllowNI", sInheritType)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAugp.TryGetValue(ar.IdentityReference.Value + "$AllowNI", existingData)
                                sb.Append(sInheritType).Append(existingData)
                                sAugp.Item(ar.IdentityReference.Value + "$AllowNI") = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If
                        End If


                    ElseIf sAceTypeDesc = "User" Then

                        ' User accounts follow the group layout exactly, with sAus as the SID set,
                        ' sAdug for basic text and sAdsutr for the other permission text.
                        If Not sAus.ContainsKey(ar.IdentityReference.Value) Then
                            sAus.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If

                        If ar.IsInherited Then
                            If sAdug.ContainsKey(ar.IdentityReference.Value + ALLOW) = False Then
                                sAdug.Add(ar.IdentityReference.Value + ALLOW, sBasicperm)
                            Else

                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAdug.TryGetValue(ar.IdentityReference.Value + ALLOW, existingData)
                                sb.Append(sBasicperm).Append(existingData)
                                sAdug.Item(ar.IdentityReference.Value + ALLOW) = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If

                            If sAdsutr.ContainsKey(ar.IdentityReference.Value + ALLOW) = False Then
                                sAdsutr.Add(ar.IdentityReference.Value + ALLOW, sInheritType)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAdsutr.TryGetValue(ar.IdentityReference.Value + ALLOW, existingData)
                                sb.Append(sInheritType).Append(existingData)
                                sAdsutr.Item(ar.IdentityReference.Value + ALLOW) = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If
                        Else

                            ' As in the group branch, an explicit user rule lands under
                            ' "$AllowNI", separate from any inherited entry for the same SID.
                            If sAdug.ContainsKey(ar.IdentityReference.Value + "$AllowNI") = False Then
                                sAdug.Add(ar.IdentityReference.Value + "$AllowNI", sBasicperm)
                            Else

                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAdug.TryGetValue(ar.IdentityReference.Value + "$AllowNI", existingData)
                                sb.Append(sBasicperm).Append(existingData)
                                sAdug.Item(ar.IdentityReference.Value + "$AllowNI") = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If

                            If sAdsutr.ContainsKey(ar.IdentityReference.Value + "$AllowNI") = False Then
                                sAdsutr.Add(ar.IdentityReference.Value + "$AllowNI", sInheritType)
                            Else

                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAdsutr.TryGetValue(ar.IdentityReference.Value + "$AllowNI", existingData)
                                sb.Append(sInheritType).Append(existingData)
                                sAdsutr.Item(ar.IdentityReference.Value + "$AllowNI") = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If
                        End If


                    ElseIf sAceTypeDesc = "Well Known Sid" Then
                        ' The SID is added to sAwks before IsPermissionAppllicable is consulted. A
                        ' well-known SID can therefore be in sAwks with no entry in sAcec or
                        ' sAwkz1 when every one of its rules is rejected.
                        If Not sAwks.ContainsKey(ar.IdentityReference.Value) Then
                            sAwks.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If
                        If ar.IsInherited Then
                            ' IsPermissionAppllicable is called separately before each of the two
                            ' dictionary updates, each time with the same rule. The two updates
                            ' happen together only if both calls agree.
                            If IsPermissionAppllicable(ar) Then
                                If sAcec.ContainsKey(ar.IdentityReference.Value + ALLOW) = False Then
                                    sAcec.Add(ar.IdentityReference.Value + ALLOW, sBasicperm)
                                Else

                                    Dim existingData As String = String.Empty
                                    Dim sb As New StringBuilder
                                    sAcec.TryGetValue(ar.IdentityReference.Value + ALLOW, existingData)
                                    sb.Append(sBasicperm).Append(existingData)
                                    sAcec.Item(ar.IdentityReference.Value + ALLOW) = sb.ToString()
                                    sb = Nothing
                                    existingData = Nothing
                                End If
                            End If

                            If IsPermissionAppllicable(ar) Then
                                If sAwkz1.ContainsKey(ar.IdentityReference.Value + ALLOW) = False Then
                                    sAwkz1.Add(ar.IdentityReference.Value + ALLOW, sInheritType)
                                Else

                                    Dim existingData As String = String.Empty
                                    Dim sb As New StringBuilder
                                    sAwkz1.TryGetValue(ar.IdentityReference.Value + ALLOW, existingData)
                                    sb.Append(sInheritType).Append(existingData)
                                    sAwkz1.Item(ar.IdentityReference.Value + ALLOW) = sb.ToString()
                                    sb = Nothing
                                    existingData = Nothing
                                End If
                            End If
                        Else

                            If IsPermissionAppllicable(ar) Then
                                If sAcec.ContainsKey(ar.IdentityReference.Value + "$AllowNI") = False Then
                                    sAcec.Add(ar.IdentityReference.Value + "$AllowNI", sBasicperm)
                                Else
                                    Dim existingData As String = String.Empty
                                    Dim sb As New StringBuilder
                                    sAcec.TryGetValue(ar.IdentityReference.Value + "$AllowNI", existingData)
                                    sb.Append(sBasicperm).Append(existingData)
                                    sAcec.Item(ar.IdentityReference.Value + "$AllowNI") = sb.ToString()
                                    sb = Nothing
                                    existingData = Nothing
                                End If
                            End If

                            If IsPermissionAppllicable(ar) Then
                                If sAwkz1.ContainsKey(ar.IdentityReference.Value + "$AllowNI") = False Then
                                    sAwkz1.Add(ar.IdentityReference.Value + "$AllowNI", sInheritType)
                                Else
                                    Dim existingData As String = String.Empty
                                    Dim sb As New StringBuilder
                                    sAwkz1.TryGetValue(ar.IdentityReference.Value + "$AllowNI", existingData)
                                    sb.Append(sInheritType).Append(existingData)
                                    sAwkz1.Item(ar.IdentityReference.Value + "$AllowNI") = sb.ToString()
                                    sb = Nothing
                                    existingData = Nothing
                                End If
                            End If
                        End If
                    End If
                Else
                    ' The deny branch mirrors the allow branch. Its keys carry the DENY constant
                    ' or "$DenyNI", so allow and deny text for one account stay apart inside the
                    ' same dictionaries.
                    If sAceTypeDesc = "Alias" Or sAceTypeDesc = "Group" Then
                        If Not sAusp.ContainsKey(ar.IdentityReference.Value) Then
                            sAusp.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If

                        If ar.IsInherited Then
                            If sAgp.ContainsKey(ar.IdentityReference.Value + DENY) = False Then
                                sAgp.Add(ar.IdentityReference.Value + DENY, sBasicperm)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAgp.TryGetValue(ar.IdentityReference.Value + DENY, existingData)
                                sb.Append(sBasicperm).Append(existingData)
                                sAgp.Item(ar.IdentityReference.Value + DENY) = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If
                            If sAugp.ContainsKey(ar.IdentityReference.Value + DENY) = False Then
                                sAugp.Add(ar.IdentityReference.Value + DENY, sInheritType)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAugp.TryGetValue(ar.IdentityReference.Value + DENY, existingData)
                                sb.Append(sInheritType).Append(existingData)
                                sAugp.Item(ar.IdentityReference.Value + DENY) = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If
                        Else

                            If sAgp.ContainsKey(ar.IdentityReference.Value + "$DenyNI") = False Then
                                sAgp.Add(ar.IdentityReference.Value + "$DenyNI", sBasicperm)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAgp.TryGetValue(ar.IdentityReference.Value + "$DenyNI", existingData)
                                sb.Append(sBasicperm).Append(existingData)
                                sAgp.Item(ar.IdentityReference.Value + "$DenyNI") = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If

                            If sAugp.ContainsKey(ar.IdentityReference.Value + "$DenyNI") = False Then
                                sAugp.Add(ar.IdentityReference.Value + "$DenyNI", sInheritType)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAugp.TryGetValue(ar.IdentityReference.Value + "$DenyNI", existingData)
                                sb.Append(sInheritType).Append(existingData)
                                sAugp.Item(ar.IdentityReference.Value + "$DenyNI") = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If
                        End If
                    ElseIf sAceTypeDesc = "User" Then
                        If Not sAus.ContainsKey(ar.IdentityReference.Value) Then
                            sAus.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If

                        ' Deny rules for users use the same sAdug and sAdsutr dictionaries as
                        ' allow rules, told apart only by key suffix.
                        If ar.IsInherited Then
                            If sAdug.ContainsKey(ar.IdentityReference.Value + DENY) = False Then
                                sAdug.Add(ar.IdentityReference.Value + DENY, sBasicperm)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAdug.TryGetValue(ar.IdentityReference.Value + DENY, existingData)
                                sb.Append(sBasicperm).Append(existingData)
                                sAdug.Item(ar.IdentityReference.Value + DENY) = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If
                            If sAdsutr.ContainsKey(ar.IdentityReference.Value + DENY) = False Then
                                sAdsutr.Add(ar.IdentityReference.Value + DENY, sInheritType)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAdsutr.TryGetValue(ar.IdentityReference.Value + DENY, existingData)
                                sb.Append(sInheritType).Append(existingData)
                                sAdsutr.Item(ar.IdentityReference.Value + DENY) = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If
                        Else

                            If sAdug.ContainsKey(ar.IdentityReference.Value + "$DenyNI") = False Then
                                sAdug.Add(ar.IdentityReference.Value + "$DenyNI", sBasicperm)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAdug.TryGetValue(ar.IdentityReference.Value + "$DenyNI", existingData)
                                sb.Append(sBasicperm).Append(existingData)
                                sAdug.Item(ar.IdentityReference.Value + "$DenyNI") = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If

                            If sAdsutr.ContainsKey(ar.IdentityReference.Value + "$DenyNI") = False Then
                                sAdsutr.Add(ar.IdentityReference.Value + "$DenyNI", sInheritType)
                            Else
                                Dim existingData As String = String.Empty
                                Dim sb As New StringBuilder
                                sAdsutr.TryGetValue(ar.IdentityReference.Value + "$DenyNI", existingData)
                                sb.Append(sInheritType).Append(existingData)
                                sAdsutr.Item(ar.IdentityReference.Value + "$DenyNI") = sb.ToString()
                                sb = Nothing
                                existingData = Nothing
                            End If
                        End If


                    ElseIf sAceTypeDesc = "Well Known Sid" Then
                        If Not sAwks.ContainsKey(ar.IdentityReference.Value) Then
                            sAwks.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If
                        ' Deny rules for well-known SIDs pass through the same
                        ' IsPermissionAppllicable gate as allow rules.
                        If ar.IsInherited Then
                            If IsPermissionAppllicable(ar) Then
                                If sAcec.ContainsKey(ar.IdentityReference.Value + DENY) = False Then
                                    sAcec.Add(ar.IdentityReference.Value + DENY, sBasicperm)
                                Else
                                    Dim existingData As String = String.Empty
                                    Dim sb As New StringBuilder
                                    sAcec.TryGetValue(ar.IdentityReference.Value + DENY, existingData)
                                    sb.Append(sBasicperm).Append(existingData)
                                    sAcec.Item(ar.IdentityReference.Value + DENY) = sb.ToString()
                                    sb = Nothing
                                    existingData = Nothing
                                End If
                            End If

                            If IsPermissionAppllicable(ar) Then
                                If sAwkz1.ContainsKey(ar.IdentityReference.Value + DENY) = False Then
                                    sAwkz1.Add(ar.IdentityReference.Value + DENY, sInheritType)
                                Else

                                    Dim existingData As String = String.Empty
                                    Dim sb As New StringBuilder
                                    sAwkz1.TryGetValue(ar.IdentityReference.Value + DENY, existingData)
                                    sb.Append(sInheritType).Append(existingData)
                                    sAwkz1.Item(ar.IdentityReference.Value + DENY) = sb.ToString()
                                    sb = Nothing
                                    existingData = Nothing
                                End If
                            End If
                        Else

                            If IsPermissionAppllicable(ar) Then
                                If sAcec.ContainsKey(ar.IdentityReference.Value + "$DenyNI") = False Then
                                    sAcec.Add(ar.IdentityReference.Value + "$DenyNI", sBasicperm)
                                Else

                                    Dim existingData As String = String.Empty
                                    Dim sb As New StringBuilder
                                    sAcec.TryGetValue(ar.IdentityReference.Value + "$DenyNI", existingData)
                                    sb.Append(sBasicperm).Append(existingData)
                                    sAcec.Item(ar.IdentityReference.Value + "$DenyNI") = sb.ToString()
                                    sb = Nothing
                                    existingData = Nothing
                                End If
                            End If

                            If IsPermissionAppllicable(ar) Then
                                If sAwkz1.ContainsKey(ar.IdentityReference.Value + "$DenyNI") = False Then
                                    sAwkz1.Add(ar.IdentityReference.Value + "$DenyNI", sInheritType)
                                Else

                                    Dim existingData As String = String.Empty
                                    Dim sb As New StringBuilder
                                    sAwkz1.TryGetValue(ar.IdentityReference.Value + "$DenyNI", existingData)
                                    sb.Append(sInheritType).Append(existingData)
                                    sAwkz1.Item(ar.IdentityReference.Value + "$DenyNI") = sb.ToString()
                                    sb = Nothing
                                    existingData = Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' For NotExact with InheritanceMode 3, this pass clears the two inheritance flags and
            ' then marks them for any rule that fails the permission filter. An inherited failing
            ' rule sets DidGrpHaveAllowPremission and an explicit one sets
            ' DidWellknownSidHaveAllowPremission.
            If NotExact And InheritanceMode = 3 Then
                DidGrpHaveAllowPremission = False
                DidWellknownSidHaveAllowPremission = False
                If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                    Dim hashsetBasicPer As List(Of String) = New List(Of String)
                    Dim hashsetCommPer As List(Of String) = New List(Of String)

                    For Each ar As FileSystemAccessRule In rules
                        Dim sInheritType As String = ""
                        Dim flag As Boolean = False
                        ' The rights texts are recomputed from the access mask for each rule,
                        ' because the sorting loop kept only the last rule's values in sBasicperm
                        ' and sCommpermiss.
                        sBasicperm = InterpretAccessMaskBasicRights(ar.FileSystemRights, flag, sInheritType)
                        sCommpermiss = GetAceRights(ar.FileSystemRights)
                        sWksp = sBasicperm
                        sInheritType = sCommpermiss

                        If BasicPermissions.Count > 0 Then
                            Dim GetOrderedPermissionList As List(Of String) = New List(Of String)
                            ' Only the first entry of the separated basic list is tested. For
                            ' example, if the list is Modify, Read and BasicPermissions holds only
                            ' Read, the rule counts as failing. List.Contains compares with
                            ' default string equality, which is case-sensitive, unlike the
                            ' InvariantCultureIgnoreCase comparisons used in later passes.
                            GetOrderedPermissionList = GetSeperatedBasicPermissions(sBasicperm)
                            If GetOrderedPermissionList.Count > 0 AndAlso NotExact Then
                                If Not BasicPermissions.Contains(GetOrderedPermissionList(0)) And ar.IsInherited Then
                                    DidGrpHaveAllowPremission = True
                                End If
                                If Not BasicPermissions.Contains(GetOrderedPermissionList(0)) And Not ar.IsInherited Then
                                    DidWellknownSidHaveAllowPremission = True
                                End If
                            End If
                        End If

                        ' A rule with empty basic text marks a flag by its inheritance whatever
                        ' CommonPermissions holds, because only CommonPermissions.Count is tested.
                        ' hashsetCommPer can only ever hold the single entry "Full Control".
                        If CommonPermissions.Count > 0 And NotExact = True AndAlso String.IsNullOrEmpty(sBasicperm) Then

                            If Not hashsetCommPer.Contains("Full Control") Then
                                hashsetCommPer.Add("Full Control")
                            End If

                            If ar.IsInherited Then
                                DidGrpHaveAllowPremission = True
                            Else
                                DidWellknownSidHaveAllowPremission = True
                            End If
                        End If
                    Next
                End If
                ' The advanced check runs on its own pass. It needs no basic or common filter, and
                ' it can add to flags set by the pass above.
                If AdvancedPermissions.Count > 0 Then

                    For Each ar As FileSystemAccessRule In rules
                        Dim stringSeparators As String() = New String() {"#"}
                        Dim GetOrderedSplittedSpecialPermList As List(Of String) = New List(Of String)
                        Dim AllSamePerm As Boolean = False
                        Dim SpecialPermNotInList As List(Of String) = New List(Of String)

                        ' GetAceRights text is split on "#", with empty pieces dropped, and then
                        ' de-duplicated while keeping first-seen order. For example, pieces X#Y##X
                        ' give the list X, Y.
                        Dim result As String() = GetAceRights(ar.FileSystemRights).Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)

                        If IsArrayEmpty(result) = False Then
                            For Each s As String In result
                                If Not String.IsNullOrEmpty(s) Then
                                    If Not GetOrderedSplittedSpecialPermList.Contains(s) Then
                                        GetOrderedSplittedSpecialPermList.Add(s)
                                    End If
                                End If
                            Next
                        End If

                        If NotExact Then
                            ' AllSamePerm and SpecialPermNotInList are fresh for each rule and are
                            ' not read after the call. Only the Boolean result decides which flag
                            ' a non-matching rule sets.
                            If IsListMatchesExactly(GetOrderedSplittedSpecialPermList, AdvancedPermissions, AllSamePerm, SpecialPermNotInList) = False And ar.IsInherited Then
                                DidGrpHaveAllowPremission = True
                            End If
                            If IsListMatchesExactly(GetOrderedSplittedSpecialPermList, AdvancedPermissions, AllSamePerm, SpecialPermNotInList) = False And ar.IsInherited = False Then
                                DidWellknownSidHaveAllowPremission = True
                            End If
                        End If
                    Next
                End If
            End If

            ' For NotExact outside mode 3, this pass collects matching permissions instead of
            ' flagging failures. The collected sets then decide DidUserHaveAllowPremission.
            If NotExact And InheritanceMode <> 3 Then

                If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                    Dim hashsetBasicPer As List(Of String) = New List(Of String)
                    Dim hashsetCommPer As List(Of String) = New List(Of String)

                    For Each ar As FileSystemAccessRule In rules
                        Dim sInheritType As String = ""
                        Dim flag As Boolean = False
                        sBasicperm = InterpretAccessMaskBasicRights(ar.FileSystemRights, flag, sInheritType)
                        sCommpermiss = GetAceRights(ar.FileSystemRights)
                        sWksp = sBasicperm
                        sInheritType = sCommpermiss
                        If BasicPermissions.Count > 0 Then
                            Dim GetOrderedPermissionList As List(Of String) = New List(Of String)
                            GetOrderedPermissionList = GetSeperatedBasicPermissions(sBasicperm)

                            ' When a rule's first basic entry is in BasicPermissions, both its
                            ' first and second entries are collected. For example, a
                            ' BasicPermissions of Read and a rule list of Read, X leave
                            ' hashsetBasicPer holding Read and X.
                            If GetOrderedPermissionList.Count > 0 Then
                                If BasicPermissions.Contains(GetOrderedPermissionList(0)) Then
                                    If Not hashsetBasicPer.Contains(GetOrderedPermissionList(0)) Then
                                        hashsetBasicPer.Add(GetOrderedPermissionList(0))
                                    End If
                                    If GetOrderedPermissionList.Count > 1 Then
                                        If Not hashsetBasicPer.Contains(GetOrderedPermissionList(1)) Then
                                            hashsetBasicPer.Add(GetOrderedPermissionList(1))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Any rule with empty basic text adds "Full Control", so hashsetCommPer
                        ' holds at most one entry regardless of what CommonPermissions contains.
                        If CommonPermissions.Count > 0 Then
                            If String.IsNullOrEmpty(sBasicperm) Then
                                If Not hashsetCommPer.Contains("Full Control") Then
                                    hashsetCommPer.Add("Full Control")

                                End If

                            End If

                        End If

                    Next
                    ' With ExactPermissions, only the sizes of the sets are compared, not their
                    ' contents. For example, BasicPermissions of one entry, one rule listing just
                    ' Read, and no rule with empty basic text give counts 1=1 and 0=0, so the flag
                    ' is set. One extra rule with empty basic text makes hashsetCommPer 1 against
                    ' 0, and the flag stays False.
                    If NotExact And ExactPermissions Then
                        If BasicPermissions.Count = hashsetBasicPer.Count AndAlso CommonPermissions.Count = hashsetCommPer.Count Then
                            DidUserHaveAllowPremission = True

                        End If
                    End If
                    ' Without ExactPermissions, any single collected basic or common entry is
                    ' enough to set DidUserHaveAllowPremission.
                    If NotExact And (ExactPermissions = False) Then
                        If hashsetBasicPer.Count > 0 Or hashsetCommPer.Count > 0 Then
                            DidUserHaveAllowPremission = True
                        End If
                    End If
                End If


                If AdvancedPermissions.Count > 0 Then

                    ' For advanced permissions outside mode 3, the first qualifying rule sets
                    ' DidUserHaveAllowPremission and ends the loop, so later rules are not
                    ' examined.
                    For Each ar As FileSystemAccessRule In rules
                        Dim tempAdvancedPer As Boolean = False
                        Dim stringSeparators As String() = New String() {"#"}
                        Dim GetOrderedSplittedSpecialPermList As List(Of String) = New List(Of String)
                        Dim AllSamePerm As Boolean = False
                        Dim SpecialPermNotInList As List(Of String) = New List(Of String)

                        Dim result As String() = GetAceRights(ar.FileSystemRights).Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)
                        If IsArrayEmpty(result) = False Then
                            For Each s As String In result
                                If Not String.IsNullOrEmpty(s) Then
                                    If Not GetOrderedSplittedSpecialPermList.Contains(s) Then
                                        GetOrderedSplittedSpecialPermList.Add(s)
                                    End If
                                End If
                            Next
                        End If
                        ' Without ExactPermissions, one shared entry is enough. Entries are
                        ' compared case-insensitively, and tempAdvancedPer carries the exit
                        ' through both inner loops and then out of the rule loop.
                        If ExactPermissions = False Then

                            For Each a As String In GetOrderedSplittedSpecialPermList
                                For Each s As String In AdvancedPermissions
                                    If String.Equals(a, s, StringComparison.InvariantCultureIgnoreCase) Then
                                        DidUserHaveAllowPremission = True
                                        tempAdvancedPer = True
                                        Exit For
                                    End If
                                Next
                                If tempAdvancedPer Then
                                    Exit For
                                End If
                            Next
                        Else
                            ' With ExactPermissions, a rule's whole de-duplicated list must
                            ' satisfy IsListMatchesExactly against AdvancedPermissions.
                            If IsListMatchesExactly(GetOrderedSplittedSpecialPermList, AdvancedPermissions, AllSamePerm, SpecialPermNotInList) Then

                                DidUserHaveAllowPremission = True
                                Exit For
                            End If
                        End If
                        If tempAdvancedPer Then
                            Exit For
                        End If
                    Next
                End If
            End If

            ' For a bare account filter outside mode 3, with no permission filter set, this pass
            ' counts which filter accounts appear in the ACL. The ACL name is tried as a key in
            ' lower case, in upper case and as returned. A filter key in mixed case such as Ab
            ' therefore matches only when the ACL name has exactly that casing.
            If InheritanceMode <> 3 AndAlso NotExactAccount AndAlso mdictFilterAccounts.Count > 0 AndAlso (BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Or AdvancedPermissions.Count > 0) = False Then
                Dim NotExactAccountDict As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
                For Each ar As FileSystemAccessRule In rules
                    Dim NotExactAccountList As List(Of String) = New List(Of String)
                    TranslateAccountSid(DirectCast(ar.IdentityReference, SecurityIdentifier), bsdServer, sAccountName, sAceTypeDesc, "")
                    If (mdictFilterAccounts.ContainsKey(sAccountName.ToLower) Or mdictFilterAccounts.ContainsKey(sAccountName.ToUpper) Or mdictFilterAccounts.ContainsKey(sAccountName)) AndAlso Not (NotExactAccountDict.ContainsKey(sAccountName.ToLower) Or NotExactAccountDict.ContainsKey(sAccountName.ToUpper) Or NotExactAccountDict.ContainsKey(sAccountName)) Then
                        ' Found names are stored lower-cased, and the three-way ContainsKey guard
                        ' keeps one account from being counted twice. NotExactAccountDict.Count is
                        ' therefore the number of distinct filter accounts found.
                        NotExactAccountDict.Add(sAccountName.ToLower, NotExactAccountList)

                    End If
                Next
                ' With ShowExactAccount, the flag is set when every filter account was found, or
                ' when the filter holds more than one account and at least one was found. For
                ' example, with filter a, b and only a found, the second test gives True. With
                ' filter a and nothing found, both tests fail.
                If ShowExactAccount Then
                    If mdictFilterAccounts.Count = NotExactAccountDict.Count Then
                        DidUserHaveDeniedPremission = True
                    ElseIf (mdictFilterAccounts.Count > 1 And NotExactAccountDict.Count > 0) Then
                        DidUserHaveDeniedPremission = True
                    Else
                        DidUserHaveDeniedPremission = False
                    End If
                Else
                    ' Without ShowExactAccount, every filter account must be found. For example,
                    ' with filter a, b and only a found, the counts are 2 and 1, so the flag stays
                    ' False.
                    If NotExactAccountDict.Count > 0 Then
                        If mdictFilterAccounts.Count >= 1 And mdictFilterAccounts.Count = NotExactAccountDict.Count Then
                            DidUserHaveDeniedPremission = True
                        Else
                            DidUserHaveDeniedPremission = False
                        End If
                    Else
                        DidUserHaveDeniedPremission = False
                    End If
                End If
            End If


            ' For a bare account filter in mode 3, this pass clears the two inheritance flags and
            ' recomputes them from the rules, using ToBreakLoop for inherited rules and
            ' ToBreakLoopGrp for explicit ones.
            If InheritanceMode = 3 AndAlso NotExactAccount AndAlso mdictFilterAccounts.Count > 0 AndAlso (BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Or AdvancedPermissions.Count > 0) = False Then
                Dim NotExactAccountDictDen As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
                Dim ToBreakLoop As Boolean = False
                Dim ToBreakLoopGrp As Boolean = False
                DidWellknownSidHaveAllowPremission = False
                DidGrpHaveAllowPremission = False


                For Each ar As FileSystemAccessRule In rules
                    Dim NotExactAccountList As List(Of String) = New List(Of String)
                    ' sAccountName is refreshed for every rule here. The earlier sorting loop left
                    ' it holding the last rule's account.
                    TranslateAccountSid(DirectCast(ar.IdentityReference, SecurityIdentifier), bsdServer, sAccountName, sAceTypeDesc, "")
                    If mdictFilterAccounts.Count > 0 Then
                        If (mdictFilterAccounts.ContainsKey(sAccountName.ToLower) Or mdictFilterAccounts.ContainsKey(sAccountName.ToUpper) Or mdictFilterAccounts.ContainsKey(sAccountName)) Then

                            If Not (NotExactAccountDictDen.ContainsKey(sAccountName.ToLower) Or NotExactAccountDictDen.ContainsKey(sAccountName.ToUpper) Or NotExactAccountDictDen.ContainsKey(sAccountName)) Then
                                NotExactAccountDictDen.Add(sAccountName, NotExactAccountList)

                            End If
                            ' When both ACLSelectAccount and ExactAccount are set, a rule of a
                            ' filter account marks ToBreakLoop if inherited or ToBreakLoopGrp if
                            ' explicit.
                            If ACLSelectAccount And ExactAccount Then
                                If ar.IsInherited Then
                                    ToBreakLoop = True
                                Else
                                    ToBreakLoopGrp = True
                                End If

                            End If
                        ElseIf ACLSelectAccount AndAlso NotExactAccount Then
                            ' Here the rule's account is not in the filter. The loop over the keys
                            ' repeats one and the same assignment, so its effect depends only on
                            ' the filter being non-empty, which the gate above already requires.
                            For Each s1 As String In mdictFilterAccounts.Keys
                                If ar.IsInherited Then
                                    ToBreakLoop = True
                                Else
                                    ToBreakLoopGrp = True
                                End If
                            Next

                        End If
                    End If
                Next
                ' The gate requires NotExactAccount, so the choice rests on ShowExactAccount. With
                ' it, the loop flags are used unless every filter account was found, in which case
                ' both flags are cleared. Without it, the loop flags are used only when no filter
                ' account was found. For example, with filter a, b and only a found,
                ' ShowExactAccount keeps the loop flags, and otherwise both become False.
                If ShowExactAccount And NotExactAccount Then
                    If NotExactAccountDictDen.Count = mdictFilterAccounts.Count Then
                        DidGrpHaveAllowPremission = False
                        DidWellknownSidHaveAllowPremission = False
                    Else
                        DidGrpHaveAllowPremission = ToBreakLoop
                        DidWellknownSidHaveAllowPremission = ToBreakLoopGrp
                    End If

                Else
                    If NotExactAccount Then
                        If NotExactAccountDictDen.Count = 0 Then
                            DidGrpHaveAllowPremission = ToBreakLoop
                            DidWellknownSidHaveAllowPremission = ToBreakLoopGrp

                        Else
                            DidWellknownSidHaveAllowPremission = False
                            DidGrpHaveAllowPremission = False
                        End If
                    Else
                        If NotExactAccountDictDen.Count > 0 Then
                            DidGrpHaveAllowPremission = ToBreakLoop
                            DidWellknownSidHaveAllowPremission = ToBreakLoopGrp

                        Else
                            DidWellknownSidHaveAllowPremission = False
                            DidGrpHaveAllowPremission = False
                        End If
                    End If
                End If

            End If
            ' In mode 3, with both an account filter and a permission filter, this pass clears the
            ' two inheritance flags and re-marks them rule by rule, setting
            ' DidUserHaveAllowPremission when a filter account holds a matching permission.
            If InheritanceMode = 3 And NotExactAccount = True And NotExact = True Then

                If mdictFilterAccounts.Count > 0 Then
                    If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Then

                        DidWellknownSidHaveAllowPremission = False
                        DidGrpHaveAllowPremission = False
                        For Each ar As FileSystemAccessRule In rules
                            Dim sInheritType As String = ""
                            Dim flag As Boolean = False
                            sBasicperm = InterpretAccessMaskBasicRights(ar.FileSystemRights, flag, sInheritType)
                            sCommpermiss = GetAceRights(ar.FileSystemRights)
                            sWksp = sBasicperm
                            sInheritType = sCommpermiss
                            ' Account names from the ACL are compared with filter keys
                            ' case-insensitively in this pass, unlike the ContainsKey lookups in
                            ' the bare account passes.
                            TranslateAccountSid(DirectCast(ar.IdentityReference, SecurityIdentifier), bsdServer, sAccountName, sAceTypeDesc, "")
                            Dim GetOrderedList As List(Of String) = New List(Of String)
                            GetOrderedList = GetSeperatedBasicPermissions(sBasicperm)
                            If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Then

                                If BasicPermissions.Count > 0 Then
                                    If GetOrderedList.Count > 0 Then
                                        ' Each BasicPermissions entry is tested separately against
                                        ' the rule's first basic entry. With BasicPermissions Read
                                        ' and Write and a rule whose first entry is Read, the Read
                                        ' entry takes the match branch while the Write entry takes
                                        ' the mismatch branch for the same rule.
                                        For Each s As String In BasicPermissions
                                            If String.Equals(s, GetOrderedList(0), StringComparison.InvariantCultureIgnoreCase) Then
                                                For Each a As String In mdictFilterAccounts.Keys
                                                    If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) AndAlso ar.IsInherited Then
                                                        DidUserHaveAllowPremission = True
                                                    End If
                                                    If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) AndAlso ar.IsInherited = False Then
                                                        DidUserHaveAllowPremission = True
                                                    End If
                                                Next
                                            End If
                                            ' On a mismatch, DidGrpHaveAllowPremission is set only
                                            ' for an inherited rule of a non-filter account. A
                                            ' filter account, or any explicit rule, sets
                                            ' DidWellknownSidHaveAllowPremission instead.
                                            If String.Equals(s, GetOrderedList(0), StringComparison.InvariantCultureIgnoreCase) = False Then
                                                For Each a As String In mdictFilterAccounts.Keys
                                                    If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) = False AndAlso ar.IsInherited Then
                                                        DidGrpHaveAllowPremission = True
                                                    Else
                                                        DidWellknownSidHaveAllowPremission = True
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                End If

                                ' Empty basic text is compared as "Full Control". GetOrderedList
                                ' was built from the original text before this substitution, so
                                ' the common check runs only for rules whose separated basic list
                                ' came out empty.
                                If CommonPermissions.Count > 0 Then
                                    If String.IsNullOrEmpty(sBasicperm) Then

                                        sBasicperm = "Full Control"
                                    End If
                                    If GetOrderedList.Count <= 0 Then
                                        For Each s As String In CommonPermissions
                                            If String.Equals(s, sBasicperm, StringComparison.InvariantCultureIgnoreCase) Then
                                                For Each a As String In mdictFilterAccounts.Keys
                                                    If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) AndAlso ar.IsInherited Then
                                                        DidUserHaveAllowPremission = True
                                                    End If
                                                    If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) AndAlso ar.IsInherited = False Then
                                                        DidUserHaveAllowPremission = True
                                                    End If
                                                Next
                                            End If
                                            If String.Equals(s, sBasicperm, StringComparison.InvariantCultureIgnoreCase) = False Then
                                                For Each a As String In mdictFilterAccounts.Keys
                                                    If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) = False AndAlso ar.IsInherited Then
                                                        DidGrpHaveAllowPremission = True
                                                    Else
                                                        DidWellknownSidHaveAllowPremission = True
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                End If
                                ' This advanced check sits inside the basic-or-common test above.
                                ' It runs only when BasicPermissions or CommonPermissions is also
                                ' set, and it splits sCommpermiss in the same way as the other
                                ' passes.
                                If AdvancedPermissions.Count > 0 Then

                                    Dim stringSeparators As String() = New String() {"#"}
                                    Dim GetOrderedSplittedSpecialPermList As List(Of String) = New List(Of String)
                                    Dim AllSamePerm As Boolean = False
                                    Dim SpecialPermNotInList As List(Of String) = New List(Of String)

                                    Dim result As String() = sCommpermiss.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)

                                    If IsArrayEmpty(result) = False Then
                                        For Each s As String In result
                                            If Not String.IsNullOrEmpty(s) Then
                                                If Not GetOrderedSplittedSpecialPermList.Contains(s) Then
                                                    GetOrderedSplittedSpecialPermList.Add(s)
                                                End If
                                            End If
                                        Next
                                    End If

                                    For Each a As String In mdictFilterAccounts.Keys
                                        If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) And IsListMatchesExactly(GetOrderedSplittedSpecialPermList, AdvancedPermissions, AllSamePerm, SpecialPermNotInList) AndAlso ar.IsInherited Then
                                            DidUserHaveAllowPremission = True
                                        End If

                                        If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) And IsListMatchesExactly(GetOrderedSplittedSpecialPermList, AdvancedPermissions, AllSamePerm, SpecialPermNotInList) AndAlso ar.IsInherited = False Then
                                            DidUserHaveAllowPremission = True

                                        End If

                                        ' The Else here catches every case that is not an
                                        ' inherited mismatch. An inherited rule of a matching
                                        ' filter account therefore sets
                                        ' DidWellknownSidHaveAllowPremission.
                                        If Not (String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) And IsListMatchesExactly(GetOrderedSplittedSpecialPermList, AdvancedPermissions, AllSamePerm, SpecialPermNotInList)) AndAlso ar.IsInherited Then
                                            DidGrpHaveAllowPremission = True
                                        Else
                                            DidWellknownSidHaveAllowPremission = True
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If

            End If
            ' Outside mode 3, with both an account filter and a permission filter, this pass
            ' collects in getUserHavePerm the filter keys, spelled as they are in the filter,
            ' whose accounts hold a matching basic or common permission. That list then decides
            ' DidUserHaveDeniedPremission.
            If InheritanceMode <> 3 And NotExactAccount = True And NotExact Then
                If mdictFilterAccounts.Count > 0 Then
                    If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Then
                        DidUserHaveAllowPremission = False
                        Dim getUserHavePerm As List(Of String) = New List(Of String)
                        Dim getUsersHavePerm As List(Of String) = New List(Of String)
                        For Each ar As FileSystemAccessRule In rules

                            Dim sInheritType As String = ""
                            Dim flag As Boolean = False
                            sBasicperm = InterpretAccessMaskBasicRights(ar.FileSystemRights, flag, sInheritType)
                            sCommpermiss = GetAceRights(ar.FileSystemRights)
                            sWksp = sBasicperm
                            sInheritType = sCommpermiss
                            TranslateAccountSid(DirectCast(ar.IdentityReference, SecurityIdentifier), bsdServer, sAccountName, sAceTypeDesc, "")
                            Dim GetOrderedList As List(Of String) = New List(Of String)
                            GetOrderedList = GetSeperatedBasicPermissions(sBasicperm)

                            If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Then

                                If BasicPermissions.Count > 0 Then
                                    If GetOrderedList.Count > 0 Then
                                        ' A filter key is added at most once whatever the number
                                        ' of matching rules, so getUserHavePerm.Count can be
                                        ' compared directly with the filter size below.
                                        For Each s As String In BasicPermissions
                                            If String.Equals(s, GetOrderedList(0), StringComparison.InvariantCultureIgnoreCase) Then

                                                For Each a As String In mdictFilterAccounts.Keys
                                                    If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) AndAlso ar.IsInherited AndAlso getUserHavePerm.Contains(a) = False Then
                                                        getUserHavePerm.Add(a)
                                                    End If
                                                    If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) AndAlso ar.IsInherited = False AndAlso getUserHavePerm.Contains(a) = False Then
                                                        getUserHavePerm.Add(a)
                                                    End If
                                                Next
                                            End If
                                        Next

                                    End If

                                End If
                                If CommonPermissions.Count > 0 Then
                                    If String.IsNullOrEmpty(sBasicperm) Then
                                        sBasicperm = "Full Control"
                                    End If

                                    If GetOrderedList.Count <= 0 Then
                                        For Each s As String In CommonPermissions
                                            If String.Equals(s, sBasicperm, StringComparison.InvariantCultureIgnoreCase) Then
                                                For Each a As String In mdictFilterAccounts.Keys
                                                    If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) AndAlso ar.IsInherited AndAlso getUserHavePerm.Contains(a) = False Then
                                                        getUserHavePerm.Add(a)
                                                    End If
                                                    If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) AndAlso ar.IsInherited = False AndAlso getUserHavePerm.Contains(a) = False Then
                                                        getUserHavePerm.Add(a)
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                End If
                                ' As in mode 3, this advanced check runs only when
                                ' BasicPermissions or CommonPermissions is also set, because it is
                                ' nested in that test.
                                If AdvancedPermissions.Count > 0 Then
                                    Dim MatchesAdvancedPerm As Boolean = False
                                    Dim stringSeparators As String() = New String() {"#"}
                                    Dim GetOrderedSplittedSpecialPermList As List(Of String) = New List(Of String)
                                    Dim AllSamePerm As Boolean = False
                                    Dim SpecialPermNotInList As List(Of String) = New List(Of String)

                                    Dim result As String() = sCommpermiss.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)

                                    If IsArrayEmpty(result) = False Then
                                        For Each s As String In result
                                            If Not String.IsNullOrEmpty(s) Then
                                                If Not GetOrderedSplittedSpecialPermList.Contains(s) Then
                                                    GetOrderedSplittedSpecialPermList.Add(s)
                                                End If
                                            End If
                                        Next
                                    End If

                                    For Each a As String In mdictFilterAccounts.Keys
                                        If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) And IsListMatchesExactly(GetOrderedSplittedSpecialPermList, AdvancedPermissions, AllSamePerm, SpecialPermNotInList) AndAlso ar.IsInherited Then
                                            DidUserHaveAllowPremission = True
                                        End If
                                        If String.Equals(a, sAccountName, StringComparison.InvariantCultureIgnoreCase) And IsListMatchesExactly(GetOrderedSplittedSpecialPermList, AdvancedPermissions, AllSamePerm, SpecialPermNotInList) AndAlso ar.IsInherited = False Then
                                            DidUserHaveAllowPremission = True
                                        End If
                                    Next

                                    ' Without ExactPermissions, one shared entry sets
                                    ' DidUserHaveAllowPremission for any account and ends the rule
                                    ' loop. With ExactPermissions, a full IsListMatchesExactly
                                    ' match ends it. The Exit For at the ElseIf leaves the rule
                                    ' loop, so getUserHavePerm keeps only what earlier rules
                                    ' added.
                                    If ExactPermissions = False Then
                                        For Each a As String In GetOrderedSplittedSpecialPermList
                                            For Each s As String In AdvancedPermissions
                                                If String.Equals(a, s, StringComparison.InvariantCultureIgnoreCase) Then
                                                    DidUserHaveAllowPremission = True
                                                    MatchesAdvancedPerm = True
                                                    Exit For
                                                End If
                                            Next
                                            If MatchesAdvancedPerm Then
                                                Exit For
                                            End If
                                        Next

                                    ElseIf IsListMatchesExactly(GetOrderedSplittedSpecialPermList, AdvancedPermissions, AllSamePerm, SpecialPermNotInList) Then
                                        DidUserHaveAllowPremission = True
                                        Exit For
                                    End If
                                    If MatchesAdvancedPerm Then
                                        Exit For
                                    End If
                                End If
                            End If

                        Next


                        ' DidUserHaveDeniedPremission is recomputed only when a basic or common
                        ' filter is set. With ShowExactAccount every filter account must have been
                        ' collected; otherwise one is enough. For example, with filter a, b and a
                        ' collected, the result is False in the first case and True in the second.
                        If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                            If ShowExactAccount Then
                                If mdictFilterAccounts.Count = getUserHavePerm.Count Then
                                    DidUserHaveDeniedPremission = True
                                Else
                                    DidUserHaveDeniedPremission = False
                                End If
                            Else
                                If getUserHavePerm.Count > 0 Then
                                    DidUserHaveDeniedPremission = True
                                Else
                                    DidUserHaveDeniedPremission = False
                                End If
                            End If

                        End If
                    End If
                End If
            End If

            ' This runs before the access type 3 check and before the writer choice below, and
            ' both of those test mdictFilterAccounts.Count. OnlyUsers or OnlyGroup therefore makes
            ' them behave as if no account filter were set.
            If OnlyUsers Or OnlyGroup Then
                mdictFilterAccounts.Clear()
            End If
            ' In mode 3 with no account filter and no permission filter, the flags simply record
            ' whether the ACL has any inherited rule and any explicit rule. A folder with only
            ' inherited rules gives DidGrpHaveAllowPremission True and
            ' DidWellknownSidHaveAllowPremission False. An empty rule list leaves both False.
            If InheritanceMode = 3 AndAlso mdictFilterAccounts.Count <= 0 AndAlso Not (BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Or AdvancedPermissions.Count > 0) Then
                DidWellknownSidHaveAllowPremission = False
                DidGrpHaveAllowPremission = False
                For Each ar As FileSystemAccessRule In rules
                    If ar.IsInherited Then
                        DidGrpHaveAllowPremission = True
                    Else
                        DidWellknownSidHaveAllowPremission = True
                    End If
                Next
            End If

            ' And binds tighter than Or in VB, so this reads as (ACLSelectAccount And
            ' NotExactAccount) Or NotExact.
            If ACLSelectAccount And NotExactAccount Or NotExact Then

                If NotExactAccount Or NotExact Then
                    ' A match found by the filter passes suppresses the folder. With a non-empty
                    ' account filter and DidUserHaveDeniedPremission, or with NotExact and
                    ' DidUserHaveAllowPremission, control jumps past the writer and nothing is
                    ' written for this folder.
                    If (mdictFilterAccounts.Count > 0 And DidUserHaveDeniedPremission) Or (NotExact And DidUserHaveAllowPremission) Then
                        GoTo exitPR
                    Else
                        SearchAllItemsPermissionFromDictionary(sAus, sAdug, sAdsutr, sAusp, sAgp, sAugp, sAwks, sAcec, sAwkz1, sReportField1, sReportField2, sFolderPath, sReportField4, sReportField5, TYPE_FOLDER, DidGrpHaveAllowPremission, DidWellknownSidHaveAllowPremission, DidUserHaveAllowPremission)
                    End If
exitPR:
                End If
            Else
                ' An account filter selects SearchForSpecificUsersPermissionFromDictionary, which is not given
                ' DidUserHaveAllowPremission.
                If mdictFilterAccounts.Count > 0 Then
                    SearchForSpecificUsersPermissionFromDictionary(sAus, sAdug, sAdsutr, sAusp, sAgp, sAugp, sAwks, sAcec, sAwkz1, sReportField1, sReportField2, sFolderPath, sReportField4, sReportField5, TYPE_FOLDER, DidGrpHaveAllowPremission, DidWellknownSidHaveAllowPremission)
                Else
                    ' This branch is also reached after OnlyUsers or OnlyGroup has emptied the
                    ' account filter, so those options always take the all-items writer here.
                    SearchAllItemsPermissionFromDictionary(sAus, sAdug, sAdsutr, sAusp, sAgp, sAugp, sAwks, sAcec, sAwkz1, sReportField1, sReportField2, sFolderPath, sReportField4, sReportField5, TYPE_FOLDER, DidGrpHaveAllowPremission, DidWellknownSidHaveAllowPremission, DidUserHaveAllowPremission)
                End If
            End If

        Catch ex As Exception
            ' Inside a VB Catch block, Err.Number and Err.Description reflect the caught
            ' exception. Logging replaces rethrowing, so an unreadable folder produces a log line
            ' instead of stopping the caller.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceListForFolder")
        Finally
            ' The Finally block also runs after the GoTo skip and after the Catch block. Assigning
            ' Nothing to a Boolean stores False, and all of these are locals, so the assignments
            ' only drop references before the method returns.
            sAcec = Nothing
            sAwks = Nothing
            sAdug = Nothing
            sAus = Nothing
            sAgp = Nothing
            sAusp = Nothing
            Acl = Nothing
            rules = Nothing
            sAceTypeDesc = Nothing
            sAccountName = Nothing
            bsdServer = Nothing
            sBasicperm = Nothing
            sWksp = Nothing
            bsdDesc = Nothing
            DidGrpHaveAllowPremission = Nothing
            DidWellknownSidHaveAllowPremission = Nothing
            DidUserHaveDeniedPremission = Nothing
            DidUserHaveAllowPremission = Nothing
        End Try
    End Sub

#End Region

End Class
