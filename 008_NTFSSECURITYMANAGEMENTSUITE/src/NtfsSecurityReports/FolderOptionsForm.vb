' Edits the subfolder options of one shared folder (include subfolders, traverse, level) and
' pushes them into grid rows and a keyed collection. The caller assigns gSharedFolderInfo before
' showing the form. Load copies it into the controls. The two checkbox handlers keep the level
' box's enabled state in step. OK validates the level, captures the controls back into
' gSharedFolderInfo, then applies the result to each folder in the apply-to list view, or to the
' current folder alone when that list is empty, before closing.
Option Strict Off
Option Explicit On
Namespace NtfsSecurityReports
Partial Friend Class frmFolderOptions 
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be assigned before the form loads. Load reads it, and OK writes the captured options
    ''' into it and takes the grid and collection references from it.
    ''' </summary>
    Public gSharedFolderInfo As NTFSSecurityManagementSuiteCommon.SharedFolderInfo
    Public SelectedRow As Integer
    ''' <summary>
    ''' True only while DisplayFolderOptions sets the level from stored data, so the traverse
    ''' handler does not move focus during that.
    ''' </summary>
    Private IsUpdate As Boolean

    Private Sub chkinclude_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkinclude.CheckStateChanged

        chkTraverse.Enabled = chkinclude.CheckState

        ' These branches decide the final enable state. Unchecking include also unchecks traverse,
        ' which raises the traverse handler. The level box is enabled only when both boxes are
        ' checked.
        If chkinclude.Checked = True Then
            chkTraverse.Enabled = True
            UDLevel.Enabled = False
        Else
            chkTraverse.Checked = False
            chkTraverse.Enabled = False
            UDLevel.Enabled = False
        End If

        If chkinclude.Checked = True And chkTraverse.Checked = True Then
            UDLevel.Enabled = True
        End If

        ' The level box background follows its enabled state: the Window colour when enabled and
        ' the Control colour when disabled, converted through OLE colour values.
        UDLevel.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(UDLevel.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))

    End Sub

    Private Sub chkTraverse_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTraverse.CheckStateChanged

        UDLevel.Enabled = chkTraverse.CheckState

        If chkTraverse.Checked = True Then
            UDLevel.Enabled = True
            ' Checking traverse also re-enables the include box.
            chkinclude.Enabled = True
        Else
            UDLevel.Enabled = False
        End If

        UDLevel.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(UDLevel.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))

        ' Focus goes to the level box only on a user change, not while stored data is being
        ' loaded.
        If IsUpdate = False Then
            If UDLevel.Enabled = True Then UDLevel.Focus()
        End If

    End Sub

    Private Sub DisplayFolderOptions(ByRef pSharedFolderInfo As NTFSSecurityManagementSuiteCommon.SharedFolderInfo)

        txtFolderPath.Text = pSharedFolderInfo.SharedFolderName
        If pSharedFolderInfo.IncludeSubFolders = True Then
            chkinclude.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            chkinclude.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
        If pSharedFolderInfo.TraverseFolders = True Then
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        ' The stored level decides the final traverse state, overriding the lines above.
        ' TraverseFolders True with SubFolderLevel 0 leaves the box unchecked and resets the level
        ' to 1. A level of 3 checks the box and shows 3.
        If pSharedFolderInfo.SubFolderLevel > 0 Then
            IsUpdate = True
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Checked
            UDLevel.Value = pSharedFolderInfo.SubFolderLevel
            IsUpdate = False
        Else
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Unchecked
            UDLevel.Value = 1
        End If

    End Sub

    Private Sub CaptureFolderOptions(ByRef pSharedFolderInfo As NTFSSecurityManagementSuiteCommon.SharedFolderInfo)

        If chkinclude.CheckState = System.Windows.Forms.CheckState.Checked Then
            pSharedFolderInfo.IncludeSubFolders = True
        Else
            pSharedFolderInfo.IncludeSubFolders = False
        End If

        If chkTraverse.CheckState = System.Windows.Forms.CheckState.Checked Then
            pSharedFolderInfo.TraverseFolders = True
            ' A zero or negative level leaves the stored SubFolderLevel unchanged. With traverse
            ' unchecked, the level is stored as 0.
            If UDLevel.Value > 0 Then
                pSharedFolderInfo.SubFolderLevel = CShort(UDLevel.Value)
            End If
        Else
            pSharedFolderInfo.TraverseFolders = False
            pSharedFolderInfo.SubFolderLevel = 0
        End If

        ' IsDirty is set on every capture, even when no option changed.
        pSharedFolderInfo.IsDirty = True

    End Sub

    Private Sub cmdApplyTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyTo.Click

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' CheckState is tested as a number, so any state other than Unchecked triggers the check.
        ' An invalid level is reset to 1 and the form stays open.
        If chkTraverse.CheckState Then
            If UDLevel.Value <= 0 Then
                UDLevel.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Exit Sub
            End If
        End If

        ' With no folders listed, the options apply to the current folder alone. The item key is
        ' the lower-cased name, which ApplyFolderOptionsProperties reads back through Name.
        If lvwApplyToFolders.Items.Count = 0 Then
            lvwApplyToFolders.Items.Add((LCase(gSharedFolderInfo.SharedFolderName)), gSharedFolderInfo.SharedFolderName, "")
        End If
        CaptureFolderOptions(gSharedFolderInfo)

        ' Parenthesised arguments are passed as copies, so the callee's ByRef parameters cannot
        ' alter gSharedFolderInfo's fields. IncludeSubFolders is what the grid receives as the
        ' on/off flag.
        ApplyFolderOptionsProperties((gSharedFolderInfo.IncludeSubFolders), (gSharedFolderInfo.SubFolderLevel), lvwApplyToFolders, (gSharedFolderInfo.SourceSharedFoldersDataGridView), (gSharedFolderInfo.SharedFoldersListCollection))

        Me.Close()

    End Sub

    Private Sub frmFolderOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        IsUpdate = False
        DisplayFolderOptions(gSharedFolderInfo)
        ' Called directly because setting CheckState to its current value raises no event, so the
        ' enable states would otherwise not be synced when the form opens.
        chkinclude_CheckStateChanged(chkinclude, New System.EventArgs())

    End Sub

    Private Sub ApplyFolderOptionsProperties(ByRef ApplyFolderOption As Boolean, ByRef SubFolderLevel As Short, ByRef ApplyToFolders As System.Windows.Forms.ListView, ByRef SourceSharedFoldersDataGridView As System.Windows.Forms.DataGridView, ByRef SharedFoldersListCollection As Microsoft.VisualBasic.Collection)
        Dim i As Short
        Dim j As Short
        Dim row As System.Windows.Forms.DataGridViewRow
        Dim strShareName As String
        Dim dr As System.Data.DataRow

        ' A runtime error moves on to the next statement. A failed selected-row lookup therefore
        ' leaves row as Nothing, and that folder is skipped.
        On Error Resume Next

        If ApplyToFolders Is Nothing Then Exit Sub
        If SourceSharedFoldersDataGridView Is Nothing Then Exit Sub
        If SharedFoldersListCollection Is Nothing Then Exit Sub

        ' Grid redraw is frozen during the updates and released by passing 0 at the end.
        Dim wparam As System.IntPtr = SourceSharedFoldersDataGridView.Handle
        ReportHelpers.LockWindowUpdate(wparam.ToInt32())

        For Each dr In SourceSharedFoldersDataGridView.Rows()
            If SourceSharedFoldersDataGridView.Rows.Count = 0 Then
            End If
        Next

        For j = 0 To ApplyToFolders.Items.Count - 1
            strShareName = ApplyToFolders.Items.Item(j).Name
            row = Nothing
            ' With the apply-to option on, each listed folder is found by a case-insensitive match
            ' on column 0, and the last matching row wins. Otherwise the j-th listed folder is
            ' paired with the j-th selected grid row by position.
            If ApplyThisOptionCheckBox.Checked Then
                For i = 0 To SourceSharedFoldersDataGridView.Rows.Count - 1
                    If (String.Equals(SourceSharedFoldersDataGridView.Rows(i).Cells.Item(0).Value.ToString, strShareName, StringComparison.InvariantCultureIgnoreCase)) Then
                        row = SourceSharedFoldersDataGridView.Rows(i)
                    End If
                Next
            Else
                row = SourceSharedFoldersDataGridView.SelectedRows(j)
            End If
            If Not row Is Nothing Then
                ApplyFolderOptionsProperty(row, strShareName, ApplyFolderOption, SubFolderLevel, SharedFoldersListCollection)
            End If
        Next
        ReportHelpers.LockWindowUpdate(0)
    End Sub

    Private Sub ApplyFolderOptionsProperty(ByRef row As System.Windows.Forms.DataGridViewRow, ByRef strShareName As String, ByRef ApplyFolderOption As Boolean, ByRef SubFolderLevel As Short, ByRef SharedFoldersListCollection As Microsoft.VisualBasic.Collection)

        Dim colSharedFolderInfo As NTFSSecurityManagementSuiteCommon.SharedFolderInfo

        If row Is Nothing Then Exit Sub

        ' Names marked as all shares are looked up without the marker: "Data (all shares)" splits
        ' at "(" into "Data " and trims to "Data". Because the parameter is ByRef, the caller's
        ' variable changes too.
        If strShareName.Contains(" (all shares)") Then
            Dim strShare() As String = strShareName.Split("("c)
            strShareName = strShare(0).Trim()
        End If
        ' The collection is keyed by lower-cased share name, matching the key used for list items.
        colSharedFolderInfo = SharedFoldersListCollection.Item(LCase(strShareName))
        ' Column 1 gets the flag as "True" or "False", column 2 the level text, and column 3 the
        ' "Edit..." caption.
        row.Cells.Item(1).Value = CStr(ApplyFolderOption)
        If ApplyFolderOption = True Then
            If SubFolderLevel > 0 Then
                row.Cells.Item(2).Value = CStr(SubFolderLevel)
                colSharedFolderInfo.SubFolderLevel = SubFolderLevel
            ElseIf SubFolderLevel = 0 Then
                row.Cells.Item(2).Value = "All"
                colSharedFolderInfo.SubFolderLevel = 0
            End If
        ElseIf ApplyFolderOption = False Then
            ' When the flag is off, the stored level is left as it was, and only the grid shows
            ' Not Applicable.
            row.Cells.Item(2).Value = "Not Applicable"
        End If
        colSharedFolderInfo.IncludeSubFolders = ApplyFolderOption
        row.Cells.Item(3).Value = "Edit..."

    End Sub

    Private Sub chkApplyThisoption_CheckedChanged(ByVal e As System.Object, ByVal s As System.EventArgs) Handles ApplyThisOptionCheckBox.CheckedChanged

        ' Ticking opens frmApplyFolderOptions modally, handing it this form's list view through
        ' gSharedFolderInfo, and OK later reads that list. Unticking empties the list, so OK falls
        ' back to the current folder only.
        If ApplyThisOptionCheckBox.Checked Then
            gSharedFolderInfo.ApplyToSharedFoldersListview = lvwApplyToFolders
            frmApplyFolderOptions.gSharedFolderInfo = gSharedFolderInfo
            frmApplyFolderOptions.ShowDialog()
            frmApplyFolderOptions = Nothing
        Else
            lvwApplyToFolders.Items.Clear()
        End If

    End Sub
End Class
End Namespace
