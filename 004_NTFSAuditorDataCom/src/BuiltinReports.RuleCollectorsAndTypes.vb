' Converts the access rules of a file-system security descriptor into per-account dictionaries for
' the built-in reports, and declares the interop structures, access-mask enums and data holders
' that the report code passes around. A collector is given a rule collection, a server name, a
' parent BuiltinReports and its dictionaries, and CollectRule is then called once per rule index.
' Each call asks the parent to classify the rule's SID and render its rights, then appends that
' text under a key built from the SID plus an allow/deny, inherited/explicit suffix.
' NestedGroupTask pairs one GroupMemeberInfo with the parent so that nested-group membership can
' be resolved as one unit of work. The remaining enums and structures hold Win32 numeric values
' whose layout must match the native definitions.
Imports Pelvera.NTFSAuditor.DynamicAccessControl.mGlob
Imports System.DirectoryServices
Imports System.Runtime.CompilerServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Threading.Tasks.Dataflow
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports DocumentFormat.OpenXml
Imports Pelvera.NTFSAuditor.SCOM
Imports System.Text
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Data.SqlClient

Partial Public Class BuiltinReports

    Partial Friend Class AccessRuleCollector
        ''' <summary>
        ''' Maps a group or alias SID string plus one of four suffixes to the rights text collected
        ''' for it. Inherited rules use the ALLOW or DENY constants as the suffix, and explicit
        ''' rules use the literals "$AllowNI" and "$DenyNI".
        ''' </summary>
        Public dictGroupPermissions As Dictionary(Of String, String)
        ''' <summary>
        ''' Read by index in CollectRule. Every entry must be a FileSystemAccessRule whose
        ''' IdentityReference is a SecurityIdentifier, otherwise the CType casts there throw
        ''' InvalidCastException.
        ''' </summary>
        Public rules As AuthorizationRuleCollection
        ''' <summary>
        ''' Set of the distinct group and alias SID strings seen, with the SID stored as both key
        ''' and value. It is filled for allow and deny rules alike.
        ''' </summary>
        Public dictGroups As Dictionary(Of String, String)
        ''' <summary>
        ''' Set of the distinct SIDs classified as "User", keyed and valued by the SID string. It is
        ''' filled for both allow and deny rules.
        ''' </summary>
        Public dictUsers As Dictionary(Of String, String)
        ''' <summary>
        ''' Set of the distinct SIDs classified as "Well Known Sid", keyed and valued by the SID
        ''' string.
        ''' </summary>
        Public dictWellKnownSids As Dictionary(Of String, String)
        ''' <summary>
        ''' Passed to TranslateAccountSid for every rule, so account types are resolved relative to
        ''' this server.
        ''' </summary>
        Public strServerName As String
        ''' <summary>
        ''' Uses the same four-suffix key scheme as dictGroupPermissions, for SIDs classified as
        ''' "User".
        ''' </summary>
        Public dictUserPermissions As Dictionary(Of String, String)
        ''' <summary>
        ''' Uses the same four-suffix key scheme as dictGroupPermissions, for SIDs classified as
        ''' "Well Known Sid".
        ''' </summary>
        Public dictWellKnownPermissions As Dictionary(Of String, String)
        ''' <summary>
        ''' Supplies SID translation and access-mask rendering. It must be assigned before
        ''' CollectRule runs, or the first call throws NullReferenceException.
        ''' </summary>
        Public parent As BuiltinReports

        ''' <summary>
        ''' Records rule i. The parent resolves the SID to an account type and renders the rights.
        ''' The type then selects one SID-set dictionary and one permission dictionary, and the
        ''' allow/deny and inherited flags select the key suffix. Every field must be set first, and
        ''' i must lie from 0 to rules.Count - 1. Dictionary is not synchronized, so concurrent
        ''' calls must not share these dictionaries without a lock.
        ''' </summary>
        Public Sub CollectRule(ByVal i As Integer)
            Dim rule As FileSystemAccessRule = CType(Me.rules(i), FileSystemAccessRule)
            Dim strRights As String
            Dim strAccountType As String = String.Empty
            Dim strAccountName As String = String.Empty
            strRights = String.Empty
            ' strAccountType drives every branch below. If it stays empty, or holds anything other
            ' than "Alias", "Group", "User" or "Well Known Sid", the call records nothing.
            ' strAccountName is not read again in this method.
            Me.parent.TranslateAccountSid(CType(rule.IdentityReference, SecurityIdentifier), Me.strServerName, strAccountName, strAccountType, "")
            ' The rendered text is stored exactly as returned, and merging adds no separator. Any
            ' delimiter between the rights of separate rules must already be part of this string.
            strRights = Me.parent.InterpretAccessMask(rule.FileSystemRights)
            ' Every rule that is not Allow falls to the outer ElseIf chain. That chain mirrors
            ' this block with the DENY and "$DenyNI" suffixes.
            If rule.AccessControlType = AccessControlType.Allow Then
                ' "Alias" and "Group" both feed the group dictionaries, so reports cannot tell the
                ' two apart from these maps.
                If strAccountType = "Alias" Or strAccountType = "Group" Then
                    ' The check precedes Add because Dictionary.Add throws ArgumentException on an
                    ' existing key. A SID that appears in several rules is therefore listed once.
                    If Not Me.dictGroups.ContainsKey(rule.IdentityReference.Value) Then
                        Me.dictGroups.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                    End If
                    ' Inherited and explicit rules for one SID go under different keys. A single
                    ' SID can therefore own up to four entries in a permission dictionary:
                    ' inherited allow, explicit allow, inherited deny and explicit deny.
                    If rule.IsInherited Then
                        ' The first rule seen for a key stores its rights text unchanged.
                        If Not Me.dictGroupPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                            Me.dictGroupPermissions.Add(rule.IdentityReference.Value & ALLOW, strRights)
                        Else
                            Dim strExisting As String = String.Empty
                            Dim sbRights As New StringBuilder()
                            Me.dictGroupPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, strExisting)
                            ' The new rights go in front of the old ones. If the key holds "Read"
                            ' and this rule renders "Write", the entry becomes "WriteRead", so the
                            ' most recently processed rule comes first.
                            sbRights.Append(strRights).Append(strExisting)
                            Me.dictGroupPermissions(rule.IdentityReference.Value & ALLOW) = sbRights.ToString()
                            sbRights = Nothing
                            strExisting = Nothing
                        End If
                    ElseIf Not Me.dictGroupPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                        Me.dictGroupPermissions.Add(rule.IdentityReference.Value & "$AllowNI", strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictGroupPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictGroupPermissions(rule.IdentityReference.Value & "$AllowNI") = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                ElseIf strAccountType = "User" Then
                    If Not Me.dictUsers.ContainsKey(rule.IdentityReference.Value) Then
                        Me.dictUsers.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                    End If
                    ' An inherited allow rule for a user is keyed with the ALLOW constant; an
                    ' explicit one falls through to "$AllowNI".
                    If rule.IsInherited Then
                        If Not Me.dictUserPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                            Me.dictUserPermissions.Add(rule.IdentityReference.Value & ALLOW, strRights)
                        Else
                            Dim strExisting As String = String.Empty
                            Dim sbRights As New StringBuilder()
                            Me.dictUserPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, strExisting)
                            ' Prepends, as in the group branch, so repeated inherited allow rules
                            ' for one user read newest first.
                            sbRights.Append(strRights).Append(strExisting)
                            Me.dictUserPermissions(rule.IdentityReference.Value & ALLOW) = sbRights.ToString()
                            sbRights = Nothing
                            strExisting = Nothing
                        End If
                    ElseIf Not Me.dictUserPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                        Me.dictUserPermissions.Add(rule.IdentityReference.Value & "$AllowNI", strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictUserPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictUserPermissions(rule.IdentityReference.Value & "$AllowNI") = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                ElseIf strAccountType = "Well Known Sid" Then
                    If Not Me.dictWellKnownSids.ContainsKey(rule.IdentityReference.Value) Then
                        Me.dictWellKnownSids.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                    End If
                    If rule.IsInherited Then
                        If Not Me.dictWellKnownPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                            Me.dictWellKnownPermissions.Add(rule.IdentityReference.Value & ALLOW, strRights)
                        Else
                            Dim strExisting As String = String.Empty
                            Dim sbRights As New StringBuilder()
                            Me.dictWellKnownPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, strExisting)
                            ' Same newest-first concatenation as the other branches.
                            sbRights.Append(strRights).Append(strExisting)
                            Me.dictWellKnownPermissions(rule.IdentityReference.Value & ALLOW) = sbRights.ToString()
                            sbRights = Nothing
                            strExisting = Nothing
                        End If
                    ElseIf Not Me.dictWellKnownPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                        Me.dictWellKnownPermissions.Add(rule.IdentityReference.Value & "$AllowNI", strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictWellKnownPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictWellKnownPermissions(rule.IdentityReference.Value & "$AllowNI") = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                End If
            ElseIf strAccountType = "Alias" Or strAccountType = "Group" Then
                If Not Me.dictGroups.ContainsKey(rule.IdentityReference.Value) Then
                    Me.dictGroups.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                End If
                ' The DENY suffix keeps inherited deny text separate from allow text for the same
                ' SID, so allow and deny rights never merge into one string.
                If rule.IsInherited Then
                    If Not Me.dictGroupPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                        Me.dictGroupPermissions.Add(rule.IdentityReference.Value & DENY, strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictGroupPermissions.TryGetValue(rule.IdentityReference.Value & DENY, strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictGroupPermissions(rule.IdentityReference.Value & DENY) = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                ElseIf Not Me.dictGroupPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                    Me.dictGroupPermissions.Add(rule.IdentityReference.Value & "$DenyNI", strRights)
                Else
                    Dim strExisting As String = String.Empty
                    Dim sbRights As New StringBuilder()
                    Me.dictGroupPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strExisting)
                    sbRights.Append(strRights).Append(strExisting)
                    Me.dictGroupPermissions(rule.IdentityReference.Value & "$DenyNI") = sbRights.ToString()
                    sbRights = Nothing
                    strExisting = Nothing
                End If
            ElseIf strAccountType = "User" Then
                If Not Me.dictUsers.ContainsKey(rule.IdentityReference.Value) Then
                    Me.dictUsers.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                End If
                If rule.IsInherited Then
                    If Not Me.dictUserPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                        Me.dictUserPermissions.Add(rule.IdentityReference.Value & DENY, strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictUserPermissions.TryGetValue(rule.IdentityReference.Value & DENY, strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictUserPermissions(rule.IdentityReference.Value & DENY) = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                ElseIf Not Me.dictUserPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                    Me.dictUserPermissions.Add(rule.IdentityReference.Value & "$DenyNI", strRights)
                Else
                    Dim strExisting As String = String.Empty
                    Dim sbRights As New StringBuilder()
                    Me.dictUserPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strExisting)
                    sbRights.Append(strRights).Append(strExisting)
                    Me.dictUserPermissions(rule.IdentityReference.Value & "$DenyNI") = sbRights.ToString()
                    sbRights = Nothing
                    strExisting = Nothing
                End If
            ElseIf strAccountType = "Well Known Sid" Then
                If Not Me.dictWellKnownSids.ContainsKey(rule.IdentityReference.Value) Then
                    Me.dictWellKnownSids.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                End If
                If rule.IsInherited Then
                    If Not Me.dictWellKnownPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                        Me.dictWellKnownPermissions.Add(rule.IdentityReference.Value & DENY, strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictWellKnownPermissions.TryGetValue(rule.IdentityReference.Value & DENY, strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictWellKnownPermissions(rule.IdentityReference.Value & DENY) = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                ElseIf Not Me.dictWellKnownPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                    Me.dictWellKnownPermissions.Add(rule.IdentityReference.Value & "$DenyNI", strRights)
                Else
                    Dim strExisting As String = String.Empty
                    Dim sbRights As New StringBuilder()
                    Me.dictWellKnownPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strExisting)
                    sbRights.Append(strRights).Append(strExisting)
                    Me.dictWellKnownPermissions(rule.IdentityReference.Value & "$DenyNI") = sbRights.ToString()
                    sbRights = Nothing
                    strExisting = Nothing
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Has the same fields as AccessRuleCollector, and its CollectRule applies the same
    ''' classification and key format. Dictionaries filled by either class can be read the same way,
    ''' and the same preconditions on fields, index range and concurrency apply.
    ''' </summary>
    Friend Class AccessRuleCollector2
        Public dictGroupPermissions As Dictionary(Of String, String)
        Public rules As AuthorizationRuleCollection
        Public dictGroups As Dictionary(Of String, String)
        Public dictUsers As Dictionary(Of String, String)
        Public dictWellKnownSids As Dictionary(Of String, String)
        Public strServerName As String
        Public dictUserPermissions As Dictionary(Of String, String)
        Public dictWellKnownPermissions As Dictionary(Of String, String)
        Public parent As BuiltinReports

        ''' <summary>
        ''' Example: suppose a group SID has one inherited allow rule and one explicit deny rule.
        ''' Two calls leave dictGroups with the SID once, and dictGroupPermissions with SID &amp;
        ''' ALLOW and SID &amp; "$DenyNI", each holding one rule's rights text.
        ''' </summary>
        Public Sub CollectRule(ByVal i As Integer)
            Dim rule As FileSystemAccessRule = CType(Me.rules(i), FileSystemAccessRule)
            Dim strRights As String
            Dim strAccountType As String = String.Empty
            Dim strAccountName As String = String.Empty
            strRights = String.Empty
            ' All classification below depends on the account type set by this call. An
            ' unrecognised or empty type leaves every dictionary untouched.
            Me.parent.TranslateAccountSid(CType(rule.IdentityReference, SecurityIdentifier), Me.strServerName, strAccountName, strAccountType, "")
            strRights = Me.parent.InterpretAccessMask(rule.FileSystemRights)
            ' Allow rules are handled here. Every other AccessControlType goes to the deny chain
            ' that starts at the outer ElseIf.
            If rule.AccessControlType = AccessControlType.Allow Then
                If strAccountType = "Alias" Or strAccountType = "Group" Then
                    If Not Me.dictGroups.ContainsKey(rule.IdentityReference.Value) Then
                        Me.dictGroups.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                    End If
                    If rule.IsInherited Then
                        If Not Me.dictGroupPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                            Me.dictGroupPermissions.Add(rule.IdentityReference.Value & ALLOW, strRights)
                        Else
                            Dim strExisting As String = String.Empty
                            Dim sbRights As New StringBuilder()
                            Me.dictGroupPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, strExisting)
                            ' Prepending means the dictionary text for a key lists its rules in
                            ' reverse order of the indexes processed.
                            sbRights.Append(strRights).Append(strExisting)
                            Me.dictGroupPermissions(rule.IdentityReference.Value & ALLOW) = sbRights.ToString()
                            sbRights = Nothing
                            strExisting = Nothing
                        End If
                    ElseIf Not Me.dictGroupPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                        Me.dictGroupPermissions.Add(rule.IdentityReference.Value & "$AllowNI", strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictGroupPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictGroupPermissions(rule.IdentityReference.Value & "$AllowNI") = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                ElseIf strAccountType = "User" Then
                    If Not Me.dictUsers.ContainsKey(rule.IdentityReference.Value) Then
                        Me.dictUsers.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                    End If
                    If rule.IsInherited Then
                        If Not Me.dictUserPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                            Me.dictUserPermissions.Add(rule.IdentityReference.Value & ALLOW, strRights)
                        Else
                            Dim strExisting As String = String.Empty
                            Dim sbRights As New StringBuilder()
                            Me.dictUserPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, strExisting)
                            sbRights.Append(strRights).Append(strExisting)
                            Me.dictUserPermissions(rule.IdentityReference.Value & ALLOW) = sbRights.ToString()
                            sbRights = Nothing
                            strExisting = Nothing
                        End If
                    ElseIf Not Me.dictUserPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                        Me.dictUserPermissions.Add(rule.IdentityReference.Value & "$AllowNI", strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictUserPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictUserPermissions(rule.IdentityReference.Value & "$AllowNI") = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                ElseIf strAccountType = "Well Known Sid" Then
                    If Not Me.dictWellKnownSids.ContainsKey(rule.IdentityReference.Value) Then
                        Me.dictWellKnownSids.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                    End If
                    If rule.IsInherited Then
                        If Not Me.dictWellKnownPermissions.ContainsKey(rule.IdentityReference.Value & ALLOW) Then
                            Me.dictWellKnownPermissions.Add(rule.IdentityReference.Value & ALLOW, strRights)
                        Else
                            Dim strExisting As String = String.Empty
                            Dim sbRights As New StringBuilder()
                            Me.dictWellKnownPermissions.TryGetValue(rule.IdentityReference.Value & ALLOW, strExisting)
                            sbRights.Append(strRights).Append(strExisting)
                            Me.dictWellKnownPermissions(rule.IdentityReference.Value & ALLOW) = sbRights.ToString()
                            sbRights = Nothing
                            strExisting = Nothing
                        End If
                    ElseIf Not Me.dictWellKnownPermissions.ContainsKey(rule.IdentityReference.Value & "$AllowNI") Then
                        Me.dictWellKnownPermissions.Add(rule.IdentityReference.Value & "$AllowNI", strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictWellKnownPermissions.TryGetValue(rule.IdentityReference.Value & "$AllowNI", strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictWellKnownPermissions(rule.IdentityReference.Value & "$AllowNI") = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                End If
            ElseIf strAccountType = "Alias" Or strAccountType = "Group" Then
                If Not Me.dictGroups.ContainsKey(rule.IdentityReference.Value) Then
                    Me.dictGroups.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                End If
                If rule.IsInherited Then
                    If Not Me.dictGroupPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                        Me.dictGroupPermissions.Add(rule.IdentityReference.Value & DENY, strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictGroupPermissions.TryGetValue(rule.IdentityReference.Value & DENY, strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictGroupPermissions(rule.IdentityReference.Value & DENY) = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                ElseIf Not Me.dictGroupPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                    Me.dictGroupPermissions.Add(rule.IdentityReference.Value & "$DenyNI", strRights)
                Else
                    Dim strExisting As String = String.Empty
                    Dim sbRights As New StringBuilder()
                    Me.dictGroupPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strExisting)
                    sbRights.Append(strRights).Append(strExisting)
                    Me.dictGroupPermissions(rule.IdentityReference.Value & "$DenyNI") = sbRights.ToString()
                    sbRights = Nothing
                    strExisting = Nothing
                End If
            ElseIf strAccountType = "User" Then
                If Not Me.dictUsers.ContainsKey(rule.IdentityReference.Value) Then
                    Me.dictUsers.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                End If
                If rule.IsInherited Then
                    If Not Me.dictUserPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                        Me.dictUserPermissions.Add(rule.IdentityReference.Value & DENY, strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictUserPermissions.TryGetValue(rule.IdentityReference.Value & DENY, strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictUserPermissions(rule.IdentityReference.Value & DENY) = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                ElseIf Not Me.dictUserPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                    Me.dictUserPermissions.Add(rule.IdentityReference.Value & "$DenyNI", strRights)
                Else
                    Dim strExisting As String = String.Empty
                    Dim sbRights As New StringBuilder()
                    Me.dictUserPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strExisting)
                    sbRights.Append(strRights).Append(strExisting)
                    Me.dictUserPermissions(rule.IdentityReference.Value & "$DenyNI") = sbRights.ToString()
                    sbRights = Nothing
                    strExisting = Nothing
                End If
            ElseIf strAccountType = "Well Known Sid" Then
                If Not Me.dictWellKnownSids.ContainsKey(rule.IdentityReference.Value) Then
                    Me.dictWellKnownSids.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                End If
                If rule.IsInherited Then
                    If Not Me.dictWellKnownPermissions.ContainsKey(rule.IdentityReference.Value & DENY) Then
                        Me.dictWellKnownPermissions.Add(rule.IdentityReference.Value & DENY, strRights)
                    Else
                        Dim strExisting As String = String.Empty
                        Dim sbRights As New StringBuilder()
                        Me.dictWellKnownPermissions.TryGetValue(rule.IdentityReference.Value & DENY, strExisting)
                        sbRights.Append(strRights).Append(strExisting)
                        Me.dictWellKnownPermissions(rule.IdentityReference.Value & DENY) = sbRights.ToString()
                        sbRights = Nothing
                        strExisting = Nothing
                    End If
                ElseIf Not Me.dictWellKnownPermissions.ContainsKey(rule.IdentityReference.Value & "$DenyNI") Then
                    Me.dictWellKnownPermissions.Add(rule.IdentityReference.Value & "$DenyNI", strRights)
                Else
                    Dim strExisting As String = String.Empty
                    Dim sbRights As New StringBuilder()
                    Me.dictWellKnownPermissions.TryGetValue(rule.IdentityReference.Value & "$DenyNI", strExisting)
                    sbRights.Append(strRights).Append(strExisting)
                    Me.dictWellKnownPermissions(rule.IdentityReference.Value & "$DenyNI") = sbRights.ToString()
                    sbRights = Nothing
                    strExisting = Nothing
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Pairs one GroupMemeberInfo with the BuiltinReports instance that can expand it, so a
    ''' nested-group lookup can be stored and started later through Run.
    ''' </summary>
    Friend Class NestedGroupTask
        ''' <summary>
        ''' Holds a reference to the member record. Copies made by the constructor share this
        ''' object, so changes made through one task are visible to the other.
        ''' </summary>
        Public memberInfo As GroupMemeberInfo
        Public parent As BuiltinReports

        ''' <summary>
        ''' This is the only constructor. A fresh task is created with New(Nothing), which leaves
        ''' both fields Nothing, and its public fields are then set. Given an existing task, it
        ''' copies both references without cloning the member record.
        ''' </summary>
        Public Sub New(ByVal other As NestedGroupTask)
            If other IsNot Nothing Then
                Me.memberInfo = other.memberInfo
                Me.parent = other.parent
            End If
        End Sub

        ''' <summary>
        ''' Passes eleven memberInfo properties to GetMemberShipInformationForNestedGroups in a
        ''' fixed positional order, with False as the final argument. memberInfo and parent must
        ''' both be set, or Run throws NullReferenceException.
        ''' </summary>
        Public Sub Run()
            Me.parent.GetMemberShipInformationForNestedGroups(Me.memberInfo.objType, Me.memberInfo.strSidValue, Me.memberInfo.ServerName, Me.memberInfo.strShareName, Me.memberInfo.strFolderName, Me.memberInfo.strFolderPath, Me.memberInfo.strPermission, Me.memberInfo.strIsInherited, Me.memberInfo.strApplyTo, Me.memberInfo.strAccessType, Me.memberInfo.strDomainName, False)
        End Sub
    End Class

    ''' <summary>
    ''' Managed mirror of the Win32 DOMAIN_CONTROLLER_INFO structure. A VB Structure is laid out
    ''' sequentially, so the field order and marshal types must stay exactly as they are for native
    ''' code to fill it correctly.
    ''' </summary>
    Private Structure DOMAIN_CONTROLLER_INFO
        ''' <summary>
        ''' LPWStr marshals each of these strings as a pointer to null-terminated UTF-16 text.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> _
        Public DomainControllerName As String
        <MarshalAs(UnmanagedType.LPWStr)> _
        Public DomainControllerAddress As String
        ''' <summary>
        ''' U4 marshals the enum as a 32-bit unsigned value, matching the width of the native field.
        ''' </summary>
        <MarshalAs(UnmanagedType.U4)> _
        Public DomainControllerAddressType As DcAddressType
        ''' <summary>
        ''' A Guid is a 16-byte blittable value embedded directly in the structure at this position.
        ''' </summary>
        Public DomainGuid As Guid
        <MarshalAs(UnmanagedType.LPWStr)> _
        Public DomainName As String
        <MarshalAs(UnmanagedType.LPWStr)> _
        Public DnsForestName As String
        <MarshalAs(UnmanagedType.U4)> _
        Public Flags As DcFlags
        <MarshalAs(UnmanagedType.LPWStr)> _
        Public DcSiteName As String
        <MarshalAs(UnmanagedType.LPWStr)> _
        Public ClientSiteName As String
    End Structure

    ''' <summary>
    ''' The generic access bits occupy the top four bits of a 32-bit access mask. Because the enum
    ''' is Integer, GENERIC_READ (&amp;H80000000) is the sign bit and reads as -2147483648, so range
    ''' comparisons give wrong results and bits must be tested with And.
    ''' </summary>
    Public Enum GenericRights As Integer
        GENERIC_READ = &H80000000
        GENERIC_WRITE = &H40000000
        GENERIC_EXECUTE = &H20000000
        GENERIC_ALL = &H10000000
    End Enum

    ''' <summary>
    ''' CharSet.Unicode makes the single String field marshal as a pointer to UTF-16 text. The
    ''' structure is therefore IntPtr.Size bytes, and an array of them advances by one pointer per
    ''' element.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
Public Structure LOCALGROUP_USERS_INFO_0
        Public GroupName As String
    End Structure

    ''' <summary>
    ''' Also a single Unicode string pointer, so its size is IntPtr.Size bytes, like
    ''' LOCALGROUP_USERS_INFO_0.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
