' Fills the form's two permission grids from access entries held in mGlob.shareEnum.
' SelectMatchingShare picks the entries for one account and SID, and ApplyPathPermissions checks
' the path kind and flags for each one. It then passes the rights to ApplyPrimaryRights (columns 1
' and 3) or ApplySecondaryRights (columns 2 and 4) on the six-row PermissionsGrid that
' LoadBasicPermissionRows builds. ApplyAdvancedRights fills the nineteen-row RightsGrid that
' InitializeAdvancedPermissionGrid builds. Every method shares one cell convention: IconImages
' index 0 with "Check", index 1 with "Disable", or index 2 with "Uncheck". The grids must be built
' first, because the apply methods address cells by fixed row and column numbers and never clear
' them.
Imports NTFSSecurityManagementSuiteCommon
Imports System.ServiceProcess
Imports System.IO
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Runtime.InteropServices

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Marks PermissionsGrid for every stored entry whose account name and SID both match. Cells
    ''' are only ever set, never reset, so the rows must already be in their initial "Uncheck" state
    ''' from LoadBasicPermissionRows. Otherwise an earlier account's marks stay visible.
    ''' </summary>
    Private Sub SelectMatchingShare(ByVal accountname As String, ByVal s As SecurityIdentifier)
        Try

            ' The loop walks from the last entry to the first, so lower-index entries are applied
            ' last and win any cell they share. Example: if entry 3 grants Read explicitly and
            ' entry 0 grants Read as inherited, entry 3 first sets row 3 to "Check", then entry 0
            ' overwrites it with "Disable".
            For i As Integer = mGlob.shareEnum.Shares.Length - 1 To 0 Step -1

                ' String.Equals with no comparison argument is ordinal and case-sensitive, so the
                ' account name must match exactly, and the SID must match as well.
                If String.Equals(accountname, mGlob.shareEnum.Shares(i).AccountName) AndAlso s = mGlob.shareEnum.Shares(i).Sidvalue Then
                    lstindex.Add(mGlob.shareEnum.Shares(i).Index)
                    ' The entry's Index is recorded in both lstindex and SelectedAccount once per
                    ' match, so an account with several entries adds several items.
                    SelectedAccount.Add(mGlob.shareEnum.Shares(i).Index, mGlob.shareEnum.Shares(i).AccountName)
                    ' The panel is brought forward and shown again on each match. This has no
                    ' added effect after the first match but keeps the panel visible whenever any
                    ' entry matched.
                    ListPanel.BringToFront()
                    ListPanel.Show()
                    ' ApplyPathPermissions has no error handling of its own. An exception there,
                    ' such as a missing grid row, lands in the Catch below and stops the loop, so
                    ' the remaining entries are not applied.
                    ApplyPathPermissions(mGlob.shareEnum.Shares(i).sharepath, mGlob.shareEnum.Shares(i).Permissions, mGlob.shareEnum.Shares(i).AccessType, mGlob.shareEnum.Shares(i).Isinherited, mGlob.shareEnum.Shares(i).inheritanceflag, mGlob.shareEnum.Shares(i).Propagationflag)

                End If

            Next

        Catch ex As Exception
            ' Errors are only logged. The grid keeps whatever cells were set before the failure.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSecurityinfoBasic")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds PermissionsGrid with six rows in a fixed order. ApplyPrimaryRights,
    ''' ApplySecondaryRights and ApplyPathPermissions depend on that order: row 0 Full Control
    ''' through row 5 Special permissions.
    ''' </summary>
    Private Sub LoadBasicPermissionRows()
        PermissionsGrid.Rows.Clear()
        ' New String(5) gives indices 0 to 5, which is six elements, one per basic row.
        Dim permissions() As String = New String(5) {}
        permissions(0) = "Full Control"
        permissions(1) = "Modify"
        permissions(2) = "Read and Execute (List folder contents)"
        permissions(3) = "Read"
        permissions(4) = "Write"
        permissions(5) = "Special permissions"
        With PermissionsGrid
            For Each s As String In permissions
                ' Every row starts with image 2 in columns 1 and 2 and "Uncheck" in columns 3 and
                ' 4. This is the state the apply methods later overwrite. Unlike the advanced
                ' grid, the Special permissions row here also gets these values, so row 5 can be
                ' marked.
                .Rows.Add(s, IconImages.Images(2), IconImages.Images(2), "Uncheck", "Uncheck")
            Next
        End With
    End Sub
    ''' <summary>
    ''' Rebuilds RightsGrid with the six basic rows followed by thirteen advanced rows. Rows 6 to 18
    ''' match the individual rights that ApplyAdvancedRights checks, so the two lists must keep the
    ''' same order.
    ''' </summary>
    Private Sub InitializeAdvancedPermissionGrid()
        Try
            RightsGrid.Rows.Clear()
            ' New String(18) gives nineteen elements, indices 0 to 18.
            Dim permissions() As String = New String(18) {}
            permissions(0) = "Full Control"
            permissions(1) = "Modify"
            permissions(2) = "Read and Execute (List folder contents)"
            permissions(3) = "Read"
            permissions(4) = "Write"
            permissions(5) = "Special permissions"

            'Advanced Permissions 
            permissions(6) = "    Traverse Folder/Execute File"
            ' The leading spaces are part of the row text and indent the advanced rows under the
            ' basic ones. They are not trimmed anywhere here.
            permissions(7) = "    List Folder/Read Data"
            permissions(8) = "    Read Attributes"
            permissions(9) = "    Read Extended Attributes"
            permissions(10) = "    Create Files/Write Data"
            permissions(11) = "    Create Folders/Append Data"
            permissions(12) = "    Write Attributes"
            permissions(13) = "    Write Extended Attributes"
            permissions(14) = "    Delete Subfolders and Files"
            permissions(15) = "    Delete"
            permissions(16) = "    Read Permissions"
            permissions(17) = "    Change Permissions"
            permissions(18) = "    Take Ownership"

            ' All rows except Special permissions get the same initial images and "Uncheck" text
            ' as the basic grid.
            With RightsGrid
                For Each s As String In permissions
                    ' The case-insensitive comparison matches only row 5. That row is added with
                    ' its name alone, leaving its other cells empty, and ApplyAdvancedRights never
                    ' writes to row 5.
                    If Not String.Equals(s, "Special permissions", StringComparison.InvariantCultureIgnoreCase) Then
                        .Rows.Add(s, IconImages.Images(2), IconImages.Images(2), "Uncheck", "Uncheck")
                    Else
                        .Rows.Add(s)

                    End If
                Next

                ' Clears the highlight on the grid's current cell after the rows are added. If
                ' this throws, the Catch skips the combo box default below.
                .CurrentCell.Selected = False
            End With
            ' Sets the scope shown in the combo box to its default each time the grid is rebuilt.
            cmboxRightsOption.Text = "This folder, subfolders and files"
        Catch ex As Exception
            ' Failures are logged and the grid is left with however many rows were added.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InitializeAdvancedPermissionGridview")
        End Try
    End Sub
    ''' <summary>
    ''' Routes one entry's rights to a grid column pair. An acctype of 0 goes to columns 1 and 3,
    ''' and any other value goes to columns 2 and 4. If the path is neither an existing directory
    ''' nor an existing file, nothing is changed.
    ''' </summary>
    Private Sub ApplyPathPermissions(ByVal s As String, ByVal rule As FileSystemRights, ByVal acctype As Short, ByVal isinherited As Boolean, ByVal inheritflag As Short, ByVal propagateflag As Short)
        ' Directory.Exists is checked first, so a path that is a directory never reaches the file
        ' branch.
        If Directory.Exists(s) Then
            ' A directory entry shows its rights in rows 0 to 4 only when inheritflag is 3 and
            ' propagateflag is 0. Any other combination only marks the Special permissions row.
            If inheritflag = 3 And propagateflag = 0 Then
                If acctype = 0 Then

                    ApplyPrimaryRights(rule, isinherited)
                Else
                    ApplySecondaryRights(rule, isinherited)
                End If
            Else

                ' Rows 0 to 4 are untouched in this branch. Only row 5 gets image 1 and "Disable",
                ' whether or not the entry is inherited.
                If acctype = 0 Then
                    PermissionsGrid.Item(1, 5).Value = IconImages.Images(1)
                    PermissionsGrid.Item(3, 5).Value = "Disable"
                Else
                    PermissionsGrid.Item(2, 5).Value = IconImages.Images(1)
                    PermissionsGrid.Item(4, 5).Value = "Disable"

                End If

            End If
        ElseIf File.Exists(s) Then
            ' A file entry shows its rights in rows 0 to 4 only when both flags are 0. Any other
            ' combination only marks the Special permissions row.
            If inheritflag = 0 And propagateflag = 0 Then
                If acctype = 0 Then

                    ApplyPrimaryRights(rule, isinherited)
                Else
                    ApplySecondaryRights(rule, isinherited)
                End If
            Else

                If acctype = 0 Then
                    PermissionsGrid.Item(1, 5).Value = IconImages.Images(1)
                    PermissionsGrid.Item(3, 5).Value = "Disable"
                Else
                    PermissionsGrid.Item(2, 5).Value = IconImages.Images(1)
                    PermissionsGrid.Item(4, 5).Value = "Disable"

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes columns 1 and 3 of PermissionsGrid for rows 0 to 4. Each row is marked when every bit
    ''' of its named right is present in acl, so a wider right marks the narrower rows too. Example:
    ''' FullControl contains all bits of Modify, ReadAndExecute, Read and Write, so it marks rows 0
    ''' through 4.
    ''' </summary>
    Private Sub ApplyPrimaryRights(ByVal acl As FileSystemRights, ByVal isinherited As Boolean)

        ' (acl And X) = X is true only when all bits of X are set. A partial overlap, such as
        ' ReadData alone against Read, does not match.
        If (acl And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
            If isinherited Then
                PermissionsGrid.Item(1, 0).Value = IconImages.Images(1)
                PermissionsGrid.Item(3, 0).Value = "Disable"
            Else
                ' A non-inherited right gets image 0 with "Check". An inherited one gets image 1
                ' with "Disable", which keeps the two cases visually distinct.
                PermissionsGrid.Item(1, 0).Value = IconImages.Images(0)
                PermissionsGrid.Item(3, 0).Value = "Check"

            End If
        End If
        If (acl And FileSystemRights.Modify) = FileSystemRights.Modify Then
            If isinherited Then
                PermissionsGrid.Item(1, 1).Value = IconImages.Images(1)
                PermissionsGrid.Item(3, 1).Value = "Disable"
            Else
                PermissionsGrid.Item(1, 1).Value = IconImages.Images(0)
                PermissionsGrid.Item(3, 1).Value = "Check"

            End If
        End If
        If (acl And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
            If isinherited Then
                PermissionsGrid.Item(1, 2).Value = IconImages.Images(1)
                PermissionsGrid.Item(3, 2).Value = "Disable"
            Else
                PermissionsGrid.Item(1, 2).Value = IconImages.Images(0)
                PermissionsGrid.Item(3, 2).Value = "Check"

            End If
        End If
        If (acl And FileSystemRights.Read) = FileSystemRights.Read Then
            If isinherited Then
                PermissionsGrid.Item(1, 3).Value = IconImages.Images(1)
                PermissionsGrid.Item(3, 3).Value = "Disable"
            Else
                PermissionsGrid.Item(1, 3).Value = IconImages.Images(0)
                PermissionsGrid.Item(3, 3).Value = "Check"

            End If
        End If
        If (acl And FileSystemRights.Write) = FileSystemRights.Write Then
            If isinherited Then
                PermissionsGrid.Item(1, 4).Value = IconImages.Images(1)
                PermissionsGrid.Item(3, 4).Value = "Disable"
            Else
                PermissionsGrid.Item(1, 4).Value = IconImages.Images(0)
                PermissionsGrid.Item(3, 4).Value = "Check"

            End If
        End If

        ' When none of the five named rights is fully contained in acl, the entry holds only
        ' individual or partial bits. Example: acl = ReadData alone fails all five tests, so row 5
        ' gets image 1 and "Disable", regardless of isinherited.
        If Not ((acl And FileSystemRights.Write) = FileSystemRights.Write Or (acl And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Or (acl And FileSystemRights.Read) = FileSystemRights.Read Or (acl And FileSystemRights.Modify) = FileSystemRights.Modify Or (acl And FileSystemRights.FullControl) = FileSystemRights.FullControl) Then
            PermissionsGrid.Item(1, 5).Value = IconImages.Images(1)
            PermissionsGrid.Item(3, 5).Value = "Disable"
        End If


    End Sub
    ''' <summary>
    ''' Mirrors ApplyPrimaryRights with the same bit tests and row order. It writes columns 2 and 4
    ''' instead, so both column pairs can be marked for the same row by different entries.
    ''' </summary>
    Private Sub ApplySecondaryRights(ByVal acl As FileSystemRights, ByVal isinherited As Boolean)

        'deny 
        If (acl And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
            If isinherited Then

                ' Inherited entries use image 1 and "Disable", and explicit ones use image 0 and
                ' "Check", as in the first column pair.
                PermissionsGrid.Item(2, 0).Value = IconImages.Images(1)
                PermissionsGrid.Item(4, 0).Value = "Disable"
            Else

                PermissionsGrid.Item(2, 0).Value = IconImages.Images(0)
                PermissionsGrid.Item(4, 0).Value = "Check"
            End If
        End If
        If (acl And FileSystemRights.Modify) = FileSystemRights.Modify Then
            If isinherited Then

                PermissionsGrid.Item(2, 1).Value = IconImages.Images(1)
                PermissionsGrid.Item(4, 1).Value = "Disable"
            Else

                PermissionsGrid.Item(2, 1).Value = IconImages.Images(0)
                PermissionsGrid.Item(4, 1).Value = "Check"
            End If
        End If
        If (acl And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
            If isinherited Then

                PermissionsGrid.Item(2, 2).Value = IconImages.Images(1)
                PermissionsGrid.Item(4, 2).Value = "Disable"
            Else

                PermissionsGrid.Item(2, 2).Value = IconImages.Images(0)
                PermissionsGrid.Item(4, 2).Value = "Check"
            End If
        End If
        If (acl And FileSystemRights.Read) = FileSystemRights.Read Then
            If isinherited Then

                PermissionsGrid.Item(2, 3).Value = IconImages.Images(1)
                PermissionsGrid.Item(4, 3).Value = "Disable"
            Else

                PermissionsGrid.Item(2, 3).Value = IconImages.Images(0)
                PermissionsGrid.Item(4, 3).Value = "Check"
            End If
        End If
        If (acl And FileSystemRights.Write) = FileSystemRights.Write Then
            If isinherited Then

                PermissionsGrid.Item(2, 4).Value = IconImages.Images(1)
                PermissionsGrid.Item(4, 4).Value = "Disable"
            Else

                PermissionsGrid.Item(2, 4).Value = IconImages.Images(0)
                PermissionsGrid.Item(4, 4).Value = "Check"
            End If
        End If
        ' As in ApplyPrimaryRights, row 5 in this column pair is marked when acl fully contains
        ' none of the five named rights.
        If Not ((acl And FileSystemRights.Write) = FileSystemRights.Write Or (acl And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Or (acl And FileSystemRights.Read) = FileSystemRights.Read Or (acl And FileSystemRights.Modify) = FileSystemRights.Modify Or (acl And FileSystemRights.FullControl) = FileSystemRights.FullControl) Then

            PermissionsGrid.Item(2, 5).Value = IconImages.Images(1)
            PermissionsGrid.Item(4, 5).Value = "Disable"

        End If


    End Sub

    ''' <summary>
    ''' Writes only columns 1 and 3 of RightsGrid. Rows 0 to 4 are tested against the composite
    ''' rights and rows 6 to 18 against single rights, each with the same all-bits test. A composite
    ''' such as Modify therefore marks both its basic row and each advanced row whose bits it
    ''' contains.
    ''' </summary>
    Private Sub ApplyAdvancedRights(ByVal acl As FileSystemRights, ByVal isinherited As Boolean)
        Try
            ' Same bit test and cell convention as ApplyPrimaryRights. These writes target
            ' RightsGrid instead.
            If (acl And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
                If isinherited Then
                    RightsGrid.Item(1, 0).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 0).Value = "Disable"
                Else
                    RightsGrid.Item(1, 0).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 0).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.Modify) = FileSystemRights.Modify Then
                If isinherited Then
                    RightsGrid.Item(1, 1).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 1).Value = "Disable"
                Else
                    RightsGrid.Item(1, 1).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 1).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
                If isinherited Then
                    RightsGrid.Item(1, 2).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 2).Value = "Disable"
                Else
                    RightsGrid.Item(1, 2).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 2).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.Read) = FileSystemRights.Read Then
                If isinherited Then
                    RightsGrid.Item(1, 3).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 3).Value = "Disable"
                Else
                    RightsGrid.Item(1, 3).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 3).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.Write) = FileSystemRights.Write Then
                If isinherited Then
                    RightsGrid.Item(1, 4).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 4).Value = "Disable"
                Else
                    RightsGrid.Item(1, 4).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 4).Value = "Check"

                End If
            End If

            '' Advanced
            If (acl And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                ' The inner test repeats the outer one, so the row is set exactly when the outer
                ' test passes.
                If (acl And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                    If isinherited Then
                        RightsGrid.Item(1, 6).Value = IconImages.Images(1)
                        RightsGrid.Item(3, 6).Value = "Disable"
                    Else
                        RightsGrid.Item(1, 6).Value = IconImages.Images(0)
                        RightsGrid.Item(3, 6).Value = "Check"

                    End If
                End If
            End If
            If (acl And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                If (acl And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                    If isinherited Then
                        RightsGrid.Item(1, 7).Value = IconImages.Images(1)
                        RightsGrid.Item(3, 7).Value = "Disable"
                    Else
                        RightsGrid.Item(1, 7).Value = IconImages.Images(0)
                        RightsGrid.Item(3, 7).Value = "Check"

                    End If
                End If
            End If
            ' From here, each single right maps to one advanced row in the order
            ' InitializeAdvancedPermissionGrid adds them, ending at row 18.
            If (acl And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
                If isinherited Then
                    RightsGrid.Item(1, 8).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 8).Value = "Disable"
                Else
                    RightsGrid.Item(1, 8).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 8).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
                If isinherited Then
                    RightsGrid.Item(1, 9).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 9).Value = "Disable"
                Else
                    RightsGrid.Item(1, 9).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 9).Value = "Check"
                End If
            End If
            If (acl And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                If (acl And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                    If isinherited Then
                        RightsGrid.Item(1, 10).Value = IconImages.Images(1)
                        RightsGrid.Item(3, 10).Value = "Disable"
                    Else
                        RightsGrid.Item(1, 10).Value = IconImages.Images(0)
                        RightsGrid.Item(3, 10).Value = "Check"

                    End If
                End If
            End If
            If (acl And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                If (acl And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                    If isinherited Then
                        RightsGrid.Item(1, 11).Value = IconImages.Images(1)
                        RightsGrid.Item(3, 11).Value = "Disable"
                    Else
                        RightsGrid.Item(1, 11).Value = IconImages.Images(0)
                        RightsGrid.Item(3, 11).Value = "Check"

                    End If
                End If
            End If
            If (acl And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
                If isinherited Then
                    RightsGrid.Item(1, 12).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 12).Value = "Disable"
                Else
                    RightsGrid.Item(1, 12).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 12).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
                If isinherited Then
                    RightsGrid.Item(1, 13).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 13).Value = "Disable"
                Else
                    RightsGrid.Item(1, 13).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 13).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
                If isinherited Then
                    RightsGrid.Item(1, 14).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 14).Value = "Disable"
                Else
                    RightsGrid.Item(1, 14).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 14).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.Delete) = FileSystemRights.Delete Then
                If isinherited Then
                    RightsGrid.Item(1, 15).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 15).Value = "Disable"
                Else
                    RightsGrid.Item(1, 15).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 15).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                If isinherited Then
                    RightsGrid.Item(1, 16).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 16).Value = "Disable"
                Else
                    RightsGrid.Item(1, 16).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 16).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
                If isinherited Then
                    RightsGrid.Item(1, 17).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 17).Value = "Disable"
                Else
                    RightsGrid.Item(1, 17).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 17).Value = "Check"

                End If
            End If
            If (acl And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
                If isinherited Then
                    RightsGrid.Item(1, 18).Value = IconImages.Images(1)
                    RightsGrid.Item(3, 18).Value = "Disable"
                Else
                    RightsGrid.Item(1, 18).Value = IconImages.Images(0)
                    RightsGrid.Item(3, 18).Value = "Check"

                End If
            End If
            ' When acl equals one of three specific raw values exactly, the method calls itself
            ' with a named right set and the same isinherited flag. Those named enum members are
            ' not equal to any of the three values, so the nested call cannot match again and
            ' recursion stops after one level.
            If acl = CType(268435456, FileSystemRights) Then
                If isinherited Then
                    ApplyAdvancedRights(FileSystemRights.FullControl, True)
                Else
                    ApplyAdvancedRights(FileSystemRights.FullControl, False)
                End If
            End If
            ' The equality is exact. A value with any extra bit set does not match, so only the
            ' bit tests above apply to it.
            If acl = CType(-1610612736, FileSystemRights) Then
                If isinherited Then
                    ApplyAdvancedRights(FileSystemRights.ReadAndExecute, True)
                Else
                    ApplyAdvancedRights(FileSystemRights.ReadAndExecute, False)
                End If
            End If
            If acl = CType(-536805376, FileSystemRights) Then
                If isinherited Then
                    ApplyAdvancedRights(FileSystemRights.Modify, True)
                Else
                    ApplyAdvancedRights(FileSystemRights.Modify, False)
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and any rows already marked stay as they are.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectandcheckAllowpermissionsforAdvanced")
        End Try

    End Sub


End Class
End Namespace
