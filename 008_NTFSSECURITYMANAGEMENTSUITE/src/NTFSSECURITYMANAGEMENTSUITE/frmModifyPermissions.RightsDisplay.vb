' Draws NTFS rights masks onto the form's two permission grids and lets the user toggle cells in
' the advanced grid. ApplyRightsByTarget uses the path type and its two Short flags to choose
' between a full drawing of the mask on the basic PermissionsGrid and marking only its row 5. The
' Set*Rights methods test each right as a whole mask with And and paint every row that matches.
' Both grids pair an icon column with a state column two places to its right: Images(1) goes with
' "Disable", Images(0) with "Check" and Images(2) with "Uncheck". The click and Space handlers
' read that state string to move DomainsGrid cells between Check and Uncheck, and they leave
' Disable cells alone.
Imports Microsoft.VisualBasic.PowerPacks
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon.mADS
Imports NTFSManagerAnalyser
Imports System.Security.Principal
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.Security.AccessControl

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' rno 0 draws into the primary columns 1 and 3, and any other value draws into columns 2 and
    ''' 4. A path that is neither an existing directory nor an existing file changes nothing. slt is
    ''' passed on as the ename flag, so True paints matching rights as Disable and False paints them
    ''' as Check.
    ''' </summary>
    Private Sub ApplyRightsByTarget(ByVal sPath As String, ByVal psts As FileSystemRights, ByVal rno As Short, ByVal slt As Boolean, ByVal isc As Short, ByVal app As Short)
        If System.IO.Directory.Exists(sPath) Then
            ' A directory gets the full drawing only when isc = 3 and app = 0. And is the
            ' non-short-circuit operator here, so both comparisons are evaluated. For example, isc
            ' = 3 with app = 1 falls through to the row 5 branch.
            If isc = 3 And app = 0 Then
                If rno = 0 Then
                    SetPrimaryBasicRights(psts, slt)
                Else
                    SetSecondaryBasicRights(psts, slt)
                End If
            Else
                If rno = 0 Then
                    ' Any other flag combination draws no individual rights: only row 5 of the
                    ' chosen column pair is marked Disable, whatever psts and slt hold.
                    PermissionsGrid(1, 5).Value = IconImageList.Images(1)
                    PermissionsGrid(3, 5).Value = "Disable"
                Else
                    PermissionsGrid(2, 5).Value = IconImageList.Images(1)
                    PermissionsGrid(4, 5).Value = "Disable"
                End If
            End If
        ElseIf System.IO.File.Exists(sPath) Then
            ' For a file the required isc is 0 instead of 3, and the rest mirrors the directory
            ' branch. So isc = 3 with app = 0 on a file lands in the row 5 branch, the opposite of
            ' a directory.
            If isc = 0 And app = 0 Then
                If rno = 0 Then
                    SetPrimaryBasicRights(psts, slt)
                Else
                    SetSecondaryBasicRights(psts, slt)
                End If
            Else
                If rno = 0 Then
                    PermissionsGrid(1, 5).Value = IconImageList.Images(1)
                    PermissionsGrid(3, 5).Value = "Disable"
                Else
                    PermissionsGrid(2, 5).Value = IconImageList.Images(1)
                    PermissionsGrid(4, 5).Value = "Disable"
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Paints rows 0 to 4 of columns 1 and 3 for FullControl, Modify, ReadAndExecute, Read and
    ''' Write. Each test needs every bit of the composite to be present, and the composites nest. A
    ''' Modify mask lights rows 1 to 4 because it contains ReadAndExecute, Read and Write, while a
    ''' ReadAndExecute mask lights rows 2 and 3. Rows whose test fails keep their old values, so the
    ''' caller must reset the grid first if stale marks should disappear. There is no Try here, so a
    ''' grid with fewer than six rows or five columns throws to the caller.
    ''' </summary>
    Private Sub SetPrimaryBasicRights(ByVal e1 As System.Security.AccessControl.FileSystemRights, ByVal ename As Boolean)
        If (e1 And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
            ' ename = True pairs Images(1) with "Disable", and False pairs Images(0) with "Check".
            ' Every row below uses the same pairing, and the toggle handlers rely on these state
            ' strings.
            If ename = True Then
                PermissionsGrid(1, 0).Value = IconImageList.Images(1)
                PermissionsGrid(3, 0).Value = "Disable"
            Else
                PermissionsGrid(1, 0).Value = IconImageList.Images(0)
                PermissionsGrid(3, 0).Value = "Check"
            End If
        End If
        If (e1 And FileSystemRights.Modify) = FileSystemRights.Modify Then
            If ename = True Then
                PermissionsGrid(1, 1).Value = IconImageList.Images(1)
                PermissionsGrid(3, 1).Value = "Disable"
            Else
                PermissionsGrid(1, 1).Value = IconImageList.Images(0)
                PermissionsGrid(3, 1).Value = "Check"
            End If
        End If
        If (e1 And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
            If ename = True Then
                PermissionsGrid(1, 2).Value = IconImageList.Images(1)
                PermissionsGrid(3, 2).Value = "Disable"
            Else
                PermissionsGrid(1, 2).Value = IconImageList.Images(0)
                PermissionsGrid(3, 2).Value = "Check"
            End If
        End If
        ' Read is a subset of ReadAndExecute, so a ReadAndExecute mask passes this test too. Write
        ' shares no bit with Read, so a Write-only mask lights row 4 alone.
        If (e1 And FileSystemRights.Read) = FileSystemRights.Read Then
            If ename = True Then
                PermissionsGrid(1, 3).Value = IconImageList.Images(1)
                PermissionsGrid(3, 3).Value = "Disable"
            Else
                PermissionsGrid(1, 3).Value = IconImageList.Images(0)
                PermissionsGrid(3, 3).Value = "Check"
            End If
        End If
        If (e1 And FileSystemRights.Write) = FileSystemRights.Write Then
            If ename = True Then
                PermissionsGrid(1, 4).Value = IconImageList.Images(1)
                PermissionsGrid(3, 4).Value = "Disable"
            Else
                PermissionsGrid(1, 4).Value = IconImageList.Images(0)
                PermissionsGrid(3, 4).Value = "Check"
            End If
        End If
        ' Row 5 is marked only when none of the five composites is wholly present, for example a
        ' mask of just ReadData or a mask of zero. It is always painted Disable with Images(1),
        ' whatever ename is, so this method never sets row 5 to Check.
        If (e1 And FileSystemRights.Write) <> FileSystemRights.Write And (e1 And FileSystemRights.ReadAndExecute) <> FileSystemRights.ReadAndExecute And (e1 And FileSystemRights.Read) <> FileSystemRights.Read And (e1 And FileSystemRights.Modify) <> FileSystemRights.Modify And (e1 And FileSystemRights.FullControl) <> FileSystemRights.FullControl Then
            PermissionsGrid(1, 5).Value = IconImageList.Images(1)
            PermissionsGrid(3, 5).Value = "Disable"
        End If
    End Sub
    ''' <summary>
    ''' Mirrors SetPrimaryBasicRights for columns 2 and 4, which ApplyRightsByTarget chooses when
    ''' rno is not 0. Any change to the row layout has to be made in both methods, or the two column
    ''' pairs will describe different rights.
    ''' </summary>
    Private Sub SetSecondaryBasicRights(ByVal e As System.Security.AccessControl.FileSystemRights, ByVal ename As Boolean)
        If (e And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
            If ename = True Then
                PermissionsGrid(2, 0).Value = IconImageList.Images(1)
                PermissionsGrid(4, 0).Value = "Disable"
            Else
                PermissionsGrid(2, 0).Value = IconImageList.Images(0)
                PermissionsGrid(4, 0).Value = "Check"
            End If
        End If
        If (e And FileSystemRights.Modify) = FileSystemRights.Modify Then
            If ename = True Then
                PermissionsGrid(2, 1).Value = IconImageList.Images(1)
                PermissionsGrid(4, 1).Value = "Disable"
            Else
                PermissionsGrid(2, 1).Value = IconImageList.Images(0)
                PermissionsGrid(4, 1).Value = "Check"
            End If
        End If
        If (e And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
            If ename = True Then
                PermissionsGrid(2, 2).Value = IconImageList.Images(1)
                PermissionsGrid(4, 2).Value = "Disable"
            Else
                PermissionsGrid(2, 2).Value = IconImageList.Images(0)
                PermissionsGrid(4, 2).Value = "Check"
            End If
        End If
        If (e And FileSystemRights.Read) = FileSystemRights.Read Then
            If ename = True Then
                PermissionsGrid(2, 3).Value = IconImageList.Images(1)
                PermissionsGrid(4, 3).Value = "Disable"
            Else
                PermissionsGrid(2, 3).Value = IconImageList.Images(0)
                PermissionsGrid(4, 3).Value = "Check"
            End If
        End If
        If (e And FileSystemRights.Write) = FileSystemRights.Write Then
            If ename = True Then
                PermissionsGrid(2, 4).Value = IconImageList.Images(1)
                PermissionsGrid(4, 4).Value = "Disable"
            Else
                PermissionsGrid(2, 4).Value = IconImageList.Images(0)
                PermissionsGrid(4, 4).Value = "Check"
            End If
        End If
        ' Row 5 follows the same rule as on the primary side: it is marked Disable only,
        ' independent of ename.
        If (e And FileSystemRights.Write) <> FileSystemRights.Write And (e And FileSystemRights.ReadAndExecute) <> FileSystemRights.ReadAndExecute And (e And FileSystemRights.Read) <> FileSystemRights.Read And (e And FileSystemRights.Modify) <> FileSystemRights.Modify And (e And FileSystemRights.FullControl) <> FileSystemRights.FullControl Then
            PermissionsGrid(2, 5).Value = IconImageList.Images(1)
            PermissionsGrid(4, 5).Value = "Disable"
        End If
    End Sub
    ''' <summary>
    ''' Fills DomainsGrid columns 1 and 3. Rows 0 to 4 use the same composites as the basic grid,
    ''' row 5 is never touched, and rows 6 to 18 each test one right. A single mask lights many
    ''' rows: Read sets row 3 and also rows 7, 8, 9 and 16 for ReadData, ReadAttributes,
    ''' ReadExtendedAttributes and ReadPermissions. The grid needs at least 19 rows and 4 columns.
    ''' An indexing failure is caught and logged, and rows painted before it stay painted.
    ''' </summary>
    Private Sub SetAdvancedAllowRights(ByVal e1 As System.Security.AccessControl.FileSystemRights, ByVal ename As Boolean)
        Try
            If (e1 And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
                If ename = True Then
                    DomainsGrid(1, 0).Value = IconImageList.Images(1)
                    DomainsGrid(3, 0).Value = "Disable"
                Else
                    DomainsGrid(1, 0).Value = IconImageList.Images(0)
                    DomainsGrid(3, 0).Value = "Check"

                End If
            End If
            If (e1 And FileSystemRights.Modify) = FileSystemRights.Modify Then
                If ename = True Then
                    DomainsGrid(1, 1).Value = IconImageList.Images(1)
                    DomainsGrid(3, 1).Value = "Disable"
                Else
                    DomainsGrid(1, 1).Value = IconImageList.Images(0)
                    DomainsGrid(3, 1).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
                If ename = True Then
                    DomainsGrid(1, 2).Value = IconImageList.Images(1)
                    DomainsGrid(3, 2).Value = "Disable"
                Else
                    DomainsGrid(1, 2).Value = IconImageList.Images(0)
                    DomainsGrid(3, 2).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.Read) = FileSystemRights.Read Then
                If ename = True Then
                    DomainsGrid(1, 3).Value = IconImageList.Images(1)
                    DomainsGrid(3, 3).Value = "Disable"
                Else
                    DomainsGrid(1, 3).Value = IconImageList.Images(0)
                    DomainsGrid(3, 3).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.Write) = FileSystemRights.Write Then
                If ename = True Then
                    DomainsGrid(1, 4).Value = IconImageList.Images(1)
                    DomainsGrid(3, 4).Value = "Disable"
                Else
                    DomainsGrid(1, 4).Value = IconImageList.Images(0)
                    DomainsGrid(3, 4).Value = "Check"
                End If
            End If

            ' From here on each row tests one right. ExecuteFile has the same value as Traverse,
            ' so a directory mask built with Traverse also lights row 6.
            If (e1 And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                If (e1 And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                    If ename = True Then
                        DomainsGrid(1, 6).Value = IconImageList.Images(1)
                        DomainsGrid(3, 6).Value = "Disable"
                    Else
                        DomainsGrid(1, 6).Value = IconImageList.Images(0)
                        DomainsGrid(3, 6).Value = "Check"
                    End If
                End If
            End If
            ' ReadData has the same value as ListDirectory, so a directory listing right shows in
            ' row 7.
            If (e1 And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                If (e1 And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                    If ename = True Then
                        DomainsGrid(1, 7).Value = IconImageList.Images(1)
                        DomainsGrid(3, 7).Value = "Disable"
                    Else
                        DomainsGrid(1, 7).Value = IconImageList.Images(0)
                        DomainsGrid(3, 7).Value = "Check"
                    End If
                End If
            End If
            If (e1 And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
                If ename = True Then
                    DomainsGrid(1, 8).Value = IconImageList.Images(1)
                    DomainsGrid(3, 8).Value = "Disable"
                Else
                    DomainsGrid(1, 8).Value = IconImageList.Images(0)
                    DomainsGrid(3, 8).Value = "Check"
                End If

            End If
            If (e1 And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
                If ename = True Then
                    DomainsGrid(1, 9).Value = IconImageList.Images(1)
                    DomainsGrid(3, 9).Value = "Disable"
                Else
                    DomainsGrid(1, 9).Value = IconImageList.Images(0)
                    DomainsGrid(3, 9).Value = "Check"
                End If
            End If
            ' WriteData equals CreateFiles and AppendData equals CreateDirectories, so directory
            ' masks using those names land in rows 10 and 11.
            If (e1 And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                If (e1 And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                    If ename = True Then
                        DomainsGrid(1, 10).Value = IconImageList.Images(1)
                        DomainsGrid(3, 10).Value = "Disable"
                    Else
                        DomainsGrid(1, 10).Value = IconImageList.Images(0)
                        DomainsGrid(3, 10).Value = "Check"
                    End If
                End If
            End If
            If (e1 And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                If (e1 And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                    If ename = True Then
                        DomainsGrid(1, 11).Value = IconImageList.Images(1)
                        DomainsGrid(3, 11).Value = "Disable"
                    Else
                        DomainsGrid(1, 11).Value = IconImageList.Images(0)
                        DomainsGrid(3, 11).Value = "Check"
                    End If
                End If
            End If
            If (e1 And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
                If ename = True Then
                    DomainsGrid(1, 12).Value = IconImageList.Images(1)
                    DomainsGrid(3, 12).Value = "Disable"
                Else
                    DomainsGrid(1, 12).Value = IconImageList.Images(0)
                    DomainsGrid(3, 12).Value = "Check"
                End If

            End If
            If (e1 And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
                If ename = True Then
                    DomainsGrid(1, 13).Value = IconImageList.Images(1)
                    DomainsGrid(3, 13).Value = "Disable"
                Else
                    DomainsGrid(1, 13).Value = IconImageList.Images(0)
                    DomainsGrid(3, 13).Value = "Check"
                End If
            End If

            ' DeleteSubdirectoriesAndFiles (row 14) and Delete (row 15) are separate bits, so
            ' either can be painted without the other.
            If (e1 And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
                If ename = True Then
                    DomainsGrid(1, 14).Value = IconImageList.Images(1)
                    DomainsGrid(3, 14).Value = "Disable"
                Else
                    DomainsGrid(1, 14).Value = IconImageList.Images(0)
                    DomainsGrid(3, 14).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.Delete) = FileSystemRights.Delete Then
                If ename = True Then
                    DomainsGrid(1, 15).Value = IconImageList.Images(1)
                    DomainsGrid(3, 15).Value = "Disable"
                Else
                    DomainsGrid(1, 15).Value = IconImageList.Images(0)
                    DomainsGrid(3, 15).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                If ename = True Then
                    DomainsGrid(1, 16).Value = IconImageList.Images(1)
                    DomainsGrid(3, 16).Value = "Disable"
                Else
                    DomainsGrid(1, 16).Value = IconImageList.Images(0)
                    DomainsGrid(3, 16).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
                If ename = True Then
                    DomainsGrid(1, 17).Value = IconImageList.Images(1)
                    DomainsGrid(3, 17).Value = "Disable"
                Else
                    DomainsGrid(1, 17).Value = IconImageList.Images(0)
                    DomainsGrid(3, 17).Value = "Check"
                End If
            End If
            ' TakeOwnership is the last row, 18. FullControl contains every right tested here, so
            ' a FullControl mask paints every row from 0 to 18 except row 5.
            If (e1 And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
                If ename = True Then
                    DomainsGrid(1, 18).Value = IconImageList.Images(1)
                    DomainsGrid(3, 18).Value = "Disable"
                Else
                    DomainsGrid(1, 18).Value = IconImageList.Images(0)
                    DomainsGrid(3, 18).Value = "Check"
                End If
            End If
            ' The last three tests compare the whole mask, not its bits, so a mask with any extra
            ' bit skips them. On a match the method calls itself with a named mask and the same
            ' ename. The recursion ends because FullControl, ReadAndExecute and Modify equal none
            ' of the three whole values. For 268435456 none of the bit tests above matched, so the
            ' recursive call is the only thing that paints rows.
            If e1 = 268435456 Then
                If ename = True Then

                    SetAdvancedAllowRights(FileSystemRights.FullControl, True)
                Else
                    SetAdvancedAllowRights(FileSystemRights.FullControl, False)
                End If
            End If
            ' An exact match here redraws the grid as ReadAndExecute, lighting rows 2, 3, 6, 7, 8,
            ' 9 and 16 in the allow columns.
            If e1 = &HA0000000 Then
                If ename = True Then
                    SetAdvancedAllowRights(FileSystemRights.ReadAndExecute, True)
                Else
                    SetAdvancedAllowRights(FileSystemRights.ReadAndExecute, False)
                End If
            End If

            ' An exact match redraws the grid as Modify. Any row the bit tests above already
            ' painted for this value is painted again by the Modify pass with the same ename, so
            ' the result does not depend on the order of the two passes.
            If e1 = &HE0010000 Then
                If ename = True Then
                    SetAdvancedAllowRights(FileSystemRights.Modify, True)
                Else
                    SetAdvancedAllowRights(FileSystemRights.Modify, False)
                End If
            End If
        Catch ex As Exception
            ' The exception is logged with Err.Number and Err.Description under a fixed label and
            ' then swallowed, so callers never see the failure.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectandcheckAllowpermissionsforAdvanced")
        End Try
    End Sub
    ''' <summary>
    ''' Deny counterpart that writes DomainsGrid columns 2 and 4, using the same row numbers and the
    ''' same nesting of composites as SetAdvancedAllowRights. Keep the row numbers of the two
    ''' methods in step so that allow and deny marks describe the same right on each row.
    ''' </summary>
    Private Sub SetAdvancedDenyRights(ByVal e1 As System.Security.AccessControl.FileSystemRights, ByVal ename As Boolean)
        Try
            If (e1 And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
                If ename = True Then
                    DomainsGrid(2, 0).Value = IconImageList.Images(1)
                    DomainsGrid(4, 0).Value = "Disable"
                Else
                    DomainsGrid(2, 0).Value = IconImageList.Images(0)
                    DomainsGrid(4, 0).Value = "Check"

                End If
            End If
            If (e1 And FileSystemRights.Modify) = FileSystemRights.Modify Then
                If ename = True Then
                    DomainsGrid(2, 1).Value = IconImageList.Images(1)
                    DomainsGrid(4, 1).Value = "Disable"
                Else
                    DomainsGrid(2, 1).Value = IconImageList.Images(0)
                    DomainsGrid(4, 1).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
                If ename = True Then
                    DomainsGrid(2, 2).Value = IconImageList.Images(1)
                    DomainsGrid(4, 2).Value = "Disable"
                Else
                    DomainsGrid(2, 2).Value = IconImageList.Images(0)
                    DomainsGrid(4, 2).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.Read) = FileSystemRights.Read Then
                If ename = True Then
                    DomainsGrid(2, 3).Value = IconImageList.Images(1)
                    DomainsGrid(4, 3).Value = "Disable"
                Else
                    DomainsGrid(2, 3).Value = IconImageList.Images(0)
                    DomainsGrid(4, 3).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.Write) = FileSystemRights.Write Then
                If ename = True Then
                    DomainsGrid(2, 4).Value = IconImageList.Images(1)
                    DomainsGrid(4, 4).Value = "Disable"
                Else
                    DomainsGrid(2, 4).Value = IconImageList.Images(0)
                    DomainsGrid(4, 4).Value = "Check"
                End If
            End If
            ' The single-right rows start at 6 on the deny side as well, skipping row 5 just as
            ' the allow side does.
            If (e1 And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                If (e1 And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                    If ename = True Then
                        DomainsGrid(2, 6).Value = IconImageList.Images(1)
                        DomainsGrid(4, 6).Value = "Disable"
                    Else
                        DomainsGrid(2, 6).Value = IconImageList.Images(0)
                        DomainsGrid(4, 6).Value = "Check"
                    End If
                End If
            End If
            If (e1 And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                If (e1 And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                    If ename = True Then
                        DomainsGrid(2, 7).Value = IconImageList.Images(1)
                        DomainsGrid(4, 7).Value = "Disable"
                    Else
                        DomainsGrid(2, 7).Value = IconImageList.Images(0)
                        DomainsGrid(4, 7).Value = "Check"
                    End If
                End If
            End If
            If (e1 And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
                If ename = True Then
                    DomainsGrid(2, 8).Value = IconImageList.Images(1)
                    DomainsGrid(4, 8).Value = "Disable"
                Else
                    DomainsGrid(2, 8).Value = IconImageList.Images(0)
                    DomainsGrid(4, 8).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
                If ename = True Then
                    DomainsGrid(2, 9).Value = IconImageList.Images(1)
                    DomainsGrid(4, 9).Value = "Disable"
                Else
                    DomainsGrid(2, 9).Value = IconImageList.Images(0)
                    DomainsGrid(4, 9).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                If (e1 And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                    If ename = True Then
                        DomainsGrid(2, 10).Value = IconImageList.Images(1)
                        DomainsGrid(4, 10).Value = "Disable"
                    Else
                        DomainsGrid(2, 10).Value = IconImageList.Images(0)
                        DomainsGrid(4, 10).Value = "Check"
                    End If
                End If
            End If
            If (e1 And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                If (e1 And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                    If ename = True Then
                        DomainsGrid(2, 11).Value = IconImageList.Images(1)
                        DomainsGrid(4, 11).Value = "Disable"
                    Else
                        DomainsGrid(2, 11).Value = IconImageList.Images(0)
                        DomainsGrid(4, 11).Value = "Check"
                    End If
                End If
            End If
            If (e1 And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
                If ename = True Then
                    DomainsGrid(2, 12).Value = IconImageList.Images(1)
                    DomainsGrid(4, 12).Value = "Disable"
                Else
                    DomainsGrid(2, 12).Value = IconImageList.Images(0)
                    DomainsGrid(4, 12).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
                If ename = True Then
                    DomainsGrid(2, 13).Value = IconImageList.Images(1)
                    DomainsGrid(4, 13).Value = "Disable"
                Else
                    DomainsGrid(2, 13).Value = IconImageList.Images(0)
                    DomainsGrid(4, 13).Value = "Check"
                End If
            End If

            If (e1 And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
                If ename = True Then
                    DomainsGrid(2, 14).Value = IconImageList.Images(1)
                    DomainsGrid(4, 14).Value = "Disable"
                Else
                    DomainsGrid(2, 14).Value = IconImageList.Images(0)
                    DomainsGrid(4, 14).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.Delete) = FileSystemRights.Delete Then
                If ename = True Then
                    DomainsGrid(2, 15).Value = IconImageList.Images(1)
                    DomainsGrid(4, 15).Value = "Disable"
                Else
                    DomainsGrid(2, 15).Value = IconImageList.Images(0)
                    DomainsGrid(4, 15).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                If ename = True Then
                    DomainsGrid(2, 16).Value = IconImageList.Images(1)
                    DomainsGrid(4, 16).Value = "Disable"
                Else
                    DomainsGrid(2, 16).Value = IconImageList.Images(0)
                    DomainsGrid(4, 16).Value = "Check"
                End If
            End If
            If (e1 And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
                If ename = True Then
                    DomainsGrid(2, 17).Value = IconImageList.Images(1)
                    DomainsGrid(4, 17).Value = "Disable"
                Else
                    DomainsGrid(2, 17).Value = IconImageList.Images(0)
                    DomainsGrid(4, 17).Value = "Check"
                End If
            End If
            ' TakeOwnership fills row 18, so a deny FullControl mask paints rows 0 to 18 except 5,
            ' the same as the allow side.
            If (e1 And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
                If ename = True Then
                    DomainsGrid(2, 18).Value = IconImageList.Images(1)
                    DomainsGrid(4, 18).Value = "Disable"
                Else
                    DomainsGrid(2, 18).Value = IconImageList.Images(0)
                    DomainsGrid(4, 18).Value = "Check"
                End If
            End If
            ' For this value the recursive call draws it as FullControl, as on the allow side, and
            ' the deny side has no branch for any other whole value.
            If e1 = 268435456 Then
                If ename = True Then
                    SetAdvancedDenyRights(FileSystemRights.FullControl, True)
                Else
                    SetAdvancedDenyRights(FileSystemRights.FullControl, False)
                End If
            End If

        Catch ex As Exception
            ' Logged under its own label. Deny rows painted before the failure keep their new
            ' values.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectandcheckDenypermissionsforAdvanced")
        End Try
    End Sub
    ''' <summary>
    ''' Runs on FirstActionButton.Click. Clearing DomainsGrid.Rows removes every row, so the
    ''' SetAdvanced methods fail and log until rows are added again. The button disables itself
    ''' together with SecondActionButton, the combo box, StatusLabel and EnableCheckBox, and nothing
    ''' here re-enables them.
    ''' </summary>
    Private Sub ResetPermissionPanel(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstActionButton.Click
        DomainsGrid.Rows.Clear()
        cmboxRightsOption.Text = "--Select Applyonto option--"
        cmboxRightsOption.Enabled = False
        StatusLabel.Enabled = False
        FirstActionButton.Enabled = False
        SecondActionButton.Enabled = False
        EnableCheckBox.Enabled = False
    End Sub
    ''' <summary>
    ''' Handles CellContentClick, so it fires for clicks on the cell's content. Column 0 is ignored,
    ''' and for any other column the state cell two places to the right decides the action. The
    ''' cycle is: Uncheck goes to Check with Images(0), Check goes to Uncheck with Images(2), and
    ''' Disable or any other string value is left unchanged.
    ''' </summary>
    Private Sub OnPermissionCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DomainsGrid.CellContentClick
        Try
            If e.ColumnIndex <> 0 Then
                ' A click in column 3 or later reads a cell further to the right. If that index is
                ' past the grid's last column, the exception is caught and logged and no cell
                ' changes.
                Dim stateCell As DataGridViewCell = DomainsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex + 2)
                If Not stateCell.Value = "Disable" Then
                    If stateCell.Value = "Uncheck" Then
                        ' Row 5 in columns 1 and 2 can go from Check to Uncheck but never back.
                        ' For example, clicking row 5 in column 1 twice, starting from Check,
                        ' leaves it as Uncheck with Images(2).
                        If Not (e.RowIndex = 5 And (e.ColumnIndex = 1 Or e.ColumnIndex = 2)) Then
                            DomainsGrid(e.ColumnIndex, e.RowIndex).Value = IconImageList.Images(0)
                            stateCell.Value = "Check"
                        End If
                    ElseIf stateCell.Value = "Check" Then
                        ' Images(2) is set only by the two toggle handlers. The Set methods use
                        ' only Images(0) and Images(1).
                        DomainsGrid(e.ColumnIndex, e.RowIndex).Value = IconImageList.Images(2)
                        stateCell.Value = "Uncheck"
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any error is logged and swallowed, so a failed toggle leaves the grid as it was
            ' before the failing step.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grd_Advancedpermissioncheck")
        End Try
    End Sub
    ''' <summary>
    ''' Space on an icon column does the same toggle as a click, so keep this handler in step with
    ''' OnPermissionCellClick. AndAlso means other keys never read CurrentCell, Space with no
    ''' current cell does nothing, and nothing here catches an exception.
    ''' </summary>
    Private Sub OnPermissionKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DomainsGrid.KeyDown
        ' Unlike the click handler, only columns 1 and 2 respond to Space, so the state cell it
        ' reads is always column 3 or 4.
        If e.KeyCode = Keys.Space AndAlso DomainsGrid.CurrentCell IsNot Nothing AndAlso (DomainsGrid.CurrentCell.ColumnIndex = 1 Or DomainsGrid.CurrentCell.ColumnIndex = 2) Then
            Dim colIndex As Integer
            Dim stateCell As DataGridViewCell
            Dim rowIndex As Integer = DomainsGrid.CurrentCell.RowIndex
            colIndex = DomainsGrid.CurrentCell.ColumnIndex
            stateCell = DomainsGrid.Rows(rowIndex).Cells(colIndex + 2)
            If Not stateCell.Value = "Disable" Then
                If stateCell.Value = "Uncheck" Then
                    ' Same row 5 rule as the click handler: Space can clear row 5 in the icon
                    ' columns but cannot set it again.
                    If Not (rowIndex = 5 And (colIndex = 1 Or colIndex = 2)) Then
                        DomainsGrid(colIndex, rowIndex).Value = IconImageList.Images(0)
                        stateCell.Value = "Check"
                    End If
                ElseIf stateCell.Value = "Check" Then
                    DomainsGrid(colIndex, rowIndex).Value = IconImageList.Images(2)
                    stateCell.Value = "Uncheck"
                End If
            End If
        End If
    End Sub
End Class
End Namespace