Public Structure LOCALGROUP_MEMBERS_INFO_3
        Public strname As String
    End Structure

    ''' <summary>
    ''' File-specific masks that correspond to the generic rights. They are written in decimal, so
    ''' the hex equivalents are given per member for comparison with FileSystemRights values.
    ''' </summary>
    Public Enum MappedGenericRights As Integer
        ''' <summary>
        ''' 1179808 = &amp;H1200A0, which is ExecuteFile (&amp;H20) + ReadAttributes (&amp;H80) +
        ''' ReadPermissions (&amp;H20000) + Synchronize (&amp;H100000).
        ''' </summary>
        FILE_GENERIC_EXECUTE = 1179808
        ''' <summary>
        ''' 1179785 = &amp;H120089, the same number as FileSystemRights.Read Or
        ''' FileSystemRights.Synchronize.
        ''' </summary>
        FILE_GENERIC_READ = 1179785
        ''' <summary>
        ''' 1179926 = &amp;H120116, the same number as FileSystemRights.Write Or ReadPermissions Or
        ''' Synchronize.
        ''' </summary>
        FILE_GENERIC_WRITE = 1179926
        ''' <summary>
        ''' 2032127 = &amp;H1F01FF, the same number as FileSystemRights.FullControl.
        ''' </summary>
        FILE_GENERIC_ALL = 2032127
    End Enum

    ''' <summary>
    ''' Relative identifiers of built-in domain groups. A full SID is the domain SID, a hyphen, then
    ''' the decimal RID; for example, DOMAIN_USERS (&amp;H201) is 513, giving a SID that ends in
    ''' "-513".
    ''' </summary>
    Public Enum RID As Integer
        DOMAIN_USERS = &H201
        DOMAIN_CONTROLLERS = &H204
        DOMAIN_COMPUTERS = &H203
        DOMAIN_GUESTS = &H202
        DOMAIN_CERT_ADMINS = &H205
        DOMAIN_SCHEMA_ADMINS = &H206
    End Enum

    ''' <summary>
    ''' Only SidTypeUser has an explicit value, and each later member is one greater: Group 2,
    ''' Domain 3, Alias 4, WellKnownGroup 5, DeletedAccount 6, Invalid 7, Unknown 8, Computer 9.
    ''' Inserting or reordering members would shift every later value away from the native
    ''' SID_NAME_USE numbering.
    ''' </summary>
    Public Enum SID_USE As Integer

        SidTypeUser = 1

        SidTypeGroup


        SidTypeDomain


        SidTypeAlias


        SidTypeWellKnownGroup


        SidTypeDeletedAccount


        SidTypeInvalid


        SidTypeUnknown


        SidTypeComputer

    End Enum

    ''' <summary>
    ''' Declared as UInteger, matching the U4 marshalling of the DomainControllerAddressType field
    ''' that uses it.
    ''' </summary>
    Private Enum DcAddressType As UInteger
        DS_INET_ADDRESS = 1
        DS_NETBIOS_ADDRESS = 2
    End Enum

    ''' <summary>
    ''' Single-bit flags meant to be combined with Or. DS_FLAGS_NONE is 0, so an And test against it
    ''' is always zero.
    ''' </summary>
    Private Enum DcFlags As Integer
        DS_FLAGS_NONE = 0
        DS_FORCE_REDISCOVERY = 1
        DS_DIRECTORY_SERVICE_REQUIRED = 16
        DS_DIRECTORY_SERVICE_PREFERRED = 32
        DS_GC_SERVER_REQUIRED = 64
        DS_PDC_REQUIRED = 128
        DS_BACKGROUND_ONLY = 256
        DS_IP_REQUIRED = 512
        DS_KDC_REQUIRED = 1024
        DS_TIMESERV_REQUIRED = 2048
        DS_WRITABLE_REQUIRED = 4096
        DS_GOOD_TIMESERV_PREFERRED = 8192
        DS_AVOID_SELF = 16384
        DS_ONLY_LDAP_NEEDED = 32768
        DS_IS_FLAT_NAME = 65536
        DS_IS_DNS_NAME = 131072
        DS_RETURN_DNS_NAME = &H40000000
        ''' <summary>
        ''' &amp;H80000000 does not fit a positive Integer, so this member is negative. As with the
        ''' other flags, test it with And rather than by ordering.
        ''' </summary>
        DS_RETURN_FLAT_NAME = &H80000000
    End Enum

