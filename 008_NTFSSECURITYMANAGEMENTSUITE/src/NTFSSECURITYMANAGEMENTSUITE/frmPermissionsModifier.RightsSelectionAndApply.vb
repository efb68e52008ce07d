' Handles the rights grids of the permissions form. Clicks and Space presses toggle a right
' between Check and Uncheck, checked rows are turned into a FileSystemRights mask, and a mask can
' be written back onto the advanced grid as disabled or checked rows. Each grid keeps a state
' string two columns to the right of its icon column, so icon column 1 pairs with state column 3
' and icon column 2 pairs with state column 4; a Disable state locks the row against toggling. The
' four mask builders share AllowPermissionList. Each one clears it, fills it with the checked
' right names, then sums ApplySelectedPermissonstoAccessList over it, and that mapper reads the
' same list to skip rights a broader checked name already covers. Selecting an account row stores
' its name, share index and SID in form fields before the basic rows are reloaded and the matching
' share is selected.
Imports System.IO
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPermissionsModifier
    Inherits Form

    ''' <summary>
    ''' Marks each advanced-grid row whose right is wholly contained in the given mask, writing only
    ''' icon column 2 and state column 4. True gives image 1 with Disable, which locks the row
    ''' against the toggles below; False gives image 0 with Check, which
    ''' grdCurrentAdvancedDPermission later reads. Rows are fixed by position, from 0 for Full
    ''' Control to 18 for Take Ownership, and row 5 is never touched. Because each test is a
    ''' superset check, a composite mask marks every row it contains. A Modify mask, for example,
    ''' marks Read and Execute, Read, Write, the execute row, every single read and write row, Read
    ''' Permissions and Delete, but not Full Control, Delete Subfolders and Files, Change
    ''' Permissions or Take Ownership.
    ''' </summary>
    Private Sub CollectandcheckDenypermissionsforAdvanced(ByVal cuurentpermissions As FileSystemRights, ByVal cellvalue As Boolean)
        Try


            ' Full Control contains every bit tested below, so a Full Control mask also passes
            ' every later If and marks rows 0 through 18 apart from 5.
            If (cuurentpermissions And FileSystemRights.FullControl) = FileSystemRights.FullControl Then


                ' Rows whose bits are absent from the mask keep whatever icon and state they
                ' already had; this method only ever sets rows, it never clears them.
                If cellvalue Then
                    Me.RightsGrid.Item(2, 0).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 0).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 0).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 0).Value = "Check"
                End If

            End If

            If (cuurentpermissions And FileSystemRights.Modify) = FileSystemRights.Modify Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 1).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 1).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 1).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 1).Value = "Check"
                End If

            End If

            If (cuurentpermissions And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 2).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 2).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 2).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 2).Value = "Check"
                End If
            End If
            If (cuurentpermissions And FileSystemRights.Read) = FileSystemRights.Read Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 3).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 3).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 3).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 3).Value = "Check"
                End If
            End If

            If (cuurentpermissions And FileSystemRights.Write) = FileSystemRights.Write Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 4).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 4).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 4).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 4).Value = "Check"
                End If
            End If


                ' Row 6 holds the execute right; row 5, which sits between Write and this row, is
                ' left to the grid's own content.
                If (cuurentpermissions And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                    If (cuurentpermissions And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then


                        If cellvalue Then
                            Me.RightsGrid.Item(2, 6).Value = Me.IconImages.Images(1)
                            Me.RightsGrid.Item(4, 6).Value = "Disable"
                        Else
                            Me.RightsGrid.Item(2, 6).Value = Me.IconImages.Images(0)
                            Me.RightsGrid.Item(4, 6).Value = "Check"
                        End If
                    End If
                End If

            ' Rows 7 to 13 are the single read and write rights, each contained in Read or Write,
            ' so a Read or Write mask marks its group together with row 3 or row 4.
            If (cuurentpermissions And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                If (cuurentpermissions And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                    If cellvalue Then
                        Me.RightsGrid.Item(2, 7).Value = Me.IconImages.Images(1)
                        Me.RightsGrid.Item(4, 7).Value = "Disable"
                    Else
                        Me.RightsGrid.Item(2, 7).Value = Me.IconImages.Images(0)
                        Me.RightsGrid.Item(4, 7).Value = "Check"
                    End If
                End If
            End If

            If (cuurentpermissions And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 8).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 8).Value = "Disable"
                    Else
                    Me.RightsGrid.Item(2, 8).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 8).Value = "Check"
                End If
            End If


            If (cuurentpermissions And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 9).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 9).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 9).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 9).Value = "Check"
                End If
            End If


            If (cuurentpermissions And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                If (cuurentpermissions And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                    If cellvalue Then
                        Me.RightsGrid.Item(2, 10).Value = Me.IconImages.Images(1)
                        Me.RightsGrid.Item(4, 10).Value = "Disable"
                    Else
                        Me.RightsGrid.Item(2, 10).Value = Me.IconImages.Images(0)
                        Me.RightsGrid.Item(4, 10).Value = "Check"
                    End If
                End If
            End If

            If (cuurentpermissions And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                If (cuurentpermissions And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                    If cellvalue Then
                        Me.RightsGrid.Item(2, 11).Value = Me.IconImages.Images(1)
                        Me.RightsGrid.Item(4, 11).Value = "Disable"
                    Else
                        Me.RightsGrid.Item(2, 11).Value = Me.IconImages.Images(0)
                        Me.RightsGrid.Item(4, 11).Value = "Check"
                    End If
                End If
            End If

            If (cuurentpermissions And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 12).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 12).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 12).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 12).Value = "Check"
                End If

            End If

            If (cuurentpermissions And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 13).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 13).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 13).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 13).Value = "Check"
                End If
            End If

            ' Delete Subfolders and Files, Change Permissions and Take Ownership are outside
            ' Modify in the enum, so of the composite rights only Full Control marks these rows.
            If (cuurentpermissions And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 14).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 14).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 14).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 14).Value = "Check"
                End If
            End If

            If (cuurentpermissions And FileSystemRights.Delete) = FileSystemRights.Delete Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 15).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 15).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 15).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 15).Value = "Check"
                End If
            End If

            If (cuurentpermissions And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 16).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 16).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 16).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 16).Value = "Check"
                End If
            End If

            If (cuurentpermissions And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 17).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 17).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 17).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 17).Value = "Check"
                End If
            End If

            If (cuurentpermissions And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 18).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 18).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 18).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 18).Value = "Check"
                End If
            End If

            ' An exact match on &H10000000 is handled like Full Control for row 0 only; if any
            ' other bit is set alongside it, this equality test fails.
            If (cuurentpermissions = &H10000000) Then
                If cellvalue Then
                    Me.RightsGrid.Item(2, 0).Value = Me.IconImages.Images(1)
                    Me.RightsGrid.Item(4, 0).Value = "Disable"
                Else
                    Me.RightsGrid.Item(2, 0).Value = Me.IconImages.Images(0)
                    Me.RightsGrid.Item(4, 0).Value = "Check"
                End If
            End If
        Catch ex As Exception
            ' Any failure, for example a grid with fewer than 19 rows, is logged under this
            ' method's name, and the rows already written before the failure keep their new
            ' values.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectandcheckDenypermissionsforAdvanced")
        End Try
    End Sub

    ''' <summary>
    ''' Empties the advanced rights grid and puts the apply-onto box back to its prompt text, so the
    ''' next fill starts from no rows and no chosen option.
    ''' </summary>
    Private Sub grd_AdvannedPermission_Cellcontentclick(ByVal sender As Object, ByVal e As EventArgs)
        Me.RightsGrid.Rows.Clear()
        Me.cmboxRightsOption.Text = "--Select Applyonto option--"
    End Sub

    ''' <summary>
    ''' Toggles one right on a mouse click. The clicked column's state lives two columns to the
    ''' right: Disable leaves the row alone, Uncheck becomes Check with image 0, and Check becomes
    ''' Uncheck with image 2. Clicks on column 0, the name column read by the mask builders, do
    ''' nothing.
    ''' </summary>
    Private Sub grd_Advancedpermissioncheck(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Try
            If Not e.ColumnIndex = 0 Then
                ' For column 1 this is state column 3, and for column 2 it is state column 4, the
                ' columns the Allow and D builders scan.
                Dim mycell As DataGridViewCell = Me.RightsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex + 2)
                If Not mycell.Value = "Disable" Then
                    If mycell.Value = "Uncheck" Then
                        ' Row 5 can be unchecked from column 1 or 2 but a click never checks it
                        ' back; when it reads Uncheck, the icon and state stay as they are.
                        If Not (e.RowIndex = 5 And (e.ColumnIndex = 1 Or e.ColumnIndex = 2)) Then
                            Me.RightsGrid(e.ColumnIndex, e.RowIndex).Value = Me.IconImages.Images(0)
                            mycell.Value = "Check"
                        End If
                    ElseIf mycell.Value = "Check" Then
                        Me.RightsGrid(e.ColumnIndex, e.RowIndex).Value = Me.IconImages.Images(2)
                        mycell.Value = "Uncheck"
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions, such as an index past the last column, are only logged, so the grid
            ' keeps its previous state.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grd_Advancedpermissioncheck")
        End Try

    End Sub

    ''' <summary>
    ''' Keyboard twin of the click handler. Space on a current cell in column 1 or 2 runs the same
    ''' toggle, including the row 5 rule; other keys, other columns, or no current cell leave the
    ''' grid unchanged.
    ''' </summary>
    Private Sub grd_Advancedpermissioncheck(ByVal sender As Object, ByVal e As KeyEventArgs)
        If (e.KeyCode = Keys.Space AndAlso Me.RightsGrid.CurrentCell IsNot Nothing) Then
            If (Me.RightsGrid.CurrentCell.ColumnIndex = 1 Or Me.RightsGrid.CurrentCell.ColumnIndex = 2) Then
                Dim Selectedrowindex As Integer = Me.RightsGrid.CurrentCell.RowIndex
                Dim selectedcolumnindex As Integer = Me.RightsGrid.CurrentCell.ColumnIndex
                Dim mycell As DataGridViewCell = Me.RightsGrid.Rows(Selectedrowindex).Cells(selectedcolumnindex + 2)
                If Not mycell.Value = "Disable" Then
                    If mycell.Value = "Uncheck" Then
                        If Not (Selectedrowindex = 5 And (selectedcolumnindex = 1 Or selectedcolumnindex = 2)) Then
                            Me.RightsGrid(selectedcolumnindex, Selectedrowindex).Value = Me.IconImages.Images(0)
                            mycell.Value = "Check"
                        End If
                    ElseIf mycell.Value = "Check" Then
                        Me.RightsGrid(selectedcolumnindex, Selectedrowindex).Value = Me.IconImages.Images(2)
                        mycell.Value = "Uncheck"
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Space-key toggle for the basic grid, with the same rules as the advanced one: column 1 pairs
    ''' with state column 3, column 2 with state column 4, Disable locks the row, and row 5 cannot
    ''' be checked this way.
    ''' </summary>
    Private Sub grd_basicpermission_Keydown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If (e.KeyCode = Keys.Space) Then
            If (Me.PermissionsGrid.CurrentCell.ColumnIndex = 1 Or Me.PermissionsGrid.CurrentCell.ColumnIndex = 2) Then
                Dim Selectedrowindex As Integer = Me.PermissionsGrid.CurrentCell.RowIndex
                Dim selectedcolumnindex As Integer = Me.PermissionsGrid.CurrentCell.ColumnIndex
                Dim mycell As DataGridViewCell = Me.PermissionsGrid.Rows(Selectedrowindex).Cells(selectedcolumnindex + 2)
                If Not mycell.Value = "Disable" Then
                    If mycell.Value = "Uncheck" Then
                        If Not (Selectedrowindex = 5 And (selectedcolumnindex = 1 Or selectedcolumnindex = 2)) Then
                            Me.PermissionsGrid(selectedcolumnindex, Selectedrowindex).Value = Me.IconImages.Images(0)
                            mycell.Value = "Check"
                        End If
                    ElseIf mycell.Value = "Check" Then
                        Me.PermissionsGrid(selectedcolumnindex, Selectedrowindex).Value = Me.IconImages.Images(2)
                        mycell.Value = "Uncheck"
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Click toggle for the basic grid, following the same state rules as
    ''' grd_Advancedpermissioncheck but acting on PermissionsGrid.
    ''' </summary>
    Private Sub grd_Basicpermissioncheck(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Try
            If Not e.ColumnIndex = 0 Then
                Dim mycell As DataGridViewCell = Me.PermissionsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex + 2)
                If Not mycell.Value = "Disable" Then
                    If mycell.Value = "Uncheck" Then
                        If Not (e.RowIndex = 5 And (e.ColumnIndex = 1 Or e.ColumnIndex = 2)) Then
                            Me.PermissionsGrid(e.ColumnIndex, e.RowIndex).Value = Me.IconImages.Images(0)
                            mycell.Value = "Check"
                        End If
                    ElseIf mycell.Value = "Check" Then
                        Me.PermissionsGrid(e.ColumnIndex, e.RowIndex).Value = Me.IconImages.Images(2)
                        mycell.Value = "Uncheck"
                    End If
                End If
            End If
        Catch ex As Exception
            ' Log entries from this handler carry this label rather than the method name, so
            ' search the log for the label exactly as written.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdBasicpermission_cellcontentClikc")
        End Try
    End Sub

    Private Sub ApplyAccessRules(ByVal AccessRuletoApply As String)
        Select Case AccessRuletoApply
            Case "FullControl"
        End Select
    End Sub

    ''' <summary>
    ''' Builds the allowed mask from the basic grid. Each row whose state column 3 reads Check,
    ''' compared case-insensitively, adds its column 0 name unless that name is Special permissions.
    ''' The list must be complete before the sum starts, because the mapper drops names that a
    ''' broader checked name covers. Read plus Traverse Folder/Execute File gives &amp;H20089 plus
    ''' &amp;H20, which is &amp;H200A9, the same value as ReadAndExecute. With no checked rows the
    ''' result is 0.
    ''' </summary>
    Private Function CurrentPermission() As System.Security.AccessControl.FileSystemRights

        Dim mycurrentaccessrules As System.Security.AccessControl.FileSystemRights = 0
        ' AllowPermissionList is shared by all four builders and the mapper, so this clear
        ' discards whatever the previous builder left there.
        Me.AllowPermissionList.Clear()

        For i As Int16 = 0 To Me.PermissionsGrid.Rows.Count - 1 Step 1
            If (String.Equals(Me.PermissionsGrid(3, i).Value, "Check", StringComparison.InvariantCultureIgnoreCase)) Then
                If Not (String.Equals(Me.PermissionsGrid(0, i).Value, "Special permissions", StringComparison.InvariantCultureIgnoreCase)) Then
                    Me.AllowPermissionList.Add(CStr(Me.PermissionsGrid(0, i).Value))
                End If
            End If
        Next

        For Each item As String In AllowPermissionList
            ' The mapper returns 0 for a name that a broader checked name already contains, which
            ' keeps + from counting shared bits twice. With Modify and Delete both checked, Delete
            ' adds 0 and the result is just Modify.
            mycurrentaccessrules = mycurrentaccessrules + ApplySelectedPermissonstoAccessList(item)
        Next

        Return mycurrentaccessrules

    End Function
    ''' <summary>
    ''' Same scan as CurrentPermission but over state column 4. Because it refills the shared list,
    ''' after it runs the list holds these names, not the names from column 3.
    ''' </summary>
    Private Function grdCurrentDPermission() As System.Security.AccessControl.FileSystemRights
        Dim mycurrentaccessrules As System.Security.AccessControl.FileSystemRights = 0
        Me.AllowPermissionList.Clear()

        For i As Int16 = 0 To Me.PermissionsGrid.Rows.Count - 1 Step 1
            If (String.Equals(Me.PermissionsGrid(4, i).Value, "Check", StringComparison.InvariantCultureIgnoreCase)) Then
                If Not (String.Equals(Me.PermissionsGrid(0, i).Value, "Special permissions", StringComparison.InvariantCultureIgnoreCase)) Then
                    Me.AllowPermissionList.Add(CStr(Me.PermissionsGrid(0, i).Value))
                End If
            End If
        Next

        For Each item As String In AllowPermissionList
            mycurrentaccessrules = mycurrentaccessrules + ApplySelectedPermissonstoAccessList(item)
        Next

        Return mycurrentaccessrules

    End Function

    ''' <summary>
    ''' True only when row 5's state in column 3 of the basic grid reads Disable,
    ''' case-insensitively; any other text, or a cell with no value, gives False.
    ''' </summary>
    Private Function IsAdvancedFullcontrolDenied() As Boolean
        If (String.Equals(Me.PermissionsGrid(3, 5).Value, "Disable", StringComparison.InvariantCultureIgnoreCase)) Then
            Return True
        Else
            Return False

        End If
    End Function
    ''' <summary>
    ''' Same test on state column 4 of row 5 in the basic grid.
    ''' </summary>
    Private Function IsBasicFullcontrolDenied() As Boolean
        If (String.Equals(Me.PermissionsGrid(4, 5).Value, "Disable", StringComparison.InvariantCultureIgnoreCase)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Advanced-grid counterpart of CurrentPermission. It scans RightsGrid state column 3, skips
    ''' Special permissions, and sums the mapped rights of the checked names.
    ''' </summary>
    Private Function CurrentPermission_AdvancedPermisionView() As System.Security.AccessControl.FileSystemRights
        Dim mycurrentaccessrules As System.Security.AccessControl.FileSystemRights = 0
        Me.AllowPermissionList.Clear()

        For i As Int16 = 0 To Me.RightsGrid.Rows.Count - 1 Step 1
            If (String.Equals(Me.RightsGrid(3, i).Value, "Check", StringComparison.InvariantCultureIgnoreCase)) Then
                If Not (String.Equals(Me.RightsGrid(0, i).Value, "Special permissions", StringComparison.InvariantCultureIgnoreCase)) Then
                    Me.AllowPermissionList.Add(CStr(Me.RightsGrid(0, i).Value))
                End If
            End If
        Next

        For Each item As String In AllowPermissionList
            mycurrentaccessrules = mycurrentaccessrules + ApplySelectedPermissonstoAccessList(item)
        Next
        Return mycurrentaccessrules

    End Function
    ''' <summary>
    ''' Advanced-grid counterpart of grdCurrentDPermission, reading RightsGrid state column 4. Rows
    ''' that CollectandcheckDenypermissionsforAdvanced set to Check are counted here, while rows it
    ''' set to Disable are not.
    ''' </summary>
    Private Function grdCurrentAdvancedDPermission() As System.Security.AccessControl.FileSystemRights
        Dim mycurrentaccessrules As System.Security.AccessControl.FileSystemRights = 0
        Me.AllowPermissionList.Clear()

        For i As Int16 = 0 To Me.RightsGrid.Rows.Count - 1 Step 1
            If (String.Equals(Me.RightsGrid(4, i).Value, "Check", StringComparison.InvariantCultureIgnoreCase)) Then
                If Not (String.Equals(Me.RightsGrid(0, i).Value, "Special permissions", StringComparison.InvariantCultureIgnoreCase)) Then
                    Me.AllowPermissionList.Add(CStr(Me.RightsGrid(0, i).Value))
                End If
            End If

        Next

        For Each item As String In AllowPermissionList
            mycurrentaccessrules = mycurrentaccessrules + ApplySelectedPermissonstoAccessList(item)
        Next
        Return mycurrentaccessrules

    End Function

    ''' <summary>
    ''' Returns the file system rights for a selected permission name.
    ''' </summary>
    Public Function ApplySelectedPermissonstoAccessList(ByVal Currentpermissionvalue As String) As FileSystemRights
        ' The enum variable starts at 0. A name that matches no case, or one skipped because a
        ' broader name is in AllowPermissionList, therefore returns 0 and adds nothing to the
        ' caller's sum.
        Dim mycurrentaccessrules As System.Security.AccessControl.FileSystemRights

        ' Surrounding spaces are trimmed before matching, so a padded grid label such as " Modify
        ' " still maps to Modify.
        Dim str As String = Currentpermissionvalue.Trim()
        Select Case str
            Case "Full Control"
                mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.FullControl
            Case "Modify"
                ' Each skip test reads AllowPermissionList, so the result depends on the list the
                ' calling builder has just filled. Called while the list is empty, every name
                ' returns its own full right.
                If (Not Me.AllowPermissionList.Contains("Full Control")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.Modify
                End If
            Case "Read and Execute (List folder contents)"
                ' Read and Execute is dropped under Modify or Full Control, which both contain it,
                ' and Read below is also dropped under Read and Execute.
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.ReadAndExecute
                End If
            Case "Read"
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify") Or Me.AllowPermissionList.Contains("Read and Execute (List folder contents)")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.Read
                End If
            Case "Write"
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.Write
                End If
            Case "Traverse Folder/Execute File"
                ' The execute right belongs to Read and Execute but not to Read, so checking Read
                ' does not drop it and both are added.
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify") Or Me.AllowPermissionList.Contains("Read and Execute (List folder contents)")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.ExecuteFile
                End If
            Case "List Folder/Read Data"
                ' The single read rights, and Read Permissions below, are part of Read, so Read or
                ' any name containing Read suppresses them.
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify") Or Me.AllowPermissionList.Contains("Read and Execute (List folder contents)") Or Me.AllowPermissionList.Contains("Read")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.ReadData
                End If
            Case "Read Attributes"
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify") Or Me.AllowPermissionList.Contains("Read and Execute (List folder contents)") Or Me.AllowPermissionList.Contains("Read")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.ReadAttributes
                End If
            Case "Read Extended Attributes"
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify") Or Me.AllowPermissionList.Contains("Read and Execute (List folder contents)") Or Me.AllowPermissionList.Contains("Read")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.ReadExtendedAttributes
                End If
            Case "Create Files/Write Data"
                ' The single write rights are part of Write, so Write, Modify or Full Control
                ' suppresses them.
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify") Or Me.AllowPermissionList.Contains("Write")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.WriteData
                End If
            Case "Create Folders/Append Data"
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify") Or Me.AllowPermissionList.Contains("Write")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.AppendData
                End If
            Case "Write Attributes"
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify") Or Me.AllowPermissionList.Contains("Write")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.WriteAttributes
                End If
            Case "Write Extended Attributes"
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify") Or Me.AllowPermissionList.Contains("Write")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.WriteExtendedAttributes
                End If
            Case "Delete Subfolders and Files"
                ' Modify does not contain this right in the enum, so only Full Control suppresses
                ' it; Change Permissions and Take Ownership below follow the same rule.
                If Not (Me.AllowPermissionList.Contains("Full Control")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.DeleteSubdirectoriesAndFiles
                End If
            Case "Delete"
                ' Delete is part of Modify, so Modify or Full Control suppresses it.
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.Delete
                End If
            Case "Read Permissions"
                If Not (Me.AllowPermissionList.Contains("Full Control") Or Me.AllowPermissionList.Contains("Modify") Or Me.AllowPermissionList.Contains("Read and Execute (List folder contents)") Or Me.AllowPermissionList.Contains("Read")) Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.ReadPermissions
                End If
            Case "Change Permissions"
                If Not Me.AllowPermissionList.Contains("Full Control") Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.ChangePermissions
                End If
            Case "Take Ownership"
                If Not Me.AllowPermissionList.Contains("Full Control") Then
                    mycurrentaccessrules = mycurrentaccessrules + System.Security.AccessControl.FileSystemRights.TakeOwnership
                End If

        End Select
        Return mycurrentaccessrules
    End Function


    ''' <summary>
    ''' Handles a click on the account list. Clicks on the header row (index -1) return at once. The
    ''' clicked cell's text becomes the selected account name, and column 1 holds the index into
    ''' mGlob.shareEnum.Shares from which the SID is taken.
    ''' </summary>
    Private Sub grdBasicAccounts_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles SelectionGrid.CellClick

        Try

            If e.RowIndex < 0 Then
                Exit Sub
            End If
            Dim accountname As String = String.Empty
            ' Removes the secondary grid's highlight, so only the clicked account appears
            ' selected; if that grid has no current cell, the catch below logs the failure and
            ' nothing else runs.
            Me.SecondaryGrid.CurrentCell.Selected = False
            Dim clickedaccountname As String = String.Empty
            Dim clickedcell As DataGridViewCell = Me.SelectionGrid.Rows(e.RowIndex).Cells(e.ColumnIndex)
            Dim AccountIndexCell As DataGridViewCell = Me.SelectionGrid.Rows(e.RowIndex).Cells(1)

            Me.IsBasicAccountSelected = True

            clickedaccountname = CStr(clickedcell.Value)
            ' Column 1 must convert with CInt to a valid index into Shares. A bad index fails at
            ' the SID lookup after IsBasicAccountSelected and _rowCount have already been set, and
            ' the error is only logged.
            Me._rowCount = CInt(AccountIndexCell.Value)
            Me.selectedaccountname = clickedaccountname
            Me.selectedaccountSid = mGlob.shareEnum.Shares(Me._rowCount).Sidvalue

            ' Both lists are emptied before LoadBasicPermissionRows rebuilds the rows. The SID is
            ' stored above because SelectMatchingShare is passed it together with the name.
            Me.lstindex.Clear()
            Me.SelectedAccount.Clear()
            Me.LoadBasicPermissionRows()
            Me.SelectMatchingShare(clickedaccountname, Me.selectedaccountSid)

            ' Clears the permissions grid's highlight after the reload, so no right starts out
            ' selected.
            Me.PermissionsGrid.CurrentCell.Selected = False

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdBasicAccounts_CellClick")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up an account's SID by walking Shares from the last entry back, so when names repeat
    ''' the last match wins. The comparison is ordinal and case-sensitive, and no match or an empty
    ''' array returns Nothing.
    ''' </summary>
    Private Function GetselectedaccountSid(ByVal accountname As String) As SecurityIdentifier
        For index As Integer = mGlob.shareEnum.Shares.Length - 1 To 0 Step -1
            If (String.Equals(accountname, mGlob.shareEnum.Shares(index).AccountName)) Then
                Return mGlob.shareEnum.Shares(index).Sidvalue
            End If
        Next
        Return Nothing
    End Function

End Class
End Namespace
