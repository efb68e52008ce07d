' Lets the user choose how deep below a shared folder a setting applies: after, up to, or only on
' a numbered sub-folder level, or leaf folders only. It then writes that choice into grid rows and
' the matching SharedFolderInfo entries. On load the radio buttons and up-downs are filled from
' the flags in gSharedFolderInfo. Checking a radio enables its up-down, and each up-down change
' recomputes the ordinal suffix beside it. OK validates the choice and seeds ApplyFoldersListView
' with the current folder if it is empty. ApplyFolderOptions then pairs each listed folder with a
' grid row, and ProcessApplyFolder updates the row's cells and the collection entry; FormClosing
' repeats that pass when the form closes with OK.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmSVFolderOptions
    ''' <summary>
    ''' Supplies the current folder, the grid, the folder collection and the saved mode flags; Load
    ''' reads it at once, so it must be assigned before the form is shown.
    ''' </summary>
    Public gSharedFolderInfo As NTFSSecurityManagementSuiteCommon.SharedFolderInfo
    ''' <summary>
    ''' Mode flags that cmdOK_Click and FormClosing set True for the checked radio, so they can be
    ''' read after the dialog closes.
    ''' </summary>
    Private _IncludeLevels As Boolean = False
    Dim _IncludeonNlevel As Boolean = False
    Dim _IncludeUptoNlevel As Boolean = False
    Dim _IncludeafterNlevel As Boolean = False
    Dim m_IncludeLeafNodes As Boolean = False
    ''' <summary>
    ''' Chosen level N for the after, upto and only modes; cmdOK_Click sets it to 0 for leaf nodes.
    ''' </summary>
    Dim m_Subfolderlevel As Integer = 0
    Dim m_cnt As Integer = 0
    ''' <summary>
    ''' Ordinal suffix ("st", "nd", "rd" or "th") from whichever up-down last raised a change,
    ''' copied into SuffixValue of each updated folder.
    ''' </summary>
    Dim MstrReplaceSuffix As String = String.Empty
    Dim _SelectedRow As Integer
    Public Property SelectedRow() As Integer
    Get
        Return _SelectedRow
    End Get
    Set(ByVal value As Integer)
        _SelectedRow = value
    End Set
End Property
    Public Property IncludeLeafNodes() As Boolean
        Get
            Return m_IncludeLeafNodes
        End Get
        Set(ByVal value As Boolean)
            m_IncludeLeafNodes = value
        End Set
    End Property
    Public Property Subfolderlevel() As Integer
        Get
            Return m_Subfolderlevel
        End Get
        Set(ByVal value As Integer)
            m_Subfolderlevel = value
        End Set
    End Property
    Public Property IncludeLevels() As Boolean
        Get
            Return _IncludeLevels
        End Get
        Set(ByVal value As Boolean)
            _IncludeLevels = value
        End Set
    End Property
    Public Property IncludeonNlevel() As Boolean
        Get
            Return _IncludeonNlevel
        End Get
        Set(ByVal value As Boolean)
            _IncludeonNlevel = value
        End Set
    End Property
    Public Property IncludeUptoNlevel() As Boolean
        Get
            Return _IncludeUptoNlevel
        End Get
        Set(ByVal value As Boolean)
            _IncludeUptoNlevel = value
        End Set
    End Property
    Public Property IncludeafterNlevel() As Boolean
        Get
            Return _IncludeafterNlevel
        End Get
        Set(ByVal value As Boolean)
            _IncludeafterNlevel = value
        End Set
    End Property
    Public Property ReplaceSuffix() As String
        Get
            Return MstrReplaceSuffix
        End Get
        Set(ByVal value As String)
            MstrReplaceSuffix = value
        End Set
    End Property
    ''' <summary>
    ''' Validates the selection, applies it to the current folder and to every folder in
    ''' ApplyFoldersListView, then closes the form with OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' With all four radios unchecked no mode is chosen, so the dialog stays open.
        If IncludeLeafNodesRadio.Checked = False And rdoIncludeUpto.Checked = False And IncludeOnlyRadio.Checked = False And IncludeAfterRadio.Checked = False Then
            MsgBox("Select at least one folder level option", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        ' With an empty list the current folder alone is the target; its item key is the
        ' lowercased name, which ApplyFolderOptions reads back through the item's Name.
        If ApplyFoldersListView.Items.Count = 0 Then
            ApplyFoldersListView.Items.Add(LCase(gSharedFolderInfo.SharedFolderName), gSharedFolderInfo.SharedFolderName, "")
        End If
        ' Runs before the level checks below, so gSharedFolderInfo is updated and marked dirty
        ' even when a check then keeps the form open.
        SingleApplyFolderOption(gSharedFolderInfo)
        If IncludeAfterRadio.Checked = True Then
            ' A level of 0 or less is reset to 1 and the user must press OK again; nothing reaches
            ' the grid on this path.
            If UDAfter.Value <= 0 Then
                UDAfter.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Exit Sub
            Else
                IncludeafterNlevel = True
                Subfolderlevel = CInt(UDAfter.Value)
                IncludeonNlevel = False
                IncludeUptoNlevel = False
                IncludeonNlevel = False
            End If
        ElseIf rdoIncludeUpto.Checked = True Then
            If UDApplyUpto.Value <= 0 Then
                UDApplyUpto.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Exit Sub
            Else
                IncludeUptoNlevel = True
                Subfolderlevel = CInt(UDApplyUpto.Value)
                IncludeafterNlevel = False
                IncludeonNlevel = False
                IncludeonNlevel = False
            End If
        ElseIf IncludeOnlyRadio.Checked = True Then
            If UDOnlyOn.Value <= 0 Then
                UDOnlyOn.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Exit Sub
            Else
                IncludeonNlevel = True
                Subfolderlevel = CInt(UDOnlyOn.Value)
                IncludeUptoNlevel = False
                IncludeafterNlevel = False
                IncludeLeafNodes = False
            End If
        ElseIf IncludeLeafNodesRadio.Checked = True Then
            ' Leaf mode uses level 0, which ProcessApplyFolder reads as leaf nodes only while the
            ' leaf radio is checked.
            IncludeLeafNodes = True
            IncludeonNlevel = False
            Subfolderlevel = 0
            IncludeUptoNlevel = False
            IncludeafterNlevel = False
        Else

            Subfolderlevel = 0
            IncludeonNlevel = False
            IncludeUptoNlevel = False
            IncludeafterNlevel = False
            IncludeLeafNodes = False
        End If
        ' Subfolderlevel goes to a ByRef Short parameter, so it is narrowed to Short and copied
        ' back after the call.
        ApplyFolderOptions(gSharedFolderInfo.IncludeSubFolders, Subfolderlevel, ApplyFoldersListView, gSharedFolderInfo.SourceSharedFoldersDataGridView, gSharedFolderInfo.SharedFoldersListCollection)
        ' With DialogResult set to OK, FormClosing repeats the grid pass with the same values.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stores the checked mode's level on the passed folder info (0 for leaf or no mode) and marks
    ''' it dirty; the ByRef parameter shadows the field of the same name.
    ''' </summary>
    Private Sub SingleApplyFolderOption(ByRef gSharedFolderInfo As NTFSSecurityManagementSuiteCommon.SharedFolderInfo)
        If IncludeAfterRadio.Checked = True Then
            gSharedFolderInfo.SubFolderLevelVulnerabilities = UDAfter.Value
            IncludeonNlevel = False
            IncludeUptoNlevel = False
            IncludeonNlevel = False
        ElseIf rdoIncludeUpto.Checked = True Then
            gSharedFolderInfo.SubFolderLevelVulnerabilities = UDApplyUpto.Value
            IncludeUptoNlevel = True
            IncludeafterNlevel = False
            IncludeonNlevel = False
            IncludeonNlevel = False
        ElseIf IncludeOnlyRadio.Checked = True Then
            IncludeonNlevel = True
            gSharedFolderInfo.SubFolderLevelVulnerabilities = UDOnlyOn.Value
            IncludeUptoNlevel = False
            IncludeafterNlevel = False
            IncludeLeafNodes = False
        ElseIf IncludeLeafNodesRadio.Checked = True Then
            IncludeLeafNodes = True
            IncludeonNlevel = False
            gSharedFolderInfo.SubFolderLevelVulnerabilities = 0
            IncludeUptoNlevel = False
            IncludeafterNlevel = False
        Else
            gSharedFolderInfo.SubFolderLevelVulnerabilities = 0
            IncludeonNlevel = False
            IncludeUptoNlevel = False
            IncludeafterNlevel = False
            IncludeLeafNodes = False
        End If
        gSharedFolderInfo.IsDirty = True
    End Sub
    ''' <summary>
    ''' Pairs each folder in ListView with a grid row and hands both to ProcessApplyFolder; returns
    ''' at once when the list, grid or collection is Nothing.
    ''' </summary>
    Private Sub ApplyFolderOptions(ByRef IncludeSubFolders As Boolean, ByRef FolderLevel As Short, ByRef ListView As System.Windows.Forms.ListView, ByRef SourceSharedFoldersDataGridView As System.Windows.Forms.DataGridView, ByRef SharedFoldersListCollection As Collection)
        ' Any error, including one raised inside ProcessApplyFolder, resumes at the next statement
        ' here, so a failing folder is skipped and the redraw lock is still released.
        On Error Resume Next
        If ListView Is Nothing Then Exit Sub
        If SourceSharedFoldersDataGridView Is Nothing Then Exit Sub
        If SharedFoldersListCollection Is Nothing Then Exit Sub
        Dim i As Short
        Dim J As Short
        Dim dgRow As System.Windows.Forms.DataGridViewRow
        Dim pstrSharedFolderName As String
        ' Suspends redraw of the grid while its cells change; the call with 0 at the end releases
        ' it.
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(SourceSharedFoldersDataGridView.Handle.ToInt32)
        For i = 0 To ListView.Items.Count - 1
            pstrSharedFolderName = ListView.Items.Item(i).Name
            ' Cleared on each pass so a folder with no matching row is skipped rather than reusing
            ' the previous row.
            dgRow = Nothing
            If ApplyToAllCheckBox.Checked Then
                ' Compares column 0 of every row with the item key, ignoring case, so the key
                ' "data" matches a cell "Data"; when names repeat, the last matching row wins.
                For J = 0 To SourceSharedFoldersDataGridView.Rows.Count - 1
                    If String.Equals(SourceSharedFoldersDataGridView.Rows(J).Cells(0).Value.ToString, pstrSharedFolderName, StringComparison.InvariantCultureIgnoreCase) Then
                        dgRow = SourceSharedFoldersDataGridView.Rows(J)
                    End If
                Next
            Else
                ' Without apply-to-all, list item i is paired with the i-th selected row by
                ' position; if fewer rows are selected, the failed lookup leaves dgRow as Nothing.
                dgRow = SourceSharedFoldersDataGridView.SelectedRows.Item(i)
            End If
            If Not dgRow Is Nothing Then
                ProcessApplyFolder(dgRow, pstrSharedFolderName, IncludeSubFolders, FolderLevel, SharedFoldersListCollection)
            End If
        Next i
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
    End Sub


    ''' <summary>
    ''' Writes the mode to one grid row and to the folder's collection entry; the level column and
    ''' folder fields change only when sub-folders are included.
    ''' </summary>
    Private Sub ProcessApplyFolder(ByRef dgRow As System.Windows.Forms.DataGridViewRow, ByRef pstrSharedFolderName As String, ByRef pblnIncludeSubFolders As Boolean, ByRef Subfolderlevel As Short, ByRef SharedFoldersListCollection As Collection)
        If Not dgRow Is Nothing Then
            Dim m_SharedFolderInfo As SharedFolderInfo
            ' A name such as "data (all shares)" is cut at the first "(" and trimmed to "data";
            ' because the parameter is ByRef, the shortened name is also written back to the
            ' caller's variable.
            If pstrSharedFolderName.Contains(" (all shares)") = True Then
                pstrSharedFolderName = pstrSharedFolderName.Split("(")(0).Trim
            End If
            ' The collection is keyed by lowercased folder name; a missing key raises an error
            ' that ends this method before any cell changes.
            m_SharedFolderInfo = SharedFoldersListCollection.Item(LCase(pstrSharedFolderName))
            ' Column 1 receives the Boolean as the text "True" or "False".
            dgRow.Cells(1).Value = CStr(pblnIncludeSubFolders)
            If pblnIncludeSubFolders = True Then
                ' A level above 0 takes its wording from the checked radio, so level 3 in after
                ' mode gives "After 3rd level"; only the checked mode's flag is set here.
                If Subfolderlevel > 0 Then
                    If IncludeAfterRadio.Checked = True Then
                        dgRow.Cells(2).Value = "After " & CStr(Subfolderlevel) & AfterSuffixLabel.Text & " level"
                        m_SharedFolderInfo.SubFolderLevelVulnerabilities = Subfolderlevel
                        m_SharedFolderInfo.SubFolderLevelAfter = True
                    ElseIf IncludeOnlyRadio.Checked = True Then
                        dgRow.Cells(2).Value = "Only " & CStr(Subfolderlevel) & OnlySuffixLabel.Text & " level"
                        m_SharedFolderInfo.SubFolderLevelVulnerabilities = Subfolderlevel
                        m_SharedFolderInfo.SubFolderLevelOnly = True
                    ElseIf rdoIncludeUpto.Checked = True Then
                        dgRow.Cells(2).Value = "Upto " & CStr(Subfolderlevel) & UptoSuffixLabel.Text & " level"
                        m_SharedFolderInfo.SubFolderLevelVulnerabilities = Subfolderlevel
                        m_SharedFolderInfo.SubFolderLevelUpto = True
                    End If
                ElseIf Subfolderlevel = 0 And IncludeLeafNodesRadio.Checked = True Then
                    dgRow.Cells(2).Value = "Leaf nodes only"
                    m_SharedFolderInfo.SubFolderLevel = 0
                    m_SharedFolderInfo.SubFolderLevelLeafNodes = True
                Else
                    dgRow.Cells(2).Value = "All"
                    m_SharedFolderInfo.SubFolderLevel = 0
                End If
                ' The suffix comes from ReplaceSuffix rather than from the checked mode's label.
                m_SharedFolderInfo.SuffixValue = MstrReplaceSuffix
            End If
            ' Column 3 is reset to "Edit..." for every processed row, whether or not sub-folders
            ' are included.
            dgRow.Cells(3).Value = "Edit..."

        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enables the after-level up-down and its suffix label only while this radio is checked; the
    ''' only-on and upto handlers follow the same pattern.
    ''' </summary>
    Private Sub rdoIncludeafter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncludeAfterRadio.CheckedChanged
        If IncludeAfterRadio.Checked = True Then
            UDAfter.Enabled = True
            AfterSuffixLabel.Enabled = True
        Else
            UDAfter.Enabled = False
            AfterSuffixLabel.Enabled = False
        End If

    End Sub

    Private Sub rdoIncludeonlyon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncludeOnlyRadio.CheckedChanged
        If IncludeOnlyRadio.Checked = True Then
            UDOnlyOn.Enabled = True
            OnlySuffixLabel.Enabled = True
        Else
            UDOnlyOn.Enabled = False
            OnlySuffixLabel.Enabled = False
        End If
    End Sub
    Private Sub rdoIncludeUpto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoIncludeUpto.CheckedChanged
        If rdoIncludeUpto.Checked = True Then
            UDApplyUpto.Enabled = True
            UptoSuffixLabel.Enabled = True
        Else
            UDApplyUpto.Enabled = False
            UptoSuffixLabel.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Values 1 to 255 are reduced to their last two digits, kept whole for 11 to 13 and otherwise
    ''' cut to the last digit: 12 gives "th", 22 becomes 2 and gives "nd", 113 becomes 13 and gives
    ''' "th". Values outside 1 to 255 are not reduced and all give "th".
    ''' </summary>
    Private Sub UDApplyUpto_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDApplyUpto.ValueChanged
        Dim LastDigit As Integer = UDApplyUpto.Value
        If LastDigit > 0 And LastDigit <= 255 Then
            LastDigit = LastDigit Mod 100
            If Not (LastDigit = 11 Or LastDigit = 12 Or LastDigit = 13) Then
                LastDigit = LastDigit Mod 10
            End If
        End If
        If LastDigit = 1 Then
            UptoSuffixLabel.Text = "st"
        ElseIf LastDigit = 2 Then
            UptoSuffixLabel.Text = "nd"
        ElseIf LastDigit = 3 Then
            UptoSuffixLabel.Text = "rd"
        Else
            UptoSuffixLabel.Text = "th"
        End If
        ' Every up-down change overwrites ReplaceSuffix, so it follows the control edited last.
        ReplaceSuffix = UptoSuffixLabel.Text
    End Sub
    ''' <summary>
    ''' Applies the same suffix rule as UDApplyUpto_ValueChanged, shown in the only-on label.
    ''' </summary>
    Private Sub UDOnlyOn_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDOnlyOn.ValueChanged
        Dim LastDigit As Integer = UDOnlyOn.Value
        If LastDigit > 0 And LastDigit <= 255 Then
            LastDigit = LastDigit Mod 100
            If Not (LastDigit = 11 Or LastDigit = 12 Or LastDigit = 13) Then
                LastDigit = LastDigit Mod 10
            End If
        End If
        If LastDigit = 1 Then
            OnlySuffixLabel.Text = "st"
        ElseIf LastDigit = 2 Then
            OnlySuffixLabel.Text = "nd"
        ElseIf LastDigit = 3 Then
            OnlySuffixLabel.Text = "rd"
        Else
            OnlySuffixLabel.Text = "th"
        End If
        ReplaceSuffix = OnlySuffixLabel.Text
    End Sub
    ''' <summary>
    ''' Applies the same suffix rule, shown in the after label.
    ''' </summary>
    Private Sub UDAfter_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDAfter.ValueChanged
        Dim LastDigit As Integer = UDAfter.Value
        If LastDigit > 0 And LastDigit <= 255 Then
            LastDigit = LastDigit Mod 100
            If Not (LastDigit = 11 Or LastDigit = 12 Or LastDigit = 13) Then
                LastDigit = LastDigit Mod 10
            End If
        End If
        If LastDigit = 1 Then
            AfterSuffixLabel.Text = "st"
        ElseIf LastDigit = 2 Then
            AfterSuffixLabel.Text = "nd"
        ElseIf LastDigit = 3 Then
            AfterSuffixLabel.Text = "rd"
        Else
            AfterSuffixLabel.Text = "th"
        End If
        ReplaceSuffix = AfterSuffixLabel.Text
    End Sub
    ''' <summary>
    ''' Sends typed text through the same suffix computation as a value change.
    ''' </summary>
    Private Sub UDOnlyOn_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDOnlyOn.TextChanged
        UDOnlyOn_ValueChanged(UDOnlyOn, New System.EventArgs)
    End Sub
    Private Sub UDAfter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDAfter.TextChanged
        UDAfter_ValueChanged(UDAfter, New System.EventArgs)
    End Sub

    Private Sub UDApplyUpto_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDApplyUpto.TextChanged
        UDApplyUpto_ValueChanged(UDApplyUpto, New System.EventArgs)
    End Sub
    ''' <summary>
    ''' This runs on every close, including Cancel and the title-bar close, but writes the checked
    ''' option to the grid rows only when OK closed the form. For leaf nodes, Subfolderlevel keeps
    ''' its current value.
    ''' </summary>
    Private Sub frmSVFolderOptions_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Me.DialogResult <> DialogResult.OK Then Exit Sub
        ' Sets the checked mode's flag and reads its level from the up-down again; the flags of
        ' the other modes are left as they are.
        If rdoIncludeUpto.Checked = True Then
            IncludeUptoNlevel = True
            Subfolderlevel = UDApplyUpto.Value
        ElseIf IncludeOnlyRadio.Checked = True Then
            IncludeonNlevel = True
            Subfolderlevel = UDOnlyOn.Value
        ElseIf IncludeAfterRadio.Checked = True Then
            IncludeafterNlevel = True
            Subfolderlevel = UDAfter.Value
        ElseIf IncludeLeafNodesRadio.Checked = True Then
            IncludeLeafNodes = True
        End If
        If ApplyFoldersListView.Items.Count = 0 Then
            ApplyFoldersListView.Items.Add(LCase(gSharedFolderInfo.SharedFolderName), gSharedFolderInfo.SharedFolderName, "")
        End If
        ApplyFolderOptions(gSharedFolderInfo.IncludeSubFolders, Subfolderlevel, ApplyFoldersListView, gSharedFolderInfo.SourceSharedFoldersDataGridView, gSharedFolderInfo.SharedFoldersListCollection)
    End Sub
   
    ''' <summary>
    ''' When checked, opens frmApplyFolderOptions modally and passes this form's list view to it
    ''' through gSharedFolderInfo.ApplyToSharedFoldersListview; unchecking does nothing.
    ''' </summary>
    Private Sub chkApplyToAllFolders_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyToAllCheckBox.CheckedChanged
        If ApplyToAllCheckBox.Checked = True Then

            gSharedFolderInfo.ApplyToSharedFoldersListview = ApplyFoldersListView
            My.Forms.frmApplyFolderOptions.gSharedFolderInfo = gSharedFolderInfo
            My.Forms.frmApplyFolderOptions.ShowDialog()
            ' Setting the My.Forms default instance to Nothing disposes it, so the next use
            ' creates a fresh form.
            My.Forms.frmApplyFolderOptions = Nothing
        End If
    End Sub

    Private Sub frmSVFolderOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadApplyFolderOptions(gSharedFolderInfo)
    End Sub

    ''' <summary>
    ''' Restores the saved mode in the order upto, after, only, leaf. Each up-down gets
    ''' SubFolderLevelVulnerabilities only when its own radio ends up checked, and a value outside
    ''' that control's Minimum to Maximum range throws.
    ''' </summary>
    Private Sub LoadApplyFolderOptions(ByVal gSharedFolderInfo As NTFSSecurityManagementSuiteCommon.SharedFolderInfo)
        rdoIncludeUpto.Checked = gSharedFolderInfo.SubFolderLevelUpto
        If rdoIncludeUpto.Checked = True Then
            UDApplyUpto.Value = Convert.ToInt32(gSharedFolderInfo.SubFolderLevelVulnerabilities)
        End If
        IncludeAfterRadio.Checked = gSharedFolderInfo.SubFolderLevelAfter
        If IncludeAfterRadio.Checked = True Then
            UDAfter.Value = Convert.ToInt32(gSharedFolderInfo.SubFolderLevelVulnerabilities)
        End If
        IncludeOnlyRadio.Checked = gSharedFolderInfo.SubFolderLevelOnly
        If IncludeOnlyRadio.Checked = True Then
            UDOnlyOn.Value = Convert.ToInt32(gSharedFolderInfo.SubFolderLevelVulnerabilities)
        End If
        IncludeLeafNodesRadio.Checked = gSharedFolderInfo.SubFolderLevelLeafNodes
    End Sub
End Class
End Namespace