End Class

''' <summary>
''' Plain holder of three string properties describing an account named in an access entry. Nothing
''' is validated, and each property stays Nothing until it is set.
''' </summary>
Public Class ACE_Details
    Private _strUserName As String
    Public Property strUserName() As String
        Get
            Return Me._strUserName
        End Get
        Set(ByVal value As String)
            Me._strUserName = value
        End Set
    End Property

    Private _strType As String
    Public Property strType() As String
        Get
            Return Me._strType
        End Get
        Set(ByVal value As String)
            Me._strType = value
        End Set
    End Property

    Private _strDomainName As String
    Public Property strDomainName() As String
        Get
            Return Me._strDomainName
        End Get
        Set(ByVal value As String)
            Me._strDomainName = value
        End Set
    End Property
End Class

''' <summary>
''' Groups the domain, domain-controller name, credentials, server name and two flags that describe
''' how a domain is reached. String properties start as Nothing and Boolean properties start as
''' False.
''' </summary>
Public Class DomainDCInfo
    Private _DomainName As String
    Public Property DomainName() As String
        Get
            Return Me._DomainName
        End Get
        Set(ByVal value As String)
            Me._DomainName = value
        End Set
    End Property

    Private _DCName As String
    Public Property DCName() As String
        Get
            Return Me._DCName
        End Get
        Set(ByVal value As String)
            Me._DCName = value
        End Set
    End Property

    Private _UserName As String
    Public Property UserName() As String
        Get
            Return Me._UserName
        End Get
        Set(ByVal value As String)
            Me._UserName = value
        End Set
    End Property

    Private _Password As String
    Public Property Password() As String
        Get
            Return Me._Password
        End Get
        Set(ByVal value As String)
            Me._Password = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False until set.
    ''' </summary>
    Private _IsLocal As Boolean
    Public Property IsLocal() As Boolean
        Get
            Return Me._IsLocal
        End Get
        Set(ByVal value As Boolean)
            Me._IsLocal = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False, so an instance counts as lacking rights until a caller sets this
    ''' explicitly.
    ''' </summary>
    Private _IsHasRights As Boolean
    Public Property IsHasRights() As Boolean
        Get
            Return Me._IsHasRights
        End Get
        Set(ByVal value As Boolean)
            Me._IsHasRights = value
        End Set
    End Property

    Private _ServerName As String
    Public Property ServerName() As String
        Get
            Return Me._ServerName
        End Get
        Set(ByVal value As String)
            Me._ServerName = value
        End Set
    End Property
