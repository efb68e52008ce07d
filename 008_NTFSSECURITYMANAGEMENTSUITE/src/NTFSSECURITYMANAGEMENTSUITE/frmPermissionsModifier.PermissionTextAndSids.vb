' Reads NTFS access rules for a file or folder into the shared mGlob.shareEnum list, shows them in
' the account grids, and converts between the grid and combo selections and the InheritanceFlags,
' PropagationFlags and FileSystemRights values of an access rule. LoadPathPermissions sends a path
' to the file or directory loader. LoadShareRows and ShowSelectedShareInfo read the shared entries
' back by account name and Index, and the summary functions rebuild rights masks from the "Check"
' cells of PermissionsGrid and RightsGrid to describe the state before and after an edit.
' GetSidValue and GetAccountSid resolve an account name to a string SID through LookupAccountName,
' trying several server names and, if needed, first confirming remote registry access or opening a
' connection. Most methods catch their own exceptions and log them through mGlob.WriteToLog
' instead of rethrowing.
Imports System.IO
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPermissionsModifier
    Inherits Form

#Region "Private Members"

#End Region

#Region "##Constants##"

#End Region

#Region "Variable Declarations"
    ''' <summary>
    ''' Passed to CheckSessionStatus as its mode switch: the value "Y" lets a failed registry check
    ''' fall back to opening a network connection, while any other value only checks registry
    ''' access.
    ''' </summary>
    Private _isPowerExport As String
#End Region

#Region "Functions and Suroutines"

    ''' <summary>
    '''  Procedure to load the share entries into the grids
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadShareRows()
        ' Both grids are cleared first, so each call rebuilds them entirely from the current
        ' contents of mGlob.shareEnum.Shares; an empty Shares array leaves both grids empty.
        SelectionGrid.Rows.Clear()
        SecondaryGrid.Rows.Clear()
        Dim itemFound As Boolean = False

        ' SelectionGrid gets one row per distinct account name, in first-seen order, while
        ' SecondaryGrid gets one row for every entry, so an account holding three rules shows once
        ' on the left and three times on the right.
        For s = 0 To mGlob.shareEnum.Shares.Length - 1
            If SelectionGrid.Rows.Count = 0 Then
                ' The first row is added with the account name only; rows added later in the loop
                ' also carry the entry's Index in the second column.
                SelectionGrid.Rows.Add(mGlob.shareEnum.Shares(s).AccountName)
            Else
                ' Linear search of the names already listed, compared with Object.Equals, so the
                ' match is exact and case-sensitive; itemFound is reset on every miss and only
                ' stays True when the loop exits on a match.
                For i As Integer = 0 To SelectionGrid.Rows.Count - 1
                    If (Object.Equals(SelectionGrid(0, i).Value, mGlob.shareEnum.Shares(s).AccountName)) Then
                        itemFound = True
                        Exit For
                    Else
                        itemFound = False
                    End If
                Next
                If (itemFound = False) Then SelectionGrid.Rows.Add(mGlob.shareEnum.Shares(s).AccountName, mGlob.shareEnum.Shares(s).Index)
            End If

            ' Each detail row holds the name, "Allow"/"Deny", "Yes"/"No" for inheritance, and the
            ' Index that ShowSelectedShareInfo later uses, together with the name, to find the
            ' exact entry.
            SecondaryGrid.Rows.Add(mGlob.shareEnum.Shares(s).AccountName, FormatAccessType(mGlob.shareEnum.Shares(s).AccessType), FormatInheritedFlag(mGlob.shareEnum.Shares(s).Isinherited), mGlob.shareEnum.Shares(s).Index)
        Next
    End Sub

    ''' <summary>
    ''' Get shorts value based on flag value
    ''' </summary>
    ''' <paramname="myFlag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FormatInheritedFlag(ByVal myFlag As Boolean) As String
        ' The text is stored in the form's shared _reportFolder field and then returned, so
        ' calling this also overwrites that field with "Yes" or "No".
        Dim myStr As String = String.Empty
        If myFlag = True Then
            _reportFolder = "Yes"
        Else
            _reportFolder = "No"
        End If
        Return _reportFolder
    End Function

    ''' <summary>
    '''  Get shorts value based on flag value
    ''' </summary>
    ''' <paramname="myFlag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FormatAccessType(ByVal myFlag As Short) As String
        Dim myStr As String = String.Empty

        ' AccessControlType.Allow is 0 and Deny is 1, so any nonzero value is reported as "Deny";
        ' for example 1 gives "Deny" and 0 gives "Allow".
        If myFlag <> 0 Then
            myStr = "Deny"
        Else
            myStr = "Allow"
        End If
        Return myStr
    End Function

    ''' <summary>
    ''' Procedure to load users for the file
    ''' </summary>
    ''' <paramname="_filePath"></param>
    ''' <remarks></remarks>
    Private Sub LoadUsersForFile(ByVal _filePath As String)
        Try
            Dim accessRule As System.Security.AccessControl.FileSystemAccessRule
            Dim fileSecurity As System.Security.AccessControl.FileSecurity
            ' Only the Access section (the DACL) is requested, which is all that the protection
            ' check and the rule enumeration below need.
            fileSecurity = System.IO.File.GetAccessControl(_filePath, Security.AccessControl.AccessControlSections.Access)

            ' A protected DACL means inheritance from the parent is turned off, so the
            ' apply-to-all checkbox mirrors it: protected unchecks it, unprotected checks it.
            If fileSecurity.AreAccessRulesProtected Then
                ApplyToAllCheckBox.Checked = False
            Else
                ApplyToAllCheckBox.Checked = True
            End If
            ' For a UNC path such as \\srv\share\a.txt this gives "srv", so account SIDs are
            ' translated against that server; for a local path it gives an empty string.
            Dim servername As String = GetServerNameFromUNCPath(_filePath)

            'Get the access rules from the fileSecurity object.
            For Each accessRule In fileSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                ' TranslateAccountSid also fills the shared _translatedDomainName and
                ' _translatedAccountName fields.
                Dim sResult As String = TranslateAccountSid(accessRule.IdentityReference, servername, _translatedDomainName, _translatedAccountName)
                ' When the name cannot be resolved, the raw SID is appended so that different
                ' unknown accounts stay distinct in the grids, e.g. "Unknown
                ' Account(S-1-5-21-...)"; both branches then add the same rule fields.
                If String.Equals(sResult, "Unknown Account", StringComparison.InvariantCultureIgnoreCase) Then
                    sResult = sResult & "(" & accessRule.IdentityReference.ToString & ")"
                    mGlob.shareEnum.Add(_filePath, sResult, accessRule.FileSystemRights, CShort(accessRule.AccessControlType), CShort(accessRule.InheritanceFlags), CShort(accessRule.PropagationFlags), accessRule.IsInherited, accessRule.IdentityReference)
                Else
                    mGlob.shareEnum.Add(_filePath, sResult, accessRule.FileSystemRights, CShort(accessRule.AccessControlType), CShort(accessRule.InheritanceFlags), CShort(accessRule.PropagationFlags), accessRule.IsInherited, accessRule.IdentityReference)
                End If
            Next accessRule

            ' Runs only after every rule has been added to mGlob.shareEnum, since the grids are
            ' filled from that list.
            Me.FillAccountGrid(SelectionGrid, SecondaryGrid)
        Catch ex As Exception
            ' Failures are recorded in the form's error state and the ErrorDescription list as
            ' well as logged, so the caller can report them after the load.
            IsErrorFreeStatus = False
            ErrorDescription.Add(Err.Description)
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadUsersforFile")
        End Try
    End Sub

    ''' <summary>
    ''' Function to pass the servername based in incoming server
    ''' </summary>
    ''' <paramname="ShareFolderUNCPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetServerNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim strServerName As String = String.Empty
        Try
            ' Only paths that start with two backslashes are parsed; anything else, such as
            ' "C:\data", returns the empty string.
            If ShareFolderUNCPath.StartsWith("\\") Then
                ' "\\srv\share\dir" becomes "srv\share\dir", and the first segment of the split,
                ' "srv", is the result; a path of just "\\" yields an empty name.
                strServerName = ShareFolderUNCPath.Remove(0, 2)
                Dim myArray As String() = Split(strServerName, "\")
                strServerName = myArray(0)
            End If
        Catch ex As Exception
            ' A Nothing path throws on StartsWith; the error is logged and the empty string is
            ' returned.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerNameFromUNCPath")
        End Try

        Return strServerName
    End Function

    ''' <summary>
    ''' Procedure to get security information for the file
    ''' </summary>
    ''' <paramname="accname"></param>
    ''' <paramname="index"></param>
    ''' <remarks></remarks>
    Private Sub ShowSelectedShareInfo(ByVal accname As String, ByVal index As Integer)
        Try
            ' Both the account name (exact, case-sensitive) and the Index must match, because one
            ' account can own several entries; only the first match is shown, and with no match
            ' nothing changes.
            For i As Integer = 0 To mGlob.shareEnum.Shares.Length - 1
                If (String.Equals(accname, mGlob.shareEnum.Shares(i).AccountName) And index = mGlob.shareEnum.Shares(i).Index) Then
                    GridPanel.Show()
                    GridPanel.BringToFront()
                    ' Passes the stored rights, access type, inherited flag, and the inheritance
                    ' and propagation values (as Shorts) of the chosen entry to fill the rights
                    ' grid and the apply-onto controls.
                    ShowSecurityInfo(mGlob.shareEnum.Shares(i).sharepath, mGlob.shareEnum.Shares(i).Permissions, mGlob.shareEnum.Shares(i).AccessType, mGlob.shareEnum.Shares(i).Isinherited, mGlob.shareEnum.Shares(i).inheritanceflag, mGlob.shareEnum.Shares(i).Propagationflag)
                    Return
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSecurityInfo")
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to show security info
    ''' </summary>
    ''' <paramname="sharepath"></param>
    ''' <paramname="Permissions"></param>
    ''' <paramname="accesstype"></param>
    ''' <paramname="isinherited"></param>
    ''' <remarks></remarks>
    Private Sub ShowSecurityInfo(ByVal sharepath As String, ByVal Permissions As System.Security.AccessControl.FileSystemRights, ByVal accesstype As Short, ByVal isinherited As Boolean, ByVal inheritanceflag As Short, ByVal PropagationFlag As Short)
        Try
            ' Access type 0 is Allow, so Allow entries fill the advanced rights grid directly, and
            ' any other value goes to the Deny handler; both receive the inherited flag.
            If accesstype = 0 Then
                Call ApplyAdvancedRights(Permissions, isinherited)
            Else
                Call CollectandcheckDenypermissionsforAdvanced(Permissions, isinherited)
            End If

            Dim isImmediatedirectchecked As Boolean
            ' Here the propagation value is the scope argument and the inheritance value is the
            ' sub-scope argument of GetAppliesToText.
            Dim applyontotext As String = GetAppliesToText(sharepath, PropagationFlag, inheritanceflag)
            ' Values 1 and 3 have the NoPropagateInherit bit set, which is what
            ' GetselectedPropagationflag adds when the immediate-only box is checked; 0 and 2
            ' leave the box unchecked.
            If PropagationFlag = 0 Or PropagationFlag = 2 Then
                isImmediatedirectchecked = False
            Else
                isImmediatedirectchecked = True
            End If

            ButtonPanel.Visible = True
            cmboxRightsOption.Text = applyontotext
            InheritanceCheckBox.Checked = isImmediatedirectchecked
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowSecurityinfo")
        End Try


    End Sub

    ''' <summary>
    ''' Function to get the apply onto text
    ''' </summary>
    ''' <paramname="_directoryPath"></param>
    ''' <paramname="_applyontoScope"></param>
    ''' <paramname="_applyontoSubscope"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAppliesToText(ByVal _directoryPath As String, ByVal _applyontoScope As Short, ByVal _applyontoSubscope As Short) As String
        Dim applyontoText As String = String.Empty
        Dim bIsSpecialPermissionFound As Boolean = True


        ' Since the flag is always True, each test reduces to a plain And of the two conditions;
        ' the sub-scope is the inheritance value (ContainerInherit 1, ObjectInherit 2) and the
        ' scope is the propagation value (NoPropagateInherit 1, InheritOnly 2).
        If (_applyontoSubscope = 0 And _applyontoScope = 0) = bIsSpecialPermissionFound Then
            ' With no inheritance and no propagation the rule covers only the object itself, so
            ' the text depends on whether the path is a folder or a file.
            If System.IO.Directory.Exists(_directoryPath) Then
                applyontoText = "This folder only"
            Else
                applyontoText = "Files only"

            End If

        ElseIf (_applyontoSubscope = 3 And _applyontoScope = 0) = bIsSpecialPermissionFound OrElse (_applyontoSubscope = 3 And _applyontoScope = 1) = bIsSpecialPermissionFound Then
            applyontoText = "This folder, subfolders and files"


        ElseIf (_applyontoSubscope = 1 And _applyontoScope = 0) = bIsSpecialPermissionFound OrElse (_applyontoSubscope = 1 And _applyontoScope = 1) = bIsSpecialPermissionFound Then
            applyontoText = "This folder and subfolders"

        ElseIf (_applyontoSubscope = 2 And _applyontoScope = 0) = bIsSpecialPermissionFound OrElse (_applyontoSubscope = 2 And _applyontoScope = 1) = bIsSpecialPermissionFound Then
            applyontoText = "This folder and files"
        ElseIf (_applyontoSubscope = 3 And _applyontoScope = 2) = bIsSpecialPermissionFound OrElse (_applyontoSubscope = 3 And _applyontoScope = 3) = bIsSpecialPermissionFound Then
            applyontoText = "Subfolders and files only"

        ElseIf (_applyontoSubscope = 1 And _applyontoScope = 2) = bIsSpecialPermissionFound OrElse (_applyontoSubscope = 1 And _applyontoScope = 3) = bIsSpecialPermissionFound Then
            applyontoText = "Subfolders only"

        ElseIf (_applyontoSubscope = 2 And _applyontoScope = 2) = bIsSpecialPermissionFound OrElse (_applyontoSubscope = 2 And _applyontoScope = 3) = bIsSpecialPermissionFound Then
            applyontoText = "Files only"

        End If
        ' Combinations not listed, such as inheritance 0 with propagation 1, fall through every
        ' branch and return an empty string.
        Return applyontoText
    End Function

    ''' <summary>
    '''  Procedures to get permission status before update
    ''' </summary>
    ''' <paramname="accname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPermissionsBeforeUpdate(ByVal accname As String) As String
        Try

            'load shares
            _aceTypeNames.Clear()
            For shareInex As Integer = 0 To mGlob.shareEnum.Shares.Length - 1
                If String.Equals(accname, mGlob.shareEnum.Shares(shareInex).AccountName, StringComparison.InvariantCultureIgnoreCase) Then
                    ' Only explicit entries with inheritance 3 and propagation 0 (the folder,
                    ' subfolders and files scope) that pass HasStandardRights are summarized.
                    If mGlob.shareEnum.Shares(shareInex).Isinherited = False And (mGlob.shareEnum.Shares(shareInex).inheritanceflag = 3 And mGlob.shareEnum.Shares(shareInex).Propagationflag = 0 And HasStandardRights(mGlob.shareEnum.Shares(shareInex).Permissions) = True) Then
                        If mGlob.shareEnum.Shares(shareInex).AccessType = AccessControlType.Allow Then
                            ' Only the first matching Allow entry and the first matching Deny
                            ' entry are kept; later ones with the same type are ignored, which
                            ' avoids a duplicate-key error on Add.
                            If _aceTypeNames.ContainsKey(AccessControlType.Allow) = False Then
                                _aceTypeNames.Add(AccessControlType.Allow, GetSeparatedRightsText(mGlob.shareEnum.Shares(shareInex).Permissions))
                            End If
                        Else
                            If _aceTypeNames.ContainsKey(AccessControlType.Deny) = False Then
                                _aceTypeNames.Add(AccessControlType.Deny, GetSeparatedRightsText(mGlob.shareEnum.Shares(shareInex).Permissions))
                            End If

                        End If

                    End If


                End If
            Next
            ' Returns text such as "Allow Permissions:...   Deny permissions:...   "; if an
            ' exception is caught, the function returns Nothing.
            Return SeparateAllowAndDenyPermissions(_aceTypeNames)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "permissionsBeforeUpdate")
        End Try
    End Function

    ''' <summary>
    ''' Procedure to get permission status before update for advance
    ''' </summary>
    ''' <paramname="arraylist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPermissionsBeforeUpdateForAdvance(ByVal arraylist As List(Of Integer)) As String
        Try

            _aceTypeNames.Clear()

            ' Each item is an index into mGlob.shareEnum.Shares, and inherited entries are
            ' skipped.
            For Each arrlistvalue As Integer In arraylist
                If mGlob.shareEnum.Shares(arrlistvalue).Isinherited = False Then
                    If mGlob.shareEnum.Shares(arrlistvalue).AccessType = AccessControlType.Allow Then


                        ' Unlike GetPermissionsBeforeUpdate, there is no ContainsKey check, so two
                        ' explicit entries of the same type in the list make Add throw; the catch
                        ' logs it and the function returns Nothing.
                        _aceTypeNames.Add(AccessControlType.Allow, GetSeparatedRightsText(mGlob.shareEnum.Shares(arrlistvalue).Permissions))
                    Else

                        _aceTypeNames.Add(AccessControlType.Deny, GetSeparatedRightsText(mGlob.shareEnum.Shares(arrlistvalue).Permissions))


                    End If
                End If
            Next

            Return SeparateAllowAndDenyPermissions(_aceTypeNames)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "permissionsBeforeUpdateforAdvance")
        End Try
    End Function

    ''' <summary>
    ''' Function to Seperate Allow and denypermissions
    ''' </summary>
    ''' <paramname="Specialpermission"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SeparateAllowAndDenyPermissions(ByVal Specialpermission As Dictionary(Of Short, String)) As String
        Dim bulder As New System.Text.StringBuilder
        Dim allowpermission As String = String.Empty
        Dim denypermission As String = String.Empty

        Try

            ' When a key is missing, TryGetValue leaves the string as Nothing, which VB string
            ' comparison treats as equal to String.Empty, so that part is left out.
            Specialpermission.TryGetValue(AccessControlType.Allow, allowpermission)
            ' Each part ends in three spaces, so with both present the result reads "Allow
            ' Permissions:X   Deny permissions:Y   ".
            If allowpermission <> String.Empty Then bulder.Append("Allow Permissions:").Append(allowpermission).Append("   ")
            Specialpermission.TryGetValue(AccessControlType.Deny, denypermission)
            If denypermission <> String.Empty Then bulder.Append("Deny permissions:").Append(denypermission).Append("   ")
            Return bulder.ToString
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeperateAllowandDenypermission")
        End Try
    End Function

    ''' <summary>
    ''' Procedure to get permission status after update
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPermissionsSummary() As String
        Dim specialperm As String = String.Empty
        ' Each call rescans the grid. The both-sides text is produced when the Allow and Deny
        ' masks share at least one bit, e.g. Allow FullControl with Deny Write; otherwise a
        ' nonzero Allow mask is reported before a nonzero Deny mask.
        If (tempComputeAllowedflag() And tempComputeDeniedflag()) <> 0 Then
            ' ToString on the FileSystemRights flags value gives the enum member names, not a
            ' number.
            specialperm = "Allow permissions:" + tempComputeAllowedflag().ToString + "   " + "Deny permissions:" + tempComputeDeniedflag().ToString
        ElseIf (tempComputeAllowedflag() Or tempComputeDeniedflag()) <> 0 Then
            If (tempComputeAllowedflag() <> 0) Then
                specialperm = "Allow permissions:" + tempComputeAllowedflag().ToString
            Else
                specialperm = "Deny permissions:" + tempComputeDeniedflag().ToString
            End If
        End If
        ' Returns an empty string when no state cell in PermissionsGrid is "Check".
        Return specialperm

    End Function

    ''' <summary>
    '''  Function to get permission status after update for advance
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPermissionsSummaryForAdvance() As String
        Dim specialperm As String = String.Empty
        ' Same decision as GetPermissionsSummary, but the masks come from the Allow and Deny
        ' columns of RightsGrid.
        If (ComputeAllowedflaginAdvance() And ComputeDeniedflaginAdvance()) <> 0 Then
            specialperm = "Allow permissions:" + ComputeAllowedflaginAdvance().ToString + "   " + "Deny permissions:" + ComputeDeniedflaginAdvance().ToString
        ElseIf (ComputeAllowedflaginAdvance() Or ComputeDeniedflaginAdvance()) <> 0 Then
            If (ComputeAllowedflaginAdvance() <> 0) Then
                specialperm = "Allow permissions:" + ComputeAllowedflaginAdvance().ToString
            Else
                specialperm = "Deny permissions:" + ComputeDeniedflaginAdvance().ToString
            End If
        End If
        Return specialperm

    End Function

    ''' <summary>
    ''' Function to get permission status after update
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAccessSummary() As String
        Dim specialperm As String = String.Empty
        ' Gives "Both" when the masks share a bit, "Allow" or "Deny" when only one side decides,
        ' and an empty string when nothing is checked.
        If (tempComputeAllowedflag() And tempComputeDeniedflag()) <> 0 Then
            specialperm = "Both"
        ElseIf (tempComputeAllowedflag() Or tempComputeDeniedflag()) <> 0 Then
            If (tempComputeAllowedflag() <> 0) Then
                specialperm = "Allow"
            Else
                specialperm = "Deny"
            End If
        End If
        Return specialperm

    End Function

    ''' <summary>
    ''' Function to show permission status after update for advance
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAllowOrDenyText() As String
        Dim specialperm As String = String.Empty
        ' There is no "Both" result here: any nonzero Allow mask gives "Allow", even if Deny cells
        ' are also checked.
        If (ComputeAllowedflaginAdvance() Or ComputeDeniedflaginAdvance()) <> 0 Then
            If (ComputeAllowedflaginAdvance() <> 0) Then
                specialperm = "Allow"
            Else
                specialperm = "Deny"
            End If
        End If
        Return specialperm

    End Function

    ''' <summary>
    ''' The rights whose state cell (column 3 allow, column 4 deny) is "Check": basic grid rows 0
    ''' to 4, advanced grid rows 0 to 18, in the row order ApplyPrimaryRights/ApplyAdvancedRights fill.
    ''' </summary>
    Private Function tempComputeAllowedflag() As FileSystemRights
        Return ComputeCheckedRights(PermissionsGrid, 3)
    End Function

    Private Function tempComputeDeniedflag() As FileSystemRights
        Return ComputeCheckedRights(PermissionsGrid, 4)
    End Function

    Private Function ComputeAllowedflaginAdvance() As FileSystemRights
        Return ComputeCheckedRights(RightsGrid, 3)
    End Function

    Private Function ComputeDeniedflaginAdvance() As FileSystemRights
        Return ComputeCheckedRights(RightsGrid, 4)
    End Function

    Private Function ComputeCheckedRights(ByVal grid As DataGridView, ByVal stateColumn As Integer) As FileSystemRights
        ' Index i is the right for grid row i; row 5 maps to 0, so a check in that row adds
        ' nothing to the mask.
        Dim rowRights() As FileSystemRights = {FileSystemRights.FullControl, FileSystemRights.Modify, FileSystemRights.ReadAndExecute, FileSystemRights.Read, FileSystemRights.Write, 0, _
            FileSystemRights.ExecuteFile, FileSystemRights.ReadData, FileSystemRights.ReadAttributes, FileSystemRights.ReadExtendedAttributes, FileSystemRights.WriteData, FileSystemRights.AppendData, _
            FileSystemRights.WriteAttributes, FileSystemRights.WriteExtendedAttributes, FileSystemRights.DeleteSubdirectoriesAndFiles, FileSystemRights.Delete, FileSystemRights.ReadPermissions, _
            FileSystemRights.ChangePermissions, FileSystemRights.TakeOwnership}
        Dim rights As FileSystemRights = 0
        ' Only rows present in both the grid and the table are read, so a five-row basic grid
        ' covers FullControl through Write and a shorter grid stops early.
        For intRow As Integer = 0 To Math.Min(grid.Rows.Count, rowRights.Length) - 1
            ' Rights are ORed, e.g. checks in rows 3 and 4 give Read Or Write; a cell holding any
            ' value other than "Check", including an empty one, adds nothing.
            If CStr(grid.Item(stateColumn, intRow).Value) = "Check" Then rights = rights Or rowRights(intRow)
        Next
        Return rights
    End Function

    ''' <summary>
    ''' Function to get servername based in servername
    ''' </summary>
    ''' <paramname="Username"></param>
    ''' <paramname="Path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSidValue(ByVal username As String, ByVal path As String) As String
        Dim sidvalue As String = String.Empty
        Dim Sid As String = String.Empty
        Try

            'Get Server name from path
            'Get Sid value
            _lastError = GetServerNameFromUNCPath(path)
            ' First attempt: look the account up on the server named in the UNC path; a local path
            ' passes an empty server name. A non-empty Sid counts as success, since VB treats
            ' Nothing and "" as equal.
            Sid = GetAccountSid(username, _lastError)
            If Sid <> Nothing Then

                sidvalue = Sid


                Return sidvalue
            Else
                'servername fromaccount
                _lastError = GetServerNameFromAccount(username)
                Sid = GetAccountSid(username, _lastError)
                If Sid <> Nothing Then

                    sidvalue = Sid


                Else
                    ' The domain prefix is stored in the shared _domainName field; the final
                    ' lookup below runs only when _lastError is non-empty.
                    _domainName = GetDomainNameFromAccount(username)

                    If _lastError <> Nothing Then
                        Sid = GetAccountSid(username, _lastError)
                        If Sid <> Nothing Then
                            sidvalue = Sid

                        End If

                    End If

                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSidValue")

        End Try

        ' Returns the string SID, or an empty string when every attempt fails or an exception is
        ' logged.
        Return sidvalue
    End Function

    ''' <summary>
    ''' Function to get domain name based on Account
    ''' </summary>
    ''' <paramname="Accountname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDomainNameFromAccount(ByVal Accountname As String) As String
        Dim DomainName As String = String.Empty

        Try

            ' Requires the backslash after the first character, so "CORP\jdoe" gives "CORP", while
            ' "jdoe" and "\jdoe" give an empty string.
            If Accountname.IndexOf("\") > 0 Then
                Dim myArray As String() = Split(Accountname, "\")
                DomainName = myArray(0)

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDomainNameFromAccount")
        End Try
        Return DomainName


    End Function
    ''' <summary>
    ''' Function to get servername based
    ''' </summary>
    ''' <paramname="Accountname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetServerNameFromAccount(ByVal Accountname As String) As String
        Dim ServerName As String = String.Empty

        Try
            ' No backslash check here: "jdoe" has no separator, so the whole account name is
            ' returned as the server name.
            Dim myArray As String() = Split(Accountname, "\")
            ServerName = myArray(0)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerNameFromAccount")
        End Try
        Return ServerName

    End Function

    ''' <summary>
    ''' Function to fetch account sid value
    ''' </summary>
    ''' <paramname="username"></param>
    ''' <paramname="systemname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAccountSid(ByVal username As String, ByVal systemname As String) As String
        Dim cbSid As Integer
        Dim cbReferencedDomainName As Integer
        Dim peUse As Integer
        Dim pSid As IntPtr
        Dim ptrSid As IntPtr = Nothing
        Dim returnSid As Boolean
        Dim Sid_returns, result As String

        Sid_returns = String.Empty
        Dim strSIDTmp As New System.Text.StringBuilder


        result = String.Empty
        Try
            ' First call with null buffers returns only the sizes needed for the SID and the
            ' domain name in cbSid and cbReferencedDomainName; the second call then fills a buffer
            ' of that size.
            returnSid = LookupAccountName(systemname, username, Nothing, cbSid, Nothing, cbReferencedDomainName, peUse)
            ' Unmanaged buffer for the binary SID; it is freed after the conversion, whether or
            ' not the lookup succeeded.
            pSid = System.Runtime.InteropServices.Marshal.AllocHGlobal(cbSid)
            strSIDTmp.EnsureCapacity(cbReferencedDomainName)

            returnSid = LookupAccountName(systemname, username, pSid, cbSid, Space(cbReferencedDomainName), cbReferencedDomainName, peUse)


            If returnSid Then
                ' ConvertSidToStringSid allocates a text SID such as "S-1-5-..." and returns its
                ' pointer in ptrSid; it is copied into a managed string and the native memory is
                ' freed.
                If ConvertSidToStringSid(pSid, ptrSid) Then


                    Dim myString As String = System.Runtime.InteropServices.Marshal.PtrToStringAuto(ptrSid)

                    result = myString

                    System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrSid)

                End If


            End If
            System.Runtime.InteropServices.Marshal.FreeHGlobal(pSid)
            ' A SID found on the first try is returned at once, without touching the remote
            ' server's session.
            If result <> "" Then
                Return result
            End If

            ' Retry only if a session to the server can be confirmed or created and its remote
            ' registry is reachable, then repeat the same two-call lookup.
            If result = "" AndAlso CheckSessionStatus(systemname, _isPowerExport) AndAlso IsRegistryAccessAllowed(systemname, DEFAULT_REGISTRY_PATH) Then
                returnSid = LookupAccountName(systemname, username, Nothing, cbSid, Nothing, cbReferencedDomainName, peUse)
                pSid = System.Runtime.InteropServices.Marshal.AllocHGlobal(cbSid)
                strSIDTmp.EnsureCapacity(cbReferencedDomainName)

                returnSid = LookupAccountName(systemname, username, pSid, cbSid, Space(cbReferencedDomainName), cbReferencedDomainName, peUse)


                If returnSid Then
                    If ConvertSidToStringSid(pSid, ptrSid) Then


                        Dim myString As String = System.Runtime.InteropServices.Marshal.PtrToStringAuto(ptrSid)

                        result = myString

                        System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrSid)

                    End If


                End If
                System.Runtime.InteropServices.Marshal.FreeHGlobal(pSid)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetAccountSid")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Function to check the session status
    ''' </summary>
    ''' <paramname="servername"></param>
    ''' <paramname="Ispowerexport"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckSessionStatus(ByVal servername As String, ByVal ispowerexport As String) As Boolean
        Dim result As Boolean = False
        Try
            ' In "Y" mode a reachable registry is enough; otherwise the user is asked to connect
            ' to the server, and that result is returned.
            If ispowerexport = "Y" Then
                If IsRegistryAccessAllowed(servername, DEFAULT_REGISTRY_PATH) Then
                    result = True
                    Return result
                End If
                If ShowWindowsConnectionDialog(0, servername) Then

                    result = True

                Else
                    result = False

                End If

                Return result
            Else
                ' In any other mode no connection is attempted, and the result is only whether the
                ' remote registry can be opened.
                If IsRegistryAccessAllowed(servername, DEFAULT_REGISTRY_PATH) Then
                    result = True

                End If
            End If

        Catch ex As Exception
            ' Errors are shown to the user in a message box instead of being logged, and the
            ' result stays False.
            MessageBox.Show(ex.Message, "Checkconenctionstatus")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Function to show windows connection dialog
    ''' </summary>
    ''' <paramname="handle"></param>
    ''' <paramname="Servername"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ShowWindowsConnectionDialog(ByVal handle As Integer, ByVal Servername As String) As Boolean
        Dim nr As NETRESOURCE = New NETRESOURCE
        Dim bool As Boolean = False
        Dim UNCname As String = String.Empty
        Try
            ' The connection target is the server root, e.g. "\\srv", not a share on it.
            UNCname = "\\" & Servername
            nr.dwType = 1
            nr.lpRemoteName = UNCname

            Dim registrypath As String = DEFAULT_REGISTRY_PATH
            ' If the registry can already be reached, no connection is made and True is returned.
            If IsRegistryAccessAllowed(Servername, registrypath) = False Then

                ' Passes the owner handle, null user and password, and the flag value 9;
                ' ThrowIfWin32Error turns any nonzero return code into a Win32Exception for the
                ' catch below.
                Dim retVal As Integer = WNetAddConnection3(handle, nr, Nothing, Nothing, 9)
                ThrowIfWin32Error(retVal)
                bool = True
                Return bool
            Else
                bool = True
            End If
        Catch ex As Exception

            ' On any failure a forced cancel of the "\\server" connection is tried, and the
            ' function returns False.
            Dim res As Integer = WNetCancelConnection2(UNCname, 0, True)
            bool = False
        End Try
        Return bool
    End Function

    ''' <summary>
    ''' Procedures toa thrown exception
    ''' </summary>
    ''' <paramname="errCode"></param>
    ''' <remarks></remarks>
    Private Sub ThrowIfWin32Error(ByVal errCode As Integer)
        ' Zero means success; any other Win32 code becomes a Win32Exception that carries the
        ' system message for that code.
        If (errCode <> 0) Then
            Throw New System.ComponentModel.Win32Exception(errCode)
        End If
    End Sub

    ''' <summary>
    ''' Function used to check the registry access allowed
    ''' </summary>
    ''' <paramname="strHostName"></param>
    ''' <paramname="Registrypath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean


        Dim reg As Microsoft.Win32.RegistryKey
        Dim blResult As Boolean = False
        ' Connect to the target computer's registry

        Try

            ' Opening the remote LocalMachine hive is the real test; the subkey is opened
            ' read-only and closed again, and a missing subkey (Nothing) still counts as access
            ' allowed.
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, strHostName)

                reg = key.OpenSubKey(Registrypath, False)
                If Not reg Is Nothing Then reg.Close()
            End Using
            blResult = True
            ' The result is returned through the function name; on an exception this assignment is
            ' skipped and the function returns its default, False.
            IsRegistryAccessAllowed = blResult
        Catch ex As Exception
            Dim Errnum As Long
            Dim ErrDesc As String
            Errnum = Err.Number


            ErrDesc = Err.Description
            ' Err.Number 5 is given an access-denied message; any other error gets the host name
            ' appended.
            If Err.Number = 5 Then
                ErrDesc = "Access is Denied for" & Space(1) & strHostName
            Else
                ErrDesc = ErrDesc & strHostName
            End If

            blResult = False
        End Try

    End Function

    ''' <summary>
    ''' Call speicfied method to fetch share permissions based on their type
    ''' </summary>
    ''' <paramname="Filepath"></param>
    ''' <remarks></remarks>
    Private Sub LoadPathPermissions(ByVal FilePath As String)
        ' Directories go to LoadUsersForDirectory and files to LoadUsersForFile; a path that is
        ' neither, or no longer exists, loads nothing.
        If System.IO.Directory.Exists(FilePath) Then

            LoadUsersForDirectory(FilePath)
        ElseIf System.IO.File.Exists(FilePath) Then

            LoadUsersForFile(FilePath)
        End If
    End Sub

    ''' <summary>
    ''' Get selected applyonto
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSelectedApplyonto() As String
        Dim applyonto As String = String.Empty
        Try
            ' Any other text is returned as typed; a case-insensitive match of the default option
            ' is returned in its canonical casing, e.g. "this folder, subfolders and files"
            ' becomes "This folder, subfolders and files".
            If Not String.Equals(cmboxRightsOption.Text.ToString(), "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase) Then

                applyonto = cmboxRightsOption.Text.ToString()
                Return applyonto
            Else

                applyonto = "This folder, subfolders and files"
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSelectedAceType")
        End Try

        Return applyonto
    End Function

    ''' <summary>
    ''' Sets the inheritance and propagation flags for the selected applyonto option
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetInheritanceAndPropagationFlags(ByVal applyonto As String, ByVal path As String, ByVal isappliedonsubfolders As Boolean, ByRef inheritanceflag As Short, ByRef PropagationFlag As Short)
        ' A plain file cannot pass rules on to children, so "Files only" on a file path gives
        ' inheritance 0 and propagation 0; on a folder it maps like any other option.
        If String.Equals("Files only", applyonto, StringComparison.InvariantCultureIgnoreCase) Then
            If Directory.Exists(path) Then
                inheritanceflag = GetselectedInheritenceflag(applyonto)
                PropagationFlag = GetselectedPropagationflag(applyonto, isappliedonsubfolders)
            Else
                inheritanceflag = 0
                PropagationFlag = 0
            End If

        Else
            ' Example: "Subfolders only" gives inheritance ContainerInherit (1), and with
            ' isappliedonsubfolders True the propagation value includes NoPropagateInherit (1).
            inheritanceflag = GetselectedInheritenceflag(applyonto)
            PropagationFlag = GetselectedPropagationflag(applyonto, isappliedonsubfolders)
        End If

    End Sub

    ''' <summary>
    ''' Get selected inheritence flag
    ''' </summary>
    ''' <paramname="SelectedApplyonto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetselectedInheritenceflag(ByVal SelectedApplyonto As String) As Integer

        ' Starts at InheritanceFlags.None (0) and adds ContainerInherit (1) and/or ObjectInherit
        ' (2), so the results are 0, 1, 2 or 3.
        Dim inheritanceflag As InheritanceFlags
        If (String.Equals(SelectedApplyonto, "This folder only", StringComparison.InvariantCultureIgnoreCase)) Then
            inheritanceflag += InheritanceFlags.None
        ElseIf (String.Equals(SelectedApplyonto, "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase)) Then

            inheritanceflag += InheritanceFlags.ContainerInherit


            inheritanceflag += InheritanceFlags.ObjectInherit

        ElseIf String.Equals(SelectedApplyonto, "This folder and subfolders", StringComparison.InvariantCultureIgnoreCase) Then
            inheritanceflag += InheritanceFlags.ContainerInherit
        ElseIf (String.Equals(SelectedApplyonto, "This folder and files", StringComparison.InvariantCultureIgnoreCase)) Then
            inheritanceflag += InheritanceFlags.ObjectInherit
        ElseIf (String.Equals(SelectedApplyonto, "Subfolders and files only", StringComparison.InvariantCultureIgnoreCase)) Then

            ' This gives 3, the same as "This folder, subfolders and files"; the inheritance value
            ' alone does not tell these two options apart, so the difference rests on the
            ' propagation flag.
            inheritanceflag += InheritanceFlags.ContainerInherit


            inheritanceflag += InheritanceFlags.ObjectInherit

        ElseIf (String.Equals(SelectedApplyonto, "Subfolders only", StringComparison.InvariantCultureIgnoreCase)) Then
            inheritanceflag += InheritanceFlags.ContainerInherit
        ElseIf (String.Equals(SelectedApplyonto, "Files only", StringComparison.InvariantCultureIgnoreCase)) Then
            inheritanceflag += InheritanceFlags.ObjectInherit
        Else


            ' Unrecognized text, including an empty combo, gets the full 3, the same as the
            ' default option.
            inheritanceflag += InheritanceFlags.ContainerInherit


            inheritanceflag += InheritanceFlags.ObjectInherit
        End If

        Return inheritanceflag

    End Function

    ''' <summary>
    ''' Function to get selected propogation flags
    ''' </summary>
    ''' <paramname="applyonto"></paramname="ImmediateDir"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetselectedPropagationflag(ByVal applyonto As String, ByVal ImmediateDir As Boolean) As Integer
        Dim propagationflag As PropagationFlags
        ' The base value comes from CollectPropagationflag; when only immediate children should
        ' inherit, NoPropagateInherit (1) is added, which is the bit ShowSecurityInfo reads back
        ' to check InheritanceCheckBox.
        If (ImmediateDir = False) Then
            propagationflag = CollectPropagationflag(applyonto)
        Else


            propagationflag = (CollectPropagationflag(applyonto)) + PropagationFlags.NoPropagateInherit
        End If
        ' Returned as Integer; SetInheritanceAndPropagationFlags stores it in a Short ByRef
        ' argument.
        Return CInt(propagationflag)

    End Function


#End Region


End Class
End Namespace