End Class

''' <summary>
''' Carries the context of one permission entry into nested-group expansion: where it applies, who
''' it names and what rights it grants. NestedGroupTask.Run reads objType, strSidValue, ServerName,
''' strShareName, strFolderName, strFolderPath, strPermission, strIsInherited, strApplyTo,
''' strAccessType and strDomainName from it.
''' </summary>
Public Class GroupMemeberInfo
    Private _strSidValue As String
    Public Property strSidValue() As String
        Get
            Return Me._strSidValue
        End Get
        Set(ByVal value As String)
            Me._strSidValue = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text rather than Boolean and forwarded unchanged by NestedGroupTask.Run.
    ''' </summary>
    Private _strIsInherited As String
    Public Property strIsInherited() As String
        Get
            Return Me._strIsInherited
        End Get
        Set(ByVal value As String)
            Me._strIsInherited = value
        End Set
    End Property

    Private _strAccessType As String
    Public Property strAccessType() As String
        Get
            Return Me._strAccessType
        End Get
        Set(ByVal value As String)
            Me._strAccessType = value
        End Set
    End Property

    Private _strAccountType As String
    Public Property strAccountType() As String
        Get
            Return Me._strAccountType
        End Get
        Set(ByVal value As String)
            Me._strAccountType = value
        End Set
    End Property

    Private _strObjectSIDValue As String
    Public Property strObjectSIDValue() As String
        Get
            Return Me._strObjectSIDValue
        End Get
        Set(ByVal value As String)
            Me._strObjectSIDValue = value
        End Set
    End Property

    Private _strPermission As String
    Public Property strPermission() As String
        Get
            Return Me._strPermission
        End Get
        Set(ByVal value As String)
            Me._strPermission = value
        End Set
    End Property

    Private _strApplyTo As String
    Public Property strApplyTo() As String
        Get
            Return Me._strApplyTo
        End Get
        Set(ByVal value As String)
            Me._strApplyTo = value
        End Set
    End Property

    Private _ServerName As String
    Public Property ServerName() As String
        Get
            Return Me._ServerName
        End Get
        Set(ByVal value As String)
            Me._ServerName = value
        End Set
    End Property
    Private _strFolderPath As String
    Public Property strFolderPath() As String
        Get
            Return Me._strFolderPath
        End Get
        Set(ByVal value As String)
            Me._strFolderPath = value
        End Set
    End Property
    Private _strFolderName As String
    Public Property strFolderName() As String
        Get
            Return Me._strFolderName
        End Get
        Set(ByVal value As String)
            Me._strFolderName = value
        End Set
    End Property
    Private _strShareName As String
    Public Property strShareName() As String
        Get
            Return Me._strShareName
        End Get
        Set(ByVal value As String)
            Me._strShareName = value
        End Set
    End Property


    ''' <summary>
    ''' Defaults to False until set.
    ''' </summary>
    Private _IncludegroupMembership As Boolean
    Public Property IncludegroupMembership() As Boolean
        Get
            Return Me._IncludegroupMembership
        End Get
        Set(ByVal value As Boolean)
            Me._IncludegroupMembership = value
        End Set
    End Property
    ''' <summary>
    ''' The type is fully qualified as NTFSSecurityManagementSuiteCommon.mGlob.ObjectType, which
    ''' names it explicitly and separately from the DynamicAccessControl mGlob imported at the top
    ''' of the file.
    ''' </summary>
    Private _objType As NTFSSecurityManagementSuiteCommon.mGlob.ObjectType
    Public Property objType() As NTFSSecurityManagementSuiteCommon.mGlob.ObjectType
        Get
            Return Me._objType
        End Get
        Set(ByVal value As NTFSSecurityManagementSuiteCommon.mGlob.ObjectType)
            Me._objType = value
        End Set
    End Property
    Private _strDomainName As String
    Public Property strDomainName() As String
        Get
            Return Me._strDomainName
        End Get
        Set(ByVal value As String)
            Me._strDomainName = value
        End Set
    End Property
End Class
